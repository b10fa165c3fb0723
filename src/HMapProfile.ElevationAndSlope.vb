' Supports profile objects: it loads default settings, copies settings from another profile, adds
' and removes manually picked stations, and evaluates the profile line. Heights and slopes at a
' requested station are interpolated either from the station points of the terrain model in
' pStations or from the points of a projected LTG geometry. pStations, keyed by station distance,
' is the shared state; every lookup walks its values in order and stops at the first point beyond
' the requested station, so the results depend on ascending order. Missing results are reported
' through Double.MinValue values or empty arrays instead of exceptions, and the band label options
' are read from bits of pBandLabelType.
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools
Imports Bricscad.EditorInput

Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "Public-Class-Functions"

        ''' <summary>
        ''' Fills the display and band fields from My.Settings; it returns False when any read
        ''' throws, and fields assigned before that point keep their new values.
        ''' </summary>
        Public Function getDefaults() As Boolean
            getDefaults = True
            Try
                'Default-Einstellungsdaten abholen
                pAxisLinesShow = My.Settings.HMapPro_AxisLineShow
                pAxisTextXScale = My.Settings.HMapPro_AxisTextXScale
                pAxisTextYScale = My.Settings.HMapPro_AxisTextYScale
                pTicsXInterval = My.Settings.HMapPro_AxisTicsXInterval
                pTicsXShow = My.Settings.HMapPro_AxisTicsXShow
                pTicsYInterval = My.Settings.HMapPro_AxisTicsYInterval
                pTicsYShow = My.Settings.HMapPro_AxisTicsYShow
                pBlRefShow = My.Settings.HMapPro_BlrefShow
                pScaleAll = My.Settings.HMapPro_DiagScaleAll
                pScaleX = My.Settings.HMapPro_DiagScaleX
                pScaleY = My.Settings.HMapPro_DiagScaleY
                pPntLineXShow = My.Settings.HMapPro_PntLineXShow

                pPntLineYShow = My.Settings.HMapPro_PntLineYShow
                pPntLineRasterXShow = My.Settings.HMapPro_PntLineRasterXShow
                pPntLineRasterYShow = My.Settings.HMapPro_PntLineRasterYShow
                pPntTextScaleDGM = My.Settings.HMapPro_PntTextScaleDGM
                pPntTextScaleLTG = My.Settings.HMapPro_PntTextScaleLTG

                ' The symbol switch comes from the setting named PntSymbEval, not from a setting
                ' named after the field.
                pPntSymbDraw = My.Settings.HMapPro_PntSymbEval

                ' Profile index and band offset are not taken from the settings; they always start
                ' at zero for a profile set up from defaults.
                pProfileIndex = 0
                pProfileLayer = My.Settings.HMapPro_ProfLineLayer
                pBandOffset = 0
                pBandBaseBlockName = My.Settings.HMapPro_BaseBlockName
                pBandPntBlockNameDGM = My.Settings.HMapPro_AxisPntXBlockName
                pBandPntBlockNameLTG = My.Settings.HMapPro_AxisPntXBlockName2
                pBandPntBlockNameINTERVAL = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL

                pBandLabelType = My.Settings.HMapPro_BandLabelType
                pPntLineRasterXCUT = My.Settings.HMapPro_PntLineRasterXCUT

                pSectionPoint_AddDistY = My.Settings.HMapPro_SectionPoint_AddDistY
                pSectionPoint_BlockName = My.Settings.HMapPro_SectionPoint_BlockName
                pSectionPoint_BlockPosition = My.Settings.HMapPro_SectionPoint_BlockPosition
                pSectionPoint_SourceCurveLayer = My.Settings.HMapPro_SectionPoint_SourceCurveLayer

            Catch ex As Exception
                getDefaults = False
            End Try

        End Function

        ''' <summary>
        ''' Copies display, scale, band and section-point settings from ProfObj; returns False and
        ''' changes nothing when ProfObj is Nothing.
        ''' </summary>
        Public Function getPropertiesFromProfile(ByRef ProfObj As HMapProfile, onlyPropertiesToTransfer As Boolean) As Boolean
            getPropertiesFromProfile = False

            If Not ProfObj Is Nothing Then
                ' When onlyPropertiesToTransfer is True, this profile keeps its own axis object
                ' and insertion point, so only appearance settings move over and its position is
                ' not taken from ProfObj.
                If Not onlyPropertiesToTransfer Then
                    pAchseObjID = ProfObj.pAchseObjID
                    pInsPnt = ProfObj.pInsPnt
                End If

                ' The base height is copied in both modes, so the vertical reference of the
                ' diagram follows the source profile.
                pBaseHeight = ProfObj.pBaseHeight

                pAxisLinesShow = ProfObj.pAxisLinesShow
                pAxisTextXScale = ProfObj.pAxisTextXScale : pAxisTextYScale = ProfObj.pAxisTextYScale
                pTicsXInterval = ProfObj.pTicsXInterval : pTicsXShow = ProfObj.pTicsXShow

                pTicsYInterval = ProfObj.pTicsYInterval : pTicsYShow = ProfObj.pTicsYShow

                pBlRefShow = ProfObj.pBlRefShow
                pScaleAll = ProfObj.pScaleAll : pScaleX = ProfObj.pScaleX : pScaleY = ProfObj.pScaleY

                pPntLineXShow = ProfObj.pPntLineXShow

                pPntLineYShow = ProfObj.pPntLineYShow
                pPntLineRasterXShow = ProfObj.pPntLineRasterXShow : pPntLineRasterYShow = ProfObj.pPntLineRasterYShow
                pPntTextScaleDGM = ProfObj.pPntTextScaleDGM : pPntTextScaleLTG = ProfObj.pPntTextScaleLTG

                pPntSymbDraw = ProfObj.pPntSymbDraw

                pProfileIndex = ProfObj.pProfileIndex
                ' The layer is read through the ProfileLayerName property instead of the source's
                ' field.
                pProfileLayer = ProfObj.ProfileLayerName
                pBandOffset = ProfObj.pBandOffset

                pBandBaseBlockName = ProfObj.pBandBaseBlockName
                pBandPntBlockNameDGM = ProfObj.pBandPntBlockNameDGM
                pBandPntBlockNameLTG = ProfObj.pBandPntBlockNameLTG
                pBandPntBlockNameINTERVAL = ProfObj.pBandPntBlockNameINTERVAL

                pBandLabelType = ProfObj.pBandLabelType
                pPntLineRasterXCUT = ProfObj.pPntLineRasterXCUT

                pSectionPoint_AddDistY = ProfObj.pSectionPoint_AddDistY
                pSectionPoint_BlockName = ProfObj.pSectionPoint_BlockName
                pSectionPoint_BlockPosition = ProfObj.pSectionPoint_BlockPosition
                pSectionPoint_SourceCurveLayer = ProfObj.pSectionPoint_SourceCurveLayer

                getPropertiesFromProfile = True
            End If
        End Function

        ''' <summary>
        ''' Gathers the block ids of stations of type Punkt only; without stations, or with stations
        ''' of other types only, the result is an empty collection, never Nothing.
        ''' </summary>
        Public Function getStationBlockRefs() As ObjectIdCollection
            getStationBlockRefs = New ObjectIdCollection

            If Not pStations Is Nothing Then
                If pStations.Count > 0 Then
                    For Each ProfPnt As HMapProfilePoint In pStations.Values
                        If ProfPnt.PntType = ProfEntityType.Punkt Then
                            getStationBlockRefs.Add(ProfPnt.BlockObjID)
                        End If
                    Next
                End If
            End If
        End Function

        ''' <summary>
        ''' Adds the point picked in the diagram as a station of this profile (station and height
        ''' from its place in the diagram). False when its station is taken already.
        ''' </summary>
        Public Function ManualPointAdd(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef PntCAD As Point3d) As Boolean
            ' The station is built from the picked diagram point with no database object behind it
            ' (ObjectId.Null); its Dist0 becomes the dictionary key.
            Dim ProfPnt As New HMapProfilePoint(TrAct, AcadDoc, PntCAD, ObjectId.Null, Me)
            ' A second pick at a station that already exists is rejected, because the dictionary
            ' allows only one point per distance.
            If ProfPnt.isValid AndAlso Not pStations.ContainsKey(ProfPnt.Dist0) Then
                pStations.Add(ProfPnt.Dist0, ProfPnt)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Removes the manually added station (no block, terrain model or curve behind it) whose
        ''' diagram point lies nearest to Pnt. False when the profile has none.
        ''' </summary>
        Public Function ManualPointRemove(ByRef Pnt As Point3d) As Boolean
            ' NearDist starts at Double.MaxValue so that the first qualifying station always wins
            ' the first comparison.
            Dim NearSta As Double, NearDist As Double = Double.MaxValue
            For Each kvp As KeyValuePair(Of Double, HMapProfilePoint) In pStations
                Dim VertexPnt As Point3d
                ' Only stations of type unknown count as manually added; a station whose diagram
                ' coordinate cannot be obtained is skipped, and on equal distances the first one
                ' found is kept because the comparison is strict.
                If kvp.Value.PntType = ProfEntityType.unknown AndAlso kvp.Value.getVertexCoord(Me, VertexPnt) AndAlso VertexPnt.DistanceTo(Pnt) < NearDist Then
                    NearSta = kvp.Key : NearDist = VertexPnt.DistanceTo(Pnt)
                End If
            Next
            ' NearDist still at its start value means no manual station qualified, so nothing is
            ' removed and a message is logged.
            If NearDist < Double.MaxValue Then
                pStations.Remove(NearSta)
                Return True
            End If
            TORTERIOMessaging.MessageAdd("kein manuell hinzugefügter Punkt im Profil", "TORTERIO.HMap.HMapObjects.HMapProfile.ManualPointRemove")
            Return False
        End Function

#End Region

#Region "Private-Class-Functions"
        ''' <summary>Ermittelt für die Profillinie in einem Profil den unteren Wert (gerundet entsprechend der Einstellungsrundung) </summary>
        Private Function getBaseHeightAuto() As Double
            ' Returns 0.0 unless there are at least two stations, so a profile with a single point
            ' gets no automatic base height.
            getBaseHeightAuto = 0.0

            Dim dblMin As Double
            If Not pStations Is Nothing AndAlso pStations.Count > 1 Then
                ' Large start value for the minimum search; only heights below 99999999 can
                ' replace it, and if none does, the function stays at 0.0.
                dblMin = 99999999
                For Each ProfPnt As HMapProfilePoint In pStations.Values
                    If ProfPnt.Height < dblMin Then dblMin = ProfPnt.Height
                Next

                If dblMin < 99999999 Then
                    ' VB's Int rounds toward negative infinity, so a lowest height of 101.7 gives
                    ' 101 and one of -3.2 gives -4; the base never lies above the lowest point.
                    getBaseHeightAuto = Int(dblMin) 'So kann ich immer abrunden zu 1er Werten
                End If
            End If
        End Function

#End Region

#Region "Profil-Interface-Lösung"
        ''' <summary>
        ''' Returns the diagram bounding box as {minX, minY, maxX, maxY}, built from the diagram
        ''' coordinates of the stations.
        ''' </summary>
        Friend Function getProfileExtents() As Double()

            ' Inverted start box (minimum at MaxValue, maximum at MinValue); a caller gets exactly
            ' this box back when no station yields a coordinate or an error occurs.
            getProfileExtents = {Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue}
            Try
                Dim XMaximum As Double = Double.MinValue, YMaximum As Double = Double.MinValue
                Dim XMinimum As Double = Double.MaxValue, YMinimum As Double = Double.MaxValue
                For Each ProfPnt As HMapProfilePoint In pStations.Values
                    Dim myxyz As Point3d
                    If ProfPnt.getVertexCoord(Me, myxyz) Then
                        If myxyz.X > XMaximum Then XMaximum = myxyz.X
                        If myxyz.Y > YMaximum Then YMaximum = myxyz.Y
                        If myxyz.X < XMinimum Then XMinimum = myxyz.X
                        If myxyz.Y < YMinimum Then YMinimum = myxyz.Y
                    End If
                Next
                ' Replaces the inverted box only if at least one vertex raised the maxima above
                ' their start values.
                If XMaximum > Double.MinValue AndAlso YMaximum > Double.MinValue Then getProfileExtents = {XMinimum, YMinimum, XMaximum, YMaximum}
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Ermittlung der Profile-Extents", "TORTERIO.HMap.HMapObjects.HMapProfile.getProfileExtents", ex, TORTERIOMessaging.MsgTypes.MsgErr, False, Nothing)
                getProfileExtents = {Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue}
            End Try
        End Function

        ''' <summary>Liefert die Neigungswerte zwischen zwei Stationen eines DGM's</summary>
        Private Function getSlopeAtStationDGM(ByVal Sta As Double, ByVal DgmIndex As Integer) As Double()
            ' Returns an empty array when no slope can be formed; only DGM index 1 is evaluated.
            getSlopeAtStationDGM = {}

            If DgmIndex = 1 Then
                Dim PntSta1 As Point2d, PntSta2 As Point2d, PntSta3 As Point2d
                Dim FoundStart As Boolean = False, FoundEqual As Boolean = False, FoundEnd As Boolean = False
                For Each ProfPnt As HMapProfilePoint In pStations.Values
                    ' pStationBaseOffset moves the station key into the same station system as
                    ' Sta, which is what the caller passes in.
                    Dim newSta As Double = ProfPnt.Dist0 + pStationBaseOffset
                    ' Stations within 0.001 of Sta count as a hit on an existing point rather than
                    ' as a neighbour.
                    If Math.Abs(Sta - newSta) < 0.001 Then
                        PntSta2 = New Point2d(newSta, ProfPnt.Height)
                        FoundEqual = True
                    ElseIf newSta < Sta Then
                        PntSta1 = New Point2d(newSta, ProfPnt.Height)
                        FoundStart = True
                    ElseIf newSta > Sta Then
                        PntSta3 = New Point2d(newSta, ProfPnt.Height)
                        ' The loop stops at the first station beyond Sta; PntSta1 ends as the last
                        ' station before Sta only if values come in ascending order.
                        FoundEnd = True : Exit For
                    End If
                Next

                ' On a direct hit the result has two entries: the incoming slope in index 0 and
                ' the outgoing slope in index 1, with Double.MinValue for a side that has no
                ' neighbour, such as at the first station.
                If FoundEqual Then
                    Dim Slopes As Double() = {Double.MinValue, Double.MinValue}
                    If FoundStart AndAlso FoundEnd Then
                        Slopes(0) = getSlopePercent(PntSta1, PntSta2)
                        Slopes(1) = getSlopePercent(PntSta2, PntSta3)
                    ElseIf FoundStart Then
                        Slopes(0) = getSlopePercent(PntSta1, PntSta2)
                    ElseIf FoundEnd Then
                        Slopes(1) = getSlopePercent(PntSta2, PntSta3)
                    End If
                    getSlopeAtStationDGM = Slopes
                ElseIf FoundStart AndAlso FoundEnd Then
                    ' Between two points the result has a single entry, the slope of the segment
                    ' that spans Sta.
                    getSlopeAtStationDGM = {getSlopePercent(PntSta1, PntSta3)}
                End If
            Else
                ' Any index other than 1 logs this message and leaves the result empty.
                TORTERIOMessaging.MessageAdd2("Mehrfache DGM im Profil noch nicht unterstützt (aktuell abgefragt: DGM" & DgmIndex.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.MsgErr, False, Nothing)
            End If

        End Function

        ''' <summary>Liefert die Neigungswerte zwischen zwei Stationen für eine Haltung</summary>
        Private Function getSlopeAtStationLTG(ByRef projectedGeomItem As projectedGeomPoints, ByVal Sta As Double) As Double()
            ' Same rules as the DGM version, but it reads station and elevation directly from the
            ' projected geometry points, with no base offset added.
            getSlopeAtStationLTG = {}

            Dim PntSta1 As Point2d, PntSta2 As Point2d, PntSta3 As Point2d
            Dim FoundStart As Boolean = False, FoundEqual As Boolean = False, FoundEnd As Boolean = False
            For Each pGeomPoint As projectedGeomPoint In projectedGeomItem.GeomPoints.Values
                Dim newSta As Double = pGeomPoint.Sta
                If Math.Abs(Sta - newSta) < 0.001 Then
                    PntSta2 = New Point2d(newSta, pGeomPoint.Elev)
                    FoundEqual = True
                ElseIf newSta < Sta Then
                    PntSta1 = New Point2d(newSta, pGeomPoint.Elev)
                    FoundStart = True
                ElseIf newSta > Sta Then
                    PntSta3 = New Point2d(newSta, pGeomPoint.Elev)
                    FoundEnd = True : Exit For
                End If
            Next

            If FoundEqual Then
                Dim Slopes As Double() = {Double.MinValue, Double.MinValue}
                If FoundStart AndAlso FoundEnd Then
                    Slopes(0) = getSlopePercent(PntSta1, PntSta2)
                    Slopes(1) = getSlopePercent(PntSta2, PntSta3)
                ElseIf FoundStart Then
                    Slopes(0) = getSlopePercent(PntSta1, PntSta2)
                ElseIf FoundEnd Then
                    Slopes(1) = getSlopePercent(PntSta2, PntSta3)
                End If
                getSlopeAtStationLTG = Slopes
            ElseIf FoundStart AndAlso FoundEnd Then
                getSlopeAtStationLTG = {getSlopePercent(PntSta1, PntSta3)}
            End If

        End Function

        ''' <summary>Liefert die Neigungswerte zwischen zwei Stationen für eine Haltung</summary>
        Private Function getSlopeAtStationLTG(ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints), ByVal Sta As Double, ObjectIndex As Integer) As Double()
            ' Starts from two Double.MinValue entries, so a missing geometry still yields a
            ' two-element result.
            getSlopeAtStationLTG = {Double.MinValue, Double.MinValue}

            ' Passes when the dictionary holds at least ObjectIndex entries; for example, Count 3
            ' with ObjectIndex 3 passes, and the item is then looked up by ObjectIndex as a key.
            If Not projectedGeoms Is Nothing AndAlso Not projectedGeoms.Count < ObjectIndex Then
                Dim GeomItem As projectedGeomPoints = projectedGeoms(ObjectIndex)
                getSlopeAtStationLTG = getSlopeAtStationLTG(GeomItem, Sta)
            End If

        End Function

        ''' <summary>Liefert den Neigungswert zwischen zwei Stationen oder bereits den definierten Wert</summary>
        Private Function getSlopePercent(ByVal PntSta1 As Point2d, ByVal PntSta2 As Point2d) As Double
            ' Returns the slope in percent from the first to the second point, so a rise of 1.0
            ' over 10.0 of distance gives 10.0.
            getSlopePercent = 0.0

            ' Rounding both differences to six decimals lets tiny floating-point leftovers count
            ' as zero in the tests below.
            Dim dblDeltaX As Double = Math.Round(PntSta2.X - PntSta1.X, 6)
            Dim dblDeltaY As Double = Math.Round(PntSta2.Y - PntSta1.Y, 6)
            If Math.Abs(dblDeltaX) > 0 AndAlso Math.Abs(dblDeltaY) > 0 Then
                getSlopePercent = (dblDeltaY / dblDeltaX) * 100
            ElseIf Math.Abs(dblDeltaX) > 0 Then
                ' Equal heights over a real distance give 0.0, and two identical points also leave
                ' the result at 0.0.
                getSlopePercent = 0.0
            ElseIf Math.Abs(dblDeltaY) > 0 Then
                ' A height change with no horizontal distance is reported as Double.MaxValue
                ' rather than by dividing by zero.
                getSlopePercent = Double.MaxValue
            End If
        End Function

        ''' <summary>Ermittelt den Höhenwert aus einer DGM-Geometrie in einer Station, ansonsten liefert die Funktion Double.MinValue zurück</summary>
        Private Function getElevAtStationDGM(ByVal Sta As Double, ByVal DgmIndex As Integer) As Double
            ' Interpolates the terrain height at Sta linearly between the stations on each side of
            ' it; returns Double.MinValue when Sta lies outside the stations or the index is not
            ' 1.
            getElevAtStationDGM = Double.MinValue

            If DgmIndex = 1 Then
                Dim PntSta1 As Point2d, PntSta2 As Point2d
                Dim FoundLow As Boolean = False, FoundHigh As Boolean = False
                For Each ProfPnt As HMapProfilePoint In pStations.Values
                    Dim newSta As Double = ProfPnt.Dist0 + pStationBaseOffset
                    ' A station equal to Sta meets both conditions, so PntSta1 and PntSta2 become
                    ' the same point and the loop ends there.
                    If newSta <= Sta Then
                        PntSta1 = New Point2d(newSta, ProfPnt.Height)
                        FoundLow = True
                    End If
                    ' The first station at or beyond Sta ends the search, which again depends on
                    ' ascending station order.
                    If newSta >= Sta Then
                        PntSta2 = New Point2d(newSta, ProfPnt.Height)
                        FoundHigh = True : Exit For
                    End If
                Next


                If FoundLow AndAlso FoundHigh Then
                    Dim dblDeltaX As Double = PntSta2.X - PntSta1.X
                    If dblDeltaX > 0.0 Then
                        Dim dblDeltaY As Double = PntSta2.Y - PntSta1.Y
                        ' For example, with heights 100.0 at station 10 and 102.0 at station 20,
                        ' Sta 15 gives 100 + 2 × (5 / 10) = 101.0.
                        getElevAtStationDGM = PntSta1.Y + (dblDeltaY * ((Sta - PntSta1.X) / dblDeltaX))
                    Else
                        ' A zero difference means Sta hit a station exactly, so that station's
                        ' height is returned as it stands.
                        getElevAtStationDGM = PntSta1.Y 'gleicher X-Wert, gleicher Y-Wert,......
                    End If
                End If
            Else
                TORTERIOMessaging.MessageAdd2("Mehrfache DGM im Profil noch nicht unterstützt (aktuell abgefragt: DGM" & DgmIndex.ToString & ")", Nothing, TORTERIOMessaging.MsgTypes.MsgErr, False, Nothing)
            End If
        End Function

        ''' <summary>Ermittelt den Höhenwert aus einer LtgGeometrie in einer Station, ansonsten Double.MinValue</summary>
        Private Function getElevAtStationLTG(ByRef projectedGeomItem As projectedGeomPoints, ByVal Sta As Double) As Double
            ' Same linear interpolation as the DGM version, applied to the points of one projected
            ' geometry; a missing item gives Double.MinValue.
            getElevAtStationLTG = Double.MinValue

            If Not projectedGeomItem Is Nothing Then
                Dim PntSta1 As Point2d, PntSta2 As Point2d
                Dim FoundLow As Boolean = False, FoundHigh As Boolean = False
                For Each pGeomPoint As projectedGeomPoint In projectedGeomItem.GeomPoints.Values
                    Dim newSta As Double = pGeomPoint.Sta
                    If newSta <= Sta Then
                        PntSta1 = New Point2d(newSta, pGeomPoint.Elev)
                        FoundLow = True
                    End If
                    If newSta >= Sta Then
                        PntSta2 = New Point2d(newSta, pGeomPoint.Elev)
                        FoundHigh = True : Exit For
                    End If
                Next


                If FoundLow AndAlso FoundHigh Then
                    Dim dblDeltaX As Double = PntSta2.X - PntSta1.X
                    If dblDeltaX > 0.0 Then
                        Dim dblDeltaY As Double = PntSta2.Y - PntSta1.Y
                        getElevAtStationLTG = PntSta1.Y + (dblDeltaY * ((Sta - PntSta1.X) / dblDeltaX))
                    Else
                        getElevAtStationLTG = PntSta1.Y 'gleicher X-Wert, gleicher Y-Wert,......
                    End If
                End If
            End If

        End Function

        ''' <summary>Ermittelt den Höhenwert aus einer LtgGeometrie in einer Station, ansonsten Double.MinValue</summary>
        Private Function getElevAtStationLTG(ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints), ByVal Sta As Double, ObjectIndex As Integer) As Double
            ' Picks the geometry with the key ObjectIndex and hands it to the single-item
            ' overload; it returns Double.MinValue when the dictionary is Nothing or has fewer
            ' entries than ObjectIndex.
            getElevAtStationLTG = Double.MinValue

            If Not projectedGeoms Is Nothing AndAlso Not projectedGeoms.Count < ObjectIndex Then
                Dim GeomItem As projectedGeomPoints = projectedGeoms(ObjectIndex)
                getElevAtStationLTG = getElevAtStationLTG(GeomItem, Sta)
            End If

        End Function

        Private ReadOnly Property BandLabelType_DGM() As Boolean
            Get
                ' pBandLabelType is a bit set: 1 = DGM, 2 = LTG, 4 = INTERVAL; a value of 5 turns
                ' on the DGM and INTERVAL labels but not LTG.
                BandLabelType_DGM = (pBandLabelType And 1) = 1
            End Get
        End Property

        Private ReadOnly Property BandLabelType_LTG() As Boolean
            Get
                BandLabelType_LTG = (pBandLabelType And 2) = 2
            End Get
        End Property

        Private ReadOnly Property BandLabelType_INTERVAL() As Boolean
            Get
                BandLabelType_INTERVAL = (pBandLabelType And 4) = 4
            End Get
        End Property

#End Region

    End Class
End Class
