' Fills the "$"-tagged attributes of profile blocks and keeps the geometry drawn inside an HMap
' profile in step with the profile's insertion point, base height and scales. calcAttributes is
' the entry point: it splits each tag into segments and turns each one into text, using either the
' values it is passed, a height or slope looked up through calcAttributes_getHoehe and
' calcAttributes_getSlope, or a field of the profile point's block. rescaleGeomProjected compares
' the current placement fields with their stored "Prev" copies. When they differ, it moves every
' listed entity through getNewProjectedPoint and then saves the current values. The min, max and
' interval helpers read pStations and the tic intervals to build station and elevation tic
' positions.
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging, TORTERIO.HMap._Conversion
Imports TORTERIO.TORTERIOTools
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Math
Imports TORTERIO.TORTERIOTools.TORTERIOString
Imports TORTERIO.TORTERIOTools.TORTERIOVector
Imports TORTERIO.HMap.HMap._Global._Styles
Imports TORTERIO.HMap.HMap._Global._Paths
Imports TORTERIO.HMap.TORTERIOExtensions.DictionaryExtensions
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools


Partial Public Class HMapObjects
    Partial Class HMapProfile
        Inherits HMapObjectBase


#Region "Private Subs/Functions"

        ''' <summary>
        ''' Reads a parameter through getParam and converts it with CBool, so "True"/"False" and
        ''' numeric strings ("0" gives False, any other number gives True) are accepted. A missing
        ''' parameter or a text CBool cannot convert yields NothingValue instead of an exception.
        ''' </summary>
        Private Function getParamAsBoolean(ByVal Arr() As String, ByVal SearchStartStr As String, ByVal IgnoreCase As Boolean, ByVal NothingValue As Boolean) As Boolean
            Dim Value As Boolean = NothingValue
            Dim Dummy As String = getParam(Arr, SearchStartStr, IgnoreCase)
            If Dummy IsNot Nothing Then
                Try
                    Dim Converted As Boolean = CBool(Dummy)
                    Value = Converted
                Catch ex As Exception
                    Return NothingValue
                End Try
            End If
            Return Value
        End Function


        ''' <summary>
        ''' Replacement for getParam of HMapBase, Profile Blocks can contain ManipulationString
        '''     Example:    $LTG;STATION=#0,00;HOEHE=#0,00;HOEHE2=#0,00;PNR=%%PNR;PROFBEZA=%%PROFBEZA;PROFBEZB=%%PROFBEZB#0;
        ''' </summary>
        Private Function getParam(ByVal Arr() As String, ByVal SearchStartStr As String, ByVal IgnoreCase As Boolean) As String
            ' Stays Nothing when no item matches, and the caller treats that as "parameter not
            ' present".
            Dim DefString As String = Nothing

            ' Only the first item starting with SearchStartStr counts, so later duplicates of the
            ' same key are ignored.
            For Each Item As String In Arr
                If IgnoreCase Then
                    ' Both sides are upper-cased, so "pnr" matches an item "PNR:..." when
                    ' IgnoreCase is set.
                    If Item.ToUpper.StartsWith(SearchStartStr.ToUpper) Then
                        DefString = Item
                        Exit For
                    End If
                Else
                    If Item.StartsWith(SearchStartStr) Then
                        DefString = Item
                        Exit For
                    End If
                End If
            Next
            If DefString IsNot Nothing Then
                ' The colon must come after at least one character; an item with no colon, or with
                ' one only at position 0, is treated as having no value.
                If DefString.IndexOf(":"c) > 0 Then
                    ' Returns the piece TORTERIO_StringPart gives for index 1 when the item is
                    ' split at ":".
                    DefString = TORTERIO_StringPart(DefString, 1, ":")
                Else
                    DefString = Nothing
                End If
            End If

            Return DefString
        End Function

        ''' <summary>
        ''' Finishes a polyline the caller has built: the entity is appended to the model space
        ''' record, registered with the transaction and its ObjectId added to ObjIDs.
        ''' </summary>
        Private Sub endPoly(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef ModSp As BlockTableRecord, ByRef PLineBack As Polyline, ByRef ObjIDs As ObjectIdCollection, ByVal ParamArr() As String)

            If ParamArr IsNot Nothing AndAlso ParamArr.GetUpperBound(0) > 0 Then
            End If

            ' The entity must be appended before AddNewlyCreatedDBObject, and its ObjectId only
            ' becomes valid after appending, so these three steps keep this order.
            ModSp.AppendEntity(PLineBack)
            TrAct.AddNewlyCreatedDBObject(PLineBack, True)
            ObjIDs.Add(PLineBack.ObjectId)

            ' PLineBack is passed ByRef, so clearing it here tells the caller that the finished
            ' polyline is now owned by the database and a new one must be started.
            PLineBack = Nothing


        End Sub

        ''' <summary>
        ''' Moves the entities stored in pGeomInsideProfileObjIDs whenever the profile's placement
        ''' has changed since the last run. The "Prev" fields act as a cache, so calling this again
        ''' with no change does nothing.
        ''' </summary>
        Private Function rescaleGeomProjected(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef ModSp As BlockTableRecord) As Boolean
            Dim Back As Boolean = True

            If pGeomInsideProfileObjIDs IsNot Nothing AndAlso pGeomInsideProfileObjIDs.Count > 0 Then
                Dim isUnchanged As Boolean = True

                ' The insertion point is compared with a tolerance of 0.00001 drawing units. Base
                ' height and scales are compared exactly, so any change to them triggers a
                ' reprojection.
                If isUnchanged Then isUnchanged = pInsPntPrev.DistanceTo(pInsPnt) <= 0.00001
                If isUnchanged Then isUnchanged = pBaseHeightPrev = pBaseHeight
                If isUnchanged Then isUnchanged = pScaleAllPrev = pScaleAll
                If isUnchanged Then isUnchanged = pScaleXPrev = pScaleX
                If isUnchanged Then isUnchanged = pScaleYPrev = pScaleY

                If Not isUnchanged Then
                    ' Entities that were erased, or whose ids are no longer valid, are skipped
                    ' without a message, so deleting geometry by hand does not stop the loop.
                    For Each ObjID As ObjectId In pGeomInsideProfileObjIDs
                        If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                            Dim Ent As Entity = TrAct.GetObject(ObjID, OpenMode.ForWrite)
                            ' The dispatch compares exact runtime type names. A subclass of a
                            ' listed type therefore falls through to the warning branch and is
                            ' left where it is.
                            Dim EntType As String = Ent.GetType.Name

                            Dim DBPointBack As DBPoint, BlRefBack As BlockReference, pline2dBack As Polyline2d, PlineBack As Polyline, LineBack As Line, DBTextBack As DBText, MTextBack As MText

                            If EntType = GetType(DBPoint).Name Then
                                DBPointBack = Ent
                                DBPointBack.Position = getNewProjectedPoint(DBPointBack.Position)
                            ElseIf EntType = GetType(BlockReference).Name Then
                                BlRefBack = Ent
                                ' Block references are moved with BlockRefMove rather than by
                                ' setting Position alone.
                                BlockRefMove(TrAct, BlRefBack, getNewProjectedPoint(BlRefBack.Position))
                            ElseIf EntType = GetType(Polyline2d).Name Then
                                pline2dBack = Ent

                                ' An old-style 2D polyline keeps its vertices as separate objects,
                                ' so each vertex is opened for write and moved on its own.
                                For Each VertexId As ObjectId In pline2dBack
                                    Dim VertexBack As Vertex2d = TrAct.GetObject(VertexId, OpenMode.ForWrite)
                                    VertexBack.Position = getNewProjectedPoint(VertexBack.Position)
                                Next

                            ElseIf EntType = GetType(Polyline).Name Then
                                PlineBack = Ent
                                For iStart As Integer = 0 To PlineBack.NumberOfVertices - 1
                                    ' Lightweight polylines store 2D vertices, so the Point2d
                                    ' overload of getNewProjectedPoint is used here.
                                    PlineBack.SetPointAt(iStart, getNewProjectedPoint(PlineBack.GetPoint2dAt(iStart)))
                                Next
                            ElseIf EntType = GetType(Line).Name Then
                                LineBack = Ent
                                LineBack.StartPoint = getNewProjectedPoint(LineBack.StartPoint)
                                LineBack.EndPoint = getNewProjectedPoint(LineBack.EndPoint)
                            ElseIf EntType = GetType(DBText).Name Then
                                DBTextBack = Ent
                                ' The text is moved from the point that getTextPositionPoint2
                                ' reports, and written back through setPositionPoint instead of
                                ' setting Position directly.
                                Dim TextPos As Point3d = getTextPositionPoint2(DBTextBack)

                                setPositionPoint(DBTextBack, getNewProjectedPoint(TextPos))

                            ElseIf EntType = GetType(MText).Name Then
                                MTextBack = Ent
                                MTextBack.Location = getNewProjectedPoint(MTextBack.Location)
                            Else
                                ' Unsupported entities are reported as warnings and the loop goes
                                ' on with the remaining ids.
                                MessageAdd2("Object inside HMap-Profile can't be reprojected, object-type not supported (" & Ent.GetType.Name & ")", Nothing, MsgTypes.Warning, False, Nothing)
                            End If
                        End If
                    Next

                    ' The current placement is stored only after all entities have been moved, so
                    ' the next call compares against the state the geometry now matches.
                    pInsPntPrev = pInsPnt
                    pBaseHeightPrev = pBaseHeight
                    pScaleAllPrev = pScaleAll
                    pScaleXPrev = pScaleX
                    pScaleYPrev = pScaleY
                End If
            End If


            Return Back
        End Function

        ''' <summary>
        ''' geht alle Stationen durch und projiziert sie in die XYZ-Ebene des Profils
        ''' </summary>
        Private Function getNewProjectedPoint(ByVal PntPrev As Point3d) As Point3d
            ' Converts a drawing point into a station/elevation pair relative to this profile,
            ' then back into drawing coordinates, with Me supplying the profile's placement and
            ' scales for both steps.
            Dim StaElevPnt As projectedGeomPoint = projectedGeomPoint.getStaElev(PntPrev, Me)

            Return projectedGeomPoint.getXYZ(StaElevPnt, Me)
        End Function
        ''' <summary>
        ''' geht alle Stationen durch und projiziert sie in die XY-Ebene des Profils
        ''' </summary>
        Private Function getNewProjectedPoint(ByVal PntPrev As Point2d) As Point2d
            ' Same round trip as the Point3d overload, for 2D vertices of lightweight polylines.
            Dim StaElevPnt As projectedGeomPoint = projectedGeomPoint.getStaElev(PntPrev, Me)

            Return projectedGeomPoint.getXY(StaElevPnt, Me)
        End Function
        ''' <summary>
        ''' Lowest station height, found by a linear scan. With no stations it returns
        ''' Double.MaxValue, so a minimum taken over an empty profile is larger than any real
        ''' height.
        ''' </summary>
        Private Function getProfileElevMin() As Double
            Dim Back As Double = Double.MaxValue

            For Each Sta As HMapProfile.HMapProfilePoint In pStations.Values
                If Sta.Height < Back Then
                    Back = Sta.Height
                End If
            Next

            Return Back
        End Function
        ''' <summary>
        ''' Highest station height. With no stations it returns Double.MinValue, which mirrors
        ''' getProfileElevMin.
        ''' </summary>
        Private Function getProfileElevMax() As Double
            Dim Back As Double = Double.MinValue

            For Each Sta As HMapProfile.HMapProfilePoint In pStations.Values
                If Sta.Height > Back Then
                    Back = Sta.Height
                End If
            Next

            Return Back
        End Function

        Private Function getProfileIntervalsELEV() As List(Of Double)
            Dim Back As New List(Of Double)

            ' Rounds the lowest height up to the next multiple of the interval, strictly above it.
            ' Example: min 102.3, interval 5 gives Int(107.3/5)=21, so the start is 105; a min of
            ' exactly 100 also gives 105.
            Dim IntervalsStart As Double = pTicsYInterval * Int((getProfileElevMin() + (pTicsYInterval)) / pTicsYInterval)

            ' The end is inclusive, so a tic equal to the maximum height is included. Example:
            ' start 105, max 120, step 5 gives 105, 110, 115, 120.
            For i As Double = IntervalsStart To getProfileElevMax() Step pTicsYInterval
                Back.Add(i)
            Next

            Return Back
        End Function

        ''' <summary>
        ''' Smallest Dist0 of all stations, shifted by pStationBaseOffset so the value is in the
        ''' same station numbering as the labels.
        ''' </summary>
        Private Function getProfileSTAMin() As Double
            Dim Back As Double = Double.MaxValue

            For Each Sta As HMapProfile.HMapProfilePoint In pStations.Values
                If Sta.Dist0 < Back Then
                    Back = Sta.Dist0
                End If
            Next

            ' The offset is also added when there are no stations; in that case Back is still near
            ' Double.MaxValue.
            Back += pStationBaseOffset

            Return Back
        End Function

        ''' <summary>
        ''' Largest Dist0 of all stations plus pStationBaseOffset, so getProfileIntervalsSTA works
        ''' on offset stations at both ends.
        ''' </summary>
        Private Function getProfileSTAMax() As Double
            Dim Back As Double = Double.MinValue

            For Each Sta As HMapProfile.HMapProfilePoint In pStations.Values
                If Sta.Dist0 > Back Then
                    Back = Sta.Dist0
                End If
            Next

            Back += pStationBaseOffset
            Return Back
        End Function

        Private Function getProfileIntervalsSTA() As List(Of Double)
            Dim Back As New List(Of Double)

            ' Same rounding as for elevations: with offset min 0 and interval 20 the first station
            ' tic is 20, not 0.
            Dim IntervalsStart As Double = pTicsXInterval * Int((getProfileSTAMin() + (pTicsXInterval)) / pTicsXInterval)

            For i As Double = IntervalsStart To getProfileSTAMax() Step pTicsXInterval
                Back.Add(i)
            Next

            Return Back
        End Function


#End Region
#Region "External use Subs/Functions"
        ''' <summary>
        ''' fills the $-tagged attributes of a profile block with the values calculated at the station
        ''' </summary>
        ''' <param name="BlRefID">Insertion-Point ObjectID of Block</param>
        ''' <param name="Station">Cuurent station (XCoord of profile)</param>
        ''' <param name="Elevation">Cuurent height (YCoord of profile)</param>
        Friend Function calcAttributes(ByRef TrAct As Autodesk.AutoCAD.DatabaseServices.Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document, ByRef BlRefID As ObjectId, ByVal Station As Double, ByVal Elevation As Double, ByVal PNr As String, ByVal ProfBezA As String, ByVal ProfBezB As String, ByRef ProfPnt As HMapObjects.HMapProfile.HMapProfilePoint, ByRef projectedGeoms As Dictionary(Of Integer, HMapObjects.HMapProfile.projectedGeomPoints)) As Boolean
            ' Stays True unless an exception is caught, so a block with no "$" tags still reports
            ' success.
            Dim Back As Boolean = True

            Try
                Dim BlRef As BlockReference = getObjectByObjectID(TrAct, BlRefID, OpenMode.ForRead)
                If BlRef.AttributeCollection IsNot Nothing AndAlso BlRef.AttributeCollection.Count > 0 Then
                    If BlRef IsNot Nothing Then
                        For Each AttribID As ObjectId In BlRef.AttributeCollection
                            Dim AttribRef As AttributeReference = getObjectByObjectID(TrAct, AttribID, OpenMode.ForWrite)

                            If AttribRef IsNot Nothing Then
                                ' Only tags that begin with "$" are computed; all other attributes
                                ' keep their text.
                                If AttribRef.Tag.StartsWith("$") Then
                                    Dim Result As String = ""
                                    Dim SlopeExtraFunction As Boolean = False
                                    ' Splitting on "$" leaves whatever comes before the first "$"
                                    ' at index 0, so the loop starts at 1. Several segments in one
                                    ' tag, such as "$STATION$HOEHE", are joined into one text with
                                    ' no separator.
                                    Dim AttribDefArr As String() = AttribRef.Tag.Split("$")
                                    For i As Integer = 1 To AttribDefArr.GetUpperBound(0)
                                        '[OBJECT];[OBJECTINDEX];[OBJEKTINDEX];[STATION|HOEHE|HOEHE2|HOEHEDIFF|NEIGUNG|NEIGFROM|PNR|PROFBEZA|PROFBEZB];[FORMAT]
                                        Dim AttribDefParamArr As String() = AttribDefArr(i).Split(";")
                                        ' The keyword is always the first field and the format
                                        ' always the last one. Optional fields 1 to 4 are read
                                        ' only when there is a later field, so the format can
                                        ' never be taken for an object or index.
                                        Dim FieldKeyWord As String = AttribDefParamArr(0).Trim.ToUpper
                                        Dim FieldFORMAT As String = AttribDefParamArr(AttribDefParamArr.GetUpperBound(0)).Trim.ToUpper
                                        Dim FieldOBJECT As String = "DGM"
                                        ' Example: "HOEHEDIFF;DGM;1;LTG;2;#0.00" gives object DGM,
                                        ' index 1, object2 LTG, index2 2 and format "#0.00".
                                        ' "HOEHE;LTG;#0.00" sets only the object and keeps index
                                        ' 1.
                                        If AttribDefParamArr.GetUpperBound(0) > 1 Then
                                            FieldOBJECT = AttribDefParamArr(1).ToUpper
                                        End If
                                        Dim FieldOBJECTINDEX As Integer = 1
                                        If AttribDefParamArr.GetUpperBound(0) > 2 Then
                                            ' Val reads the leading number, so an index that is
                                            ' not numeric becomes 0 rather than raising an error.
                                            FieldOBJECTINDEX = CInt(Val(AttribDefParamArr(2)))
                                        End If
                                        Dim FieldOBJECT2 As String = "LTG"
                                        If AttribDefParamArr.GetUpperBound(0) > 3 Then
                                            FieldOBJECT2 = AttribDefParamArr(3).ToUpper
                                        End If
                                        Dim FieldOBJECTINDEX2 As Integer = 1
                                        If AttribDefParamArr.GetUpperBound(0) > 4 Then
                                            FieldOBJECTINDEX2 = CInt(Val(AttribDefParamArr(4)))
                                        End If

                                        Select Case FieldKeyWord
                                            Case "STATION"
                                                If FieldFORMAT.Length > 0 Then
                                                    Result &= Format(Station, FieldFORMAT)
                                                Else
                                                    Result &= Format(Station, "#0,00")
                                                End If
                                            Case "HOEHE"
                                                Dim Hoehe As Double = Elevation
                                                ' Double.MinValue in Elevation means no height was
                                                ' passed in, so the height is looked up from the
                                                ' selected object at this station instead.
                                                If Hoehe = Double.MinValue Then
                                                    Hoehe = calcAttributes_getHoehe(Station, FieldOBJECT, FieldOBJECTINDEX, projectedGeoms)
                                                End If
                                                ' A height that is still Double.MinValue adds
                                                ' nothing, so a station outside the object leaves
                                                ' this segment empty.
                                                If Hoehe > Double.MinValue Then
                                                    If FieldFORMAT.Length > 0 Then
                                                        Result &= Format(Hoehe, FieldFORMAT)
                                                    Else
                                                        Result &= Format(Hoehe, "#0,00")
                                                    End If
                                                End If
                                            Case "HOEHE2"
                                                ' Always reads the first LTG object and ignores any
                                                ' object and index fields in the tag.
                                                Dim Hoehe As Double = calcAttributes_getHoehe(Station, "LTG", 1, projectedGeoms)
                                                If Hoehe > Double.MinValue Then
                                                    If FieldFORMAT.Length > 0 Then
                                                        Result &= Format(Hoehe, FieldFORMAT)
                                                    Else
                                                        Result &= Format(Hoehe, "#0,00")
                                                    End If
                                                End If
                                            Case "HOEHEDIFF"
                                                ' The difference is second object minus first
                                                ' object. Example: DGM 100.20 and LTG 98.70 give
                                                ' -1.50. Nothing is added unless both heights exist.
                                                Dim Hoehe1 As Double = calcAttributes_getHoehe(Station, FieldOBJECT, FieldOBJECTINDEX, projectedGeoms)
                                                Dim Hoehe2 As Double = calcAttributes_getHoehe(Station, FieldOBJECT2, FieldOBJECTINDEX2, projectedGeoms)
                                                If Hoehe1 > Double.MinValue AndAlso Hoehe2 > Double.MinValue Then
                                                    If FieldFORMAT.Length > 0 Then
                                                        Result &= Format(Hoehe2 - Hoehe1, FieldFORMAT)
                                                    Else
                                                        Result &= Format(Hoehe2 - Hoehe1, "#0,00")
                                                    End If
                                                End If
                                            Case "NEIGUNG", "NEIGUNGTO", "NEIG", "NEIGTO"
                                                Dim Slope() As Double = calcAttributes_getSlope(Station, FieldOBJECT, FieldOBJECTINDEX, projectedGeoms)
                                                ' Slope(0) is the value used by the NEIGUNG/NEIG
                                                ' keywords. Double.MinValue means no slope and
                                                ' Double.MaxValue means a vertical segment, which is
                                                ' written as "unendl.".
                                                If Slope IsNot Nothing AndAlso Slope.GetUpperBound(0) >= 0 AndAlso Slope(0) > Double.MinValue Then
                                                    If Slope(0) = Double.MaxValue Then
                                                        Result &= "unendl."
                                                    Else
                                                        If FieldFORMAT.Length > 0 Then
                                                            If FieldFORMAT.EndsWith("%") Then
                                                                ' With a "%" format the raw value is printed and a
                                                                ' literal "%" appended, so 2.5 with "#0.0%" gives
                                                                ' "2.5%". Without "%" the value is divided by 100,
                                                                ' so 2.5 with "#0.000" gives 0.025.
                                                                Result &= Format(Slope(0), FieldFORMAT.Replace("%", "")) & "%"
                                                            Else
                                                                'Slope(0) = Step of 100 = from 100 then 100%
                                                                Result &= Format((Slope(0) / 100), FieldFORMAT)
                                                            End If
                                                        Else
                                                            Result &= Format((Slope(0) / 100), "#0,00")
                                                        End If
                                                    End If
                                                    ' Flags centring when the opposite slope is missing.
                                                    ' Each slope segment overwrites the flag, so the
                                                    ' last one in the tag decides.
                                                    SlopeExtraFunction = (Slope.GetUpperBound(0) = 0 OrElse Slope(1) = Double.MinValue)
                                                End If
                                            Case "NEIGUNGFROM", "NEIGFROM"
                                                Dim Slope() As Double = calcAttributes_getSlope(Station, FieldOBJECT, FieldOBJECTINDEX, projectedGeoms)
                                                ' Slope(1) is the value used by the
                                                ' NEIGUNGFROM/NEIGFROM keywords. It needs an array
                                                ' with at least two entries, and its formatting
                                                ' follows the NEIGUNG case.
                                                If Slope IsNot Nothing AndAlso Slope.GetUpperBound(0) >= 1 AndAlso Slope(1) > Double.MinValue Then
                                                    If Slope(1) = Double.MaxValue Then
                                                        Result &= "unendl."
                                                    Else
                                                        If FieldFORMAT.Length > 0 Then
                                                            If FieldFORMAT.EndsWith("%") Then
                                                                Result &= Format(Slope(1), FieldFORMAT.Replace("%", "")) & "%"
                                                            Else
                                                                'Slope(1) = Step of 100 = from 100 then 100%
                                                                Result &= Format((Slope(1) / 100), FieldFORMAT)
                                                            End If
                                                        Else
                                                            Result &= Format((Slope(1) / 100), "#0,00")
                                                        End If
                                                    End If
                                                    ' Here centring depends on Slope(0) being missing,
                                                    ' which mirrors the NEIGUNG case.
                                                    SlopeExtraFunction = Slope(0) = Double.MinValue
                                                End If
                                            Case "PNR"
                                                Result &= PNr
                                            Case "PROFBEZA"
                                                Result &= ProfBezA
                                            Case "PROFBEZB"
                                                Result &= ProfBezB
                                            Case "SCALEX"
                                                If FieldFORMAT.Length > 0 Then
                                                    ' Prints 1000 divided by the horizontal scale, so
                                                    ' pScaleX 2 gives 500 and pScaleX 0.5 gives 2000.
                                                    Result &= Format((1000 / pScaleX), FieldFORMAT)
                                                Else
                                                    Result &= Format((1000 / pScaleX), "#0,00")
                                                End If
                                            Case "SCALEY"
                                                If FieldFORMAT.Length > 0 Then
                                                    ' Same calculation for the vertical scale pScaleY.
                                                    Result &= Format((1000 / pScaleY), FieldFORMAT)
                                                Else
                                                    Result &= Format((1000 / pScaleY), "#0,00")
                                                End If
                                            Case Else
                                                ' Any other keyword is looked up as a field of the
                                                ' station's HMap block.
                                                If ProfPnt IsNot Nothing AndAlso ProfPnt.pHMapBlock IsNot Nothing Then
                                                    Try
                                                        If ProfPnt.pHMapBlock(FieldKeyWord) IsNot Nothing Then
                                                            If FieldFORMAT.Length > 0 Then
                                                                ' With a format, commas are replaced by dots before
                                                                ' Val, because Val only reads "." as a decimal
                                                                ' point. "12,5" thus becomes 12.5. Without a format
                                                                ' the stored text is copied as it is.
                                                                Result &= Format(Val(ProfPnt.pHMapBlock(FieldKeyWord).ToString.Replace(",", ".")), FieldFORMAT)
                                                            Else
                                                                Result &= ProfPnt.pHMapBlock(FieldKeyWord).ToString
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                    End Try
                                                End If
                                        End Select

                                    Next
                                    ' An empty result leaves the attribute's existing text in
                                    ' place rather than clearing it.
                                    If Result.Length > 0 Then AttribRef.TextString = Result
                                    If SlopeExtraFunction Then
                                        'Platzierung auf "mittig" wenn Neigung eine senkrechte Ebene ist
                                        AttribRef.HorizontalMode = TextHorizontalMode.TextMid
                                        ' AdjustAlignment recomputes the attribute's position for
                                        ' the new horizontal mode; without it the change to
                                        ' TextMid would not move the text.
                                        AttribRef.AdjustAlignment(AttribRef.Database)
                                    End If
                                End If
                            End If

                        Next
                    End If
                End If
            Catch ex As Exception
                ' One failing attribute stops the remaining ones. Attributes written before the
                ' error are not undone here, since the transaction belongs to the caller.
                MessageAdd("Fehler bei Attributzuweisung", "TORTERIO.HMap.HMapObjects.HMapProfile.calcAttributes", ex, MsgTypes.Unexpected, False, Nothing)
                Back = False
            End Try
            Return Back
        End Function

        ''' <summary>
        ''' Chooses the height source by object type: DGM uses getElevAtStationDGM with the object
        ''' index, and LTG uses the projected geometries.
        ''' </summary>
        Private Function calcAttributes_getHoehe(ByVal Sta As Double, ByVal ObjectType As String, ByVal ObjectIndex As Integer, ByRef projectedGeoms As Dictionary(Of Integer, HMapObjects.HMapProfile.projectedGeomPoints)) As Double

            Dim BackValue As Double = Double.MinValue

            Select Case ObjectType.ToUpper
                Case "DGM"
                    BackValue = getElevAtStationDGM(Sta, ObjectIndex)
                Case "LTG"
                    BackValue = getElevAtStationLTG(projectedGeoms, Sta, ObjectIndex)
                Case Else
                    ' An unknown type returns Double.MinValue, which calcAttributes treats as "no
                    ' height" and leaves the segment empty.
                    MessageAdd2("Invalid Objecttype '" & ObjectType & "'", Nothing, MsgTypes.Warning, False, Nothing)
            End Select

            Return BackValue

        End Function
        Private Function calcAttributes_getSlope(ByVal Sta As Double, ByVal ObjectType As String, ByVal ObjectIndex As Integer, ByRef projectedGeoms As Dictionary(Of Integer, HMapObjects.HMapProfile.projectedGeomPoints)) As Double()
            ' Preset to two Double.MinValue entries, so an unknown object type gives "no slope"
            ' for both sides instead of Nothing.
            Dim BackValue As Double() = {Double.MinValue, Double.MinValue}

            Select Case ObjectType.ToUpper
                Case "DGM"
                    BackValue = getSlopeAtStationDGM(Sta, ObjectIndex)
                Case "LTG"
                    ' The LTG slope comes from the projected geometries passed in by the caller.
                    ' The array it returns replaces the preset, so its length depends on
                    ' getSlopeAtStationLTG.
                    BackValue = getSlopeAtStationLTG(projectedGeoms, Sta, ObjectIndex)
                Case Else
                    MessageAdd2("Invalid Objecttype '" & ObjectType & "'", Nothing, MsgTypes.Warning, False, Nothing)
            End Select

            Return BackValue
        End Function
#End Region


    End Class


End Class
