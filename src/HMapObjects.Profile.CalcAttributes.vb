' Keeps a height profile's drawing consistent with its settings. After placement or scale changes,
' it moves the points, block references, polylines, lines and texts recorded inside the profile to
' their newly projected positions. It also derives tick positions for the station and elevation
' axes from the profile points, fills "$"-coded block attribute tags with stations, elevations,
' slopes, scales and point data, and stores the layout properties as saved defaults. Reprojection
' compares the insertion point, base height and scales against their pPrev copies and refreshes
' those copies afterwards, so repeated calls without changes do nothing. Attribute filling takes
' elevations and slopes from a DGM or an LTG source through two dispatch helpers, with
' Double.MinValue marking a missing value.
Option Explicit On
Option Strict On

Imports Teigha.DatabaseServices
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports Teigha.Geometry

Partial Public Class HMapObjects
#Region "Class HMapProfile"
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "Private Functions"
        ''' <summary>
        ''' Projects all objects inside the profile def-lines
        ''' Returns FALSE is something went wrong
        ''' </summary>
        Private Function rescaleGeomProjected(ByRef TrAct As Transaction,
                                              ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                              ByRef ModSp As BlockTableRecord) As Boolean

            'Vorbelegen um Compilerwarning zu vermeiden
            Dim ReturnValue As Boolean = True

            ' An absent or empty list of contained objects means nothing to move; the method
            ' returns True and leaves the pPrev values untouched.
            If pGeomInsideProfileObjIDs Is Nothing Then Return ReturnValue
            If pGeomInsideProfileObjIDs.Count <= 0 Then Return ReturnValue

            Dim ObjID As ObjectId
            Dim Ent As Entity
            Dim ObjTypeName As String
            Dim foundObjectType As Boolean

            'Neu projizieren nur wenn eigenschaften WIRKLICH geändert wurden
            Dim requiredRescale As Boolean = True

            ' The chain keeps requiredRescale True only while every check holds: the insertion
            ' point moved by at most 0.00001, and base height, overall scale, X and Y scale equal
            ' their pPrev copies. Once one check fails the rest are skipped, so the flag ends
            ' False exactly when at least one value changed, and that is the case that reprojects
            ' below.
            If requiredRescale Then requiredRescale = pInsPntPrev.DistanceTo(pInsPnt) <= 0.00001
            If requiredRescale Then requiredRescale = pBaseHeightPrev = pBaseHeight
            If requiredRescale Then requiredRescale = pScaleAllPrev = pScaleAll
            If requiredRescale Then requiredRescale = pScaleXPrev = pScaleX
            If requiredRescale Then requiredRescale = pScaleYPrev = pScaleY

            ' Reprojection path: runs only when at least one of the five tracked values differs
            ' from its stored previous value.
            If requiredRescale = False Then

                For Each ObjID In pGeomInsideProfileObjIDs
                    ' Invalid or erased IDs are skipped silently, without the unsupported-type
                    ' message.
                    If ObjID.IsValid AndAlso ObjID.IsErased = False Then

                        'Objekt öffnen
                        Ent = DirectCast(TrAct.GetObject(ObjID, OpenMode.ForWrite), Entity)
                        ' Types are matched by exact runtime class name rather than TypeOf, so a
                        ' class derived from one of the listed types does not match and is
                        ' reported as unsupported.
                        ObjTypeName = Ent.GetType.Name

                        foundObjectType = (ObjTypeName = GetType(DBPoint).Name)
                        If foundObjectType Then
                            Dim PointDB As DBPoint = DirectCast(Ent, DBPoint)
                            ' A point is moved to the reprojection of its own position.
                            PointDB.Position = getNewProjectedPoint(PointDB.Position)
                        Else
                            foundObjectType = (ObjTypeName = GetType(BlockReference).Name)
                            If foundObjectType Then
                                Dim BlRef As BlockReference = DirectCast(Ent, BlockReference)
                                ' Block references are moved through BlockRefMove, which receives
                                ' the transaction, instead of by setting Position directly.
                                BlockRefMove(TrAct, BlRef, getNewProjectedPoint(BlRef.Position))
                            Else
                                foundObjectType = (ObjTypeName = GetType(Polyline2d).Name)
                                If foundObjectType Then
                                    Dim PL2D As Polyline2d = DirectCast(Ent, Polyline2d)
                                    ' Iterating a Polyline2d yields vertex ObjectIds; each vertex
                                    ' is opened for write in the same transaction and moved on its
                                    ' own.
                                    For Each ObjVertexID As ObjectId In PL2D
                                        Dim Vertex2d As Vertex2d = DirectCast(TrAct.GetObject(ObjVertexID, OpenMode.ForWrite), Vertex2d)
                                        Vertex2d.Position = getNewProjectedPoint(Vertex2d.Position)
                                    Next
                                Else
                                    foundObjectType = (ObjTypeName = GetType(Polyline).Name)
                                    If foundObjectType Then
                                        Dim PL3D As Polyline = DirectCast(Ent, Polyline)
                                        ' The lightweight Polyline stores 2D vertices, so the
                                        ' Point2d overload of getNewProjectedPoint is used; a
                                        ' polyline with 4 vertices runs i from 0 to 3.
                                        For i As Integer = 0 To PL3D.NumberOfVertices - 1
                                            PL3D.SetPointAt(i, getNewProjectedPoint(PL3D.GetPoint2dAt(i)))
                                        Next
                                    Else
                                        foundObjectType = (ObjTypeName = GetType(Line).Name)
                                        If foundObjectType Then
                                            Dim Line As Line = DirectCast(Ent, Line)
                                            Line.StartPoint = getNewProjectedPoint(Line.StartPoint)
                                            Line.EndPoint = getNewProjectedPoint(Line.EndPoint)
                                        Else
                                            foundObjectType = (ObjTypeName = GetType(DBText).Name)
                                            If foundObjectType Then
                                                Dim Txt As DBText = DirectCast(Ent, DBText)
                                                ' DBText position is read and written through
                                                ' getTextPositionPoint2 and setPositionPoint, while
                                                ' MText below is moved through its Location alone.
                                                Dim PosPnt As Point3d = getTextPositionPoint2(Txt)
                                                setPositionPoint(Txt, getNewProjectedPoint(PosPnt))
                                            Else
                                                foundObjectType = (ObjTypeName = GetType(MText).Name)
                                                If foundObjectType Then
                                                    Dim Txt As MText = DirectCast(Ent, MText)
                                                    ' Only the MText Location is reprojected.
                                                    Txt.Location = getNewProjectedPoint(Txt.Location)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Unsupported types only raise a failure message; the loop continues and
                        ' the return value stays True.
                        If foundObjectType = False Then
                            TORTERIOMessaging.MessageAdd2("Object inside HMap-Profile can't be reprojected, object-type not supported (" & Ent.GetType.Name & ")",
                                                     Nothing, TORTERIOMessaging.MsgTypes.Failure, False, Nothing)
                        End If
                    End If
                Next

                'gesetzte eigenschaften als pPrev setzen
                pInsPntPrev = pInsPnt
                ' Storing the current values as pPrev means a later call with unchanged properties
                ' skips reprojection; this is reached only when the loop completed without an
                ' exception.
                pBaseHeightPrev = pBaseHeight
                pScaleAllPrev = pScaleAll
                pScaleXPrev = pScaleX
                pScaleYPrev = pScaleY
            End If

            ' Every path of this method returns True; problems are reported through messages or
            ' leave as exceptions.
            Return ReturnValue

        End Function

        ''' <summary>
        ''' Round-trips a 3D point: getStaElev turns it into a station/elevation point relative to
        ''' this profile, and getXYZ turns that back into drawing coordinates. Both receive Me, so
        ''' the result depends on the profile's state at call time.
        ''' </summary>
        Private Function getNewProjectedPoint(PntPrev As Point3d) As Point3d
            Dim ProjGeomPoint As projectedGeomPoint = projectedGeomPoint.getStaElev(PntPrev, Me)
            Return projectedGeomPoint.getXYZ(ProjGeomPoint, Me)
        End Function

        ''' <summary>
        ''' Same round trip for 2D points, used for lightweight polyline vertices.
        ''' </summary>
        Private Function getNewProjectedPoint(PntPrev As Point2d) As Point2d
            Dim ProjGeomPoint As projectedGeomPoint = projectedGeomPoint.getStaElev(PntPrev, Me)
            Return projectedGeomPoint.getXY(ProjGeomPoint, Me)
        End Function

        ''' <summary>
        ''' Returns the min elev of the profile
        ''' </summary>
        Private Function getProfileElevMin() As Double
            ' Starts at Double.MaxValue so the first point replaces it; with no stations the
            ' result stays Double.MaxValue.
            Dim HeightMin As Double = Double.MaxValue
            For Each ProfilPkt As HMapProfilePoint In pStations.Values
                If ProfilPkt.Height < HeightMin Then
                    HeightMin = ProfilPkt.Height
                End If
            Next
            Return HeightMin
        End Function

        ''' <summary>
        ''' Returns the max elev of the profile
        ''' </summary>
        Private Function getProfileElevMax() As Double
            ' Mirror of the minimum search; with no stations the result stays Double.MinValue.
            Dim HeightMax As Double = Double.MinValue
            For Each ProfilPkt As HMapProfilePoint In pStations.Values
                If ProfilPkt.Height > HeightMax Then
                    HeightMax = ProfilPkt.Height
                End If
            Next
            Return HeightMax
        End Function

        ''' <summary>
        ''' Returns an arry containing all height-ponts
        ''' </summary>
        Private Function getProfileIntervalsELEV() As List(Of Double)
            Dim ListOfHeigths As New List(Of Double)

            Dim H As Double
            ' The first tick is the smallest multiple of pTicsYInterval strictly above the minimum
            ' height, because Int floors. With interval 5, minimum 12.3 gives Int(17.3/5)=3 and
            ' tick 15. Minimum 10 also gives Int(15/5)=3 and tick 15, so an exact multiple is not
            ' itself included. Minimum -7 gives Int(-0.4)=-1 and tick -5. Ticks then step up to
            ' the maximum height; pTicsYInterval must be positive for the loop to advance.
            For H = pTicsYInterval * Int((getProfileElevMin() + pTicsYInterval) / pTicsYInterval) To getProfileElevMax() Step pTicsYInterval
                ListOfHeigths.Add(H)
            Next

            ' With no stations the start value is huge and the end is Double.MinValue, so the loop
            ' body never runs and the list is empty.
            Return ListOfHeigths
        End Function

        ''' <summary>
        ''' Returns the min Station of the profile. Already adds an offset to get an end-padding
        ''' </summary>
        Private Function getProfileSTAMin() As Double
            Dim StaMin As Double = Double.MaxValue
            For Each ProfilPkt As HMapProfilePoint In pStations.Values
                If ProfilPkt.Dist0 < StaMin Then
                    StaMin = ProfilPkt.Dist0
                End If
            Next
            ' The same pStationBaseOffset is added to both minimum and maximum, so the range is
            ' shifted by the offset rather than widened: stations 0 to 120 with offset 10 give 10
            ' to 130.
            StaMin += pStationBaseOffset
            Return StaMin
        End Function

        ''' <summary>
        ''' Returns the max Station of the profile. Already adds an offset to get an end-padding
        ''' </summary>
        Private Function getProfileSTAMax() As Double
            ' As with the minimum, no stations leave Double.MinValue before the offset is added.
            Dim StaMax As Double = Double.MinValue
            For Each ProfilPkt As HMapProfilePoint In pStations.Values
                If ProfilPkt.Dist0 > StaMax Then
                    StaMax = ProfilPkt.Dist0
                End If
            Next
            StaMax += pStationBaseOffset
            Return StaMax
        End Function

        ''' <summary>
        ''' Returns an arry containing all Stations
        ''' </summary>
        Private Function getProfileIntervalsSTA() As List(Of Double)
            Dim ListOfStations As New List(Of Double)

            Dim Sta As Double
            ' Same tick rule as for heights, using pTicsXInterval on the offset stations: interval
            ' 20 and offset stations 10 to 130 give Int(30/20)=1, so the ticks run 20, 40, …, 120.
            For Sta = pTicsXInterval * Int((getProfileSTAMin() + pTicsXInterval) / pTicsXInterval) To getProfileSTAMax() Step pTicsXInterval
                ListOfStations.Add(Sta)
            Next

            Return ListOfStations

        End Function

#End Region

        ''' <summary>
        ''' Assigns the atributes to blockrefereneces
        ''' </summary>
        Friend Function calcAttributes(ByRef TrAct As Transaction,
                                       ByRef AcadDoc As Bricscad.ApplicationServices.Document,
                                       ByRef BlRefID As ObjectId,
                                       Optional ByVal Station As Double = 0,
                                       Optional ByVal Elevation As Double = Double.MinValue,
                                       Optional ByVal PNr As String = "",
                                       Optional ByVal ProfBezA As String = "",
                                       Optional ByVal ProfBezB As String = "",
                                       Optional ByRef ProfPnt As HMapProfilePoint = Nothing,
                                       Optional ByRef projectedGeoms As Dictionary(Of Integer, HMapProfile.projectedGeomPoints) = Nothing) As Boolean

            ' True is returned on success and also when the block has no attributes; False is
            ' returned only when an exception reaches the outer Catch.
            Dim ReturnValue As Boolean = True
            Try

                ' The reference itself is only read; its attributes are opened for write one by
                ' one below.
                Dim sourceBlRef As BlockReference = DirectCast(getObjectByObjectID(TrAct, BlRefID, OpenMode.ForRead), BlockReference)
                If sourceBlRef.AttributeCollection Is Nothing Then
                    Return ReturnValue
                ElseIf sourceBlRef.AttributeCollection.Count <= 0 Then
                    Return ReturnValue
                End If

                Dim blRef As BlockReference
                blRef = sourceBlRef
                If blRef Is Nothing Then
                    Return ReturnValue
                End If

                Dim AttRefID As ObjectId
                Dim AttRef As AttributeReference

                Dim AttRefText As String
                Dim needToCalcCollisionBorder As Boolean

                ' Each attribute is handled on its own; only tags starting with "$" are rewritten,
                ' and all others keep their text.
                For Each AttRefID In blRef.AttributeCollection
                    AttRef = DirectCast(getObjectByObjectID(TrAct, AttRefID, OpenMode.ForWrite), AttributeReference)

                    If AttRef IsNot Nothing AndAlso AttRef.Tag.StartsWith("$") Then
                        AttRefText = ""
                        needToCalcCollisionBorder = False

                        ' Splitting on "$" leaves an empty first element before the leading "$",
                        ' so the loop starts at index 1. Several segments in one tag append their
                        ' texts in order: "$PNR$STATION;#0.00" gives the point number followed by
                        ' the formatted station.
                        Dim strings() As String = AttRef.Tag.Split(CChar("$"))

                        For i As Integer = 1 To strings.GetUpperBound(0)
                            ' Segment layout is NAME;SOURCE;INDEX;SOURCE2;INDEX2;FORMAT, and the
                            ' format is always the last element, whatever the count. Optional
                            ' parts are read only when enough elements exist: SOURCE needs at
                            ' least three, INDEX four, SOURCE2 five and INDEX2 six. A segment
                            ' holding only a name also takes that name as its format.
                            Dim currString() As String = strings(i).Split(CChar(";"))
                            Dim ParamName As String = currString(0).Trim.ToUpper
                            Dim ParamForm As String = currString(currString.GetUpperBound(0)).Trim.ToUpper
                            Dim ParamSource As String = "DGM"       'DGM default
                            ' "HOEHE;LTG;2;#0.00" has four elements, giving source LTG, index 2
                            ' and format "#0.00", while SOURCE2 and INDEX2 keep their defaults LTG
                            ' and 1.
                            If currString.GetUpperBound(0) > 1 Then
                                ParamSource = currString(1).ToUpper
                            End If
                            Dim ParamSourceIndex As Integer = 1      'default
                            If currString.GetUpperBound(0) > 2 Then
                                ' Val reads a leading number and yields 0 for non-numeric text, so
                                ' an unreadable index becomes 0 instead of raising.
                                ParamSourceIndex = CInt(Val(currString(2)))
                            End If

                            Dim ParamSource2 As String = "LTG"    'LTG default
                            If currString.GetUpperBound(0) > 3 Then
                                ParamSource2 = currString(3).ToUpper
                            End If
                            Dim ParamSourceIndex2 As Integer = 1     'default
                            If currString.GetUpperBound(0) > 4 Then
                                ParamSourceIndex2 = CInt(Val(currString(4)))
                            End If

                            'Fallunterscheidung je nach Parametername
                            Select Case ParamName
                                ' Station is written as passed in; it is 0 when the caller omits
                                ' it.
                                Case "STATION"
                                    If ParamForm.Length > 0 Then
                                        AttRefText &= Format(Station, ParamForm)
                                    Else
                                        AttRefText &= Format(Station, "#0,00")
                                    End If

                                Case "HOEHE"
                                    'Höhe
                                    Dim Hoehe As Double = Elevation
                                    ' Double.MinValue marks an elevation the caller did not
                                    ' supply, which is then looked up from the segment's source;
                                    ' if the lookup also yields Double.MinValue, the segment adds
                                    ' nothing.
                                    If Hoehe = Double.MinValue Then
                                        Hoehe = calcAttributes_getHoehe(Station, ParamSource, ParamSourceIndex, projectedGeoms)
                                    End If
                                    If Hoehe > Double.MinValue Then
                                        If ParamForm.Length > 0 Then
                                            AttRefText &= Format(Hoehe, ParamForm)
                                        Else
                                            AttRefText &= Format(Hoehe, "#0,00")
                                        End If
                                    End If

                                ' HOEHE2 always reads LTG index 1; any source or index in the
                                ' segment is ignored.
                                Case "HOEHE2"
                                    'Höhe2
                                    Dim Hoehe2 As Double = calcAttributes_getHoehe(Station, "LTG", 1, projectedGeoms)
                                    If Hoehe2 > Double.MinValue Then
                                        If ParamForm.Length > 0 Then
                                            AttRefText &= Format(Hoehe2, ParamForm)
                                        Else
                                            AttRefText &= Format(Hoehe2, "#0,00")
                                        End If
                                    End If

                                Case "HOEHEDIFF"
                                    ' The result is the second source minus the first: in
                                    ' "HOEHEDIFF;DGM;1;LTG;2;#0.00", a DGM elevation of 100.00 and
                                    ' an LTG 2 elevation of 98.50 give -1.50. Without
                                    ' SOURCE2/INDEX2 the second value comes from LTG 1, and
                                    ' nothing is added unless both elevations exist.
                                    Dim Hoehe As Double = calcAttributes_getHoehe(Station, ParamSource, ParamSourceIndex, projectedGeoms)
                                    Dim Hoehe2 As Double = calcAttributes_getHoehe(Station, ParamSource2, ParamSourceIndex2, projectedGeoms)
                                    If Hoehe > Double.MinValue AndAlso Hoehe2 > Double.MinValue Then
                                        If ParamForm.Length > 0 Then
                                            AttRefText &= Format((Hoehe2 - Hoehe), ParamForm)
                                        Else
                                            AttRefText &= Format((Hoehe2 - Hoehe), "#0,00")
                                        End If
                                    End If

                                Case "NEIGUNG", "NEIGUNGTO", "NEIG", "NEIGTO"
                                    ' These names read element 0 of the slope pair and the FROM
                                    ' names read element 1. Double.MinValue means no slope for
                                    ' that element; Double.MaxValue is written as "unendl.".
                                    Dim SlopeArr() As Double = calcAttributes_getSlope(Station, ParamSource, ParamSourceIndex, projectedGeoms)
                                    If SlopeArr IsNot Nothing AndAlso SlopeArr.GetUpperBound(0) >= 0 Then
                                        If SlopeArr(0) > Double.MinValue Then
                                            'Unendlich-Fall testen
                                            If SlopeArr(0) = Double.MaxValue Then
                                                AttRefText &= "unendl."
                                            Else
                                                If ParamForm.Length > 0 Then
                                                    ' A format ending in "%" has the sign removed and
                                                    ' appended as literal text, so the percent specifier
                                                    ' does not multiply by 100: 2.5 with "#0.00%" gives
                                                    ' "2.50%". Any other format gets the value divided
                                                    ' by 100, so 2.5 with "#0.000" gives "0.025".
                                                    If ParamForm.EndsWith("%") Then
                                                        AttRefText &= Format((SlopeArr(0)), ParamForm.Replace("%", "")) & "%"
                                                    Else
                                                        AttRefText &= Format((SlopeArr(0) / 100), ParamForm)
                                                    End If
                                                Else
                                                    AttRefText &= Format((SlopeArr(0) / 100), "#0,00")
                                                End If
                                            End If
                                            ' Middle alignment is requested when element 1 holds
                                            ' no slope or does not exist; OrElse keeps SlopeArr(1)
                                            ' from being read on a one-element array.
                                            needToCalcCollisionBorder = (SlopeArr.GetUpperBound(0) = 0 OrElse SlopeArr(1) = Double.MinValue)
                                        End If
                                    End If

                                Case "NEIGUNGFROM", "NEIGFROM"
                                    Dim SlopeArr() As Double = calcAttributes_getSlope(Station, ParamSource, ParamSourceIndex, projectedGeoms)
                                    ' At least two elements are required because element 1 is
                                    ' read.
                                    If SlopeArr IsNot Nothing AndAlso SlopeArr.GetUpperBound(0) >= 1 Then
                                        If SlopeArr(1) > Double.MinValue Then
                                            'Unendlich-Fall testen
                                            If SlopeArr(1) = Double.MaxValue Then
                                                AttRefText &= "unendl."
                                            Else
                                                If ParamForm.Length > 0 Then
                                                    If ParamForm.EndsWith("%") Then
                                                        AttRefText &= Format((SlopeArr(1)), ParamForm.Replace("%", "")) & "%"
                                                    Else
                                                        AttRefText &= Format((SlopeArr(1) / 100), ParamForm)
                                                    End If
                                                Else
                                                    AttRefText &= Format((SlopeArr(1) / 100), "#0,00")
                                                End If
                                            End If

                                            ' Mirror of the case above: re-centering is requested
                                            ' when element 0 holds no slope. The flag is
                                            ' overwritten by every slope segment that finds a
                                            ' value, so in a tag with several segments the last
                                            ' such one decides.
                                            needToCalcCollisionBorder = (SlopeArr(0) = Double.MinValue)
                                        End If
                                    End If

                                ' PNr, ProfBezA and ProfBezB are copied as given, and any format
                                ' in their segments is ignored.
                                Case "PNR"
                                    'PNr
                                    AttRefText &= PNr


                                Case "PROFBEZA"
                                    'ProfBezA
                                    AttRefText &= ProfBezA

                                Case "PROFBEZB"
                                    'ProfBezB
                                    AttRefText &= ProfBezB

                                Case "SCALEX"
                                    'ScaleX
                                    If ParamForm.Length > 0 Then
                                        ' The value written is 1000 divided by the scale factor:
                                        ' pScaleX 2 gives 500, and 0.5 gives 2000.
                                        AttRefText &= Format((1000 / pScaleX), ParamForm)
                                    Else
                                        AttRefText &= Format((1000 / pScaleX), "#0,00")
                                    End If

                                Case "SCALEY"
                                    'ScaleY
                                    If ParamForm.Length > 0 Then
                                        ' Same conversion for the Y scale.
                                        AttRefText &= Format((1000 / pScaleY), ParamForm)
                                    Else
                                        AttRefText &= Format((1000 / pScaleY), "#0,00")
                                    End If

                                Case Else

                                    ' Any other name is looked up as a key in the profile point's
                                    ' pHMapBlock; without a ProfPnt or its block, the segment adds
                                    ' nothing.
                                    If ProfPnt IsNot Nothing AndAlso ProfPnt.pHMapBlock IsNot Nothing Then
                                        ' Exceptions from the lookup or formatting are swallowed,
                                        ' so one failing segment does not stop the remaining ones;
                                        ' it simply adds no text.
                                        Try
                                            'Aus HMap-Block auslesen
                                            If ProfPnt.pHMapBlock(ParamName) IsNot Nothing Then
                                                If ParamForm.Length > 0 Then
                                                    ' With a format, the stored value is parsed as a
                                                    ' number, with commas first replaced by dots because
                                                    ' Val only accepts a dot as decimal separator:
                                                    ' "12,5" becomes 12.5 before formatting. Without a
                                                    ' format, the stored text is copied unchanged.
                                                    AttRefText &= Format(Val(ProfPnt.pHMapBlock.Item(ParamName).ToString.Replace(",", ".")), ParamForm)
                                                Else
                                                    AttRefText &= ProfPnt.pHMapBlock.Item(ParamName).ToString
                                                End If
                                            End If

                                        Catch ex As Exception

                                        End Try
                                    End If
                            End Select
                        Next

                        ' An empty result keeps the attribute's current text instead of clearing
                        ' it.
                        If AttRefText.Length > 0 Then
                            AttRef.TextString = AttRefText
                        End If
                        If needToCalcCollisionBorder Then
                            ' After switching to middle alignment, AdjustAlignment with the
                            ' attribute's database recomputes the text position for the new mode.
                            AttRef.HorizontalMode = TextHorizontalMode.TextMid
                            AttRef.AdjustAlignment(AttRef.Database)
                        End If
                    End If
                Next
            Catch ex As Exception
                ' Attributes rewritten before the failure stay modified in the caller's
                ' transaction; the error is logged and False is returned.
                TORTERIOMessaging.MessageAdd("Fehler bei Attributzuweisung", "TORTERIO.HMap.HMapObjects.HMapProfile.calcAttributes", ex, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                ReturnValue = False
            End Try

            Return ReturnValue

        End Function

        ''' <summary>
        ''' Dispatch on the source is case-insensitive but not trimmed, so a source written with
        ''' surrounding spaces lands in Case Else. That branch raises a failure message and leaves
        ''' Double.MinValue, which callers treat as no value.
        ''' </summary>
        Private Function calcAttributes_getHoehe(Sta As Double, ObjectType As String, ObjectIndex As Integer,
                                                 ByRef projectedGeoms As Dictionary(Of Integer, HMapProfile.projectedGeomPoints)) As Double

            Dim ReturnVal As Double = Double.MinValue

            Select Case ObjectType.ToUpper
                Case "DGM"
                    ReturnVal = getElevAtStationDGM(Sta, ObjectIndex)
                Case "LTG"
                    ReturnVal = getElevAtStationLTG(projectedGeoms, Sta, ObjectIndex)
                Case Else
                    TORTERIOMessaging.MessageAdd2("Invalid Objecttype '" & ObjectType & "'", Nothing, TORTERIOMessaging.MsgTypes.Failure, False, Nothing)
            End Select

            Return ReturnVal
        End Function

        ''' <summary>
        ''' Same dispatch for slopes; an unknown source returns the pair {Double.MinValue,
        ''' Double.MinValue}, meaning no slope in either element. DGM and LTG return whatever their
        ''' helpers give, and callers still check the result for Nothing and for its length.
        ''' </summary>
        Private Function calcAttributes_getSlope(Sta As Double, ObjectType As String, ObjectIndex As Integer,
                                                 ByRef projectedGeoms As Dictionary(Of Integer, HMapProfile.projectedGeomPoints)) As Double()


            Dim ReturnVal() As Double = {Double.MinValue, Double.MinValue}

            Select Case ObjectType.ToUpper
                Case "DGM"
                    ReturnVal = getSlopeAtStationDGM(Sta, ObjectIndex)
                Case "LTG"
                    ReturnVal = getSlopeAtStationLTG(projectedGeoms, Sta, ObjectIndex)
                Case Else
                    TORTERIOMessaging.MessageAdd2("Invalid Objecttype '" & ObjectType & "'", Nothing, TORTERIOMessaging.MsgTypes.Failure, False, Nothing)
            End Select

            Return ReturnVal
        End Function

        ''' <summary>
        ''' Saves some properties as defaults. Used in Profile for default values at start of project
        ''' </summary>
        Public Function savePropertiesAsDefaults() As Boolean
            ' True after a successful save; any exception while assigning or saving returns False
            ' without a message.
            Dim ReturnValue As Boolean = True

            Try
                With My.Settings
                    .HMapPro_AxisLineShow = pAxisLinesShow
                    .HMapPro_AxisTextXScale = pAxisTextXScale
                    .HMapPro_AxisTextYScale = pAxisTextYScale
                    .HMapPro_AxisTicsXInterval = pTicsXInterval
                    .HMapPro_AxisTicsXShow = pTicsXShow
                    .HMapPro_AxisTicsYInterval = pTicsYInterval
                    .HMapPro_AxisTicsYShow = pTicsYShow
                    .HMapPro_BlrefShow = pBlRefShow
                    .HMapPro_DiagScaleAll = pScaleAll
                    .HMapPro_DiagScaleX = pScaleX
                    .HMapPro_DiagScaleY = pScaleY
                    .HMapPro_PntLineXShow = pPntLineXShow
                    .HMapPro_PntLineYShow = pPntLineYShow
                    .HMapPro_PntTextScaleDGM = pPntTextScaleDGM
                    .HMapPro_PntTextScaleLTG = pPntTextScaleLTG
                    .HMapPro_PntLineRasterXShow = pPntLineRasterXShow
                    .HMapPro_PntLineRasterYShow = pPntLineRasterYShow
                    ' The text flag is derived rather than stored: it is True when either text
                    ' scale is positive, so DGM 0 and LTG 1.5 give True, while both 0 give False.
                    .HMapPro_PntTextShow = ((pPntTextScaleDGM > 0) OrElse (pPntTextScaleLTG > 0))
                    .HMapPro_BaseBlockName = pBandBaseBlockName
                    .HMapPro_AxisPntXBlockName = pBandPntBlockNameDGM
                    .HMapPro_AxisPntXBlockName2 = pBandPntBlockNameLTG
                    .HMapPro_AxisPntXBlockNameINTERVAL = pBandPntBlockNameINTERVAL
                    .HMapPro_BandLabelType = pBandLabelType
                    .HMapPro_PntLineRasterXCUT = pPntLineRasterXCUT

                    .HMapPro_SectionPoint_AddDistY = pSectionPoint_AddDistY
                    .HMapPro_SectionPoint_BlockName = pSectionPoint_BlockName
                    .HMapPro_SectionPoint_BlockPosition = pSectionPoint_BlockPosition
                    .HMapPro_SectionPoint_SourceCurveLayer = pSectionPoint_SourceCurveLayer

                    ' Save writes the user settings to storage; without it the assignments would
                    ' last only for the running session.
                    .Save()
                End With
            Catch ex As Exception
                ReturnValue = False
            End Try

            Return ReturnValue
        End Function

    End Class
#End Region

End Class
