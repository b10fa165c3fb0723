' Draws a height profile diagram into AutoCAD model space, inside a transaction the caller opened,
' from the profile's station collection and settings. The drawn parts are the profile polyline,
' the axis lines, the per-point lines, the axis tick blocks and the raster lines. Each method
' creates or fetches its layer through createLayer, appends new entities to ModSp and registers
' them with TrAct. The methods other than the polyline one add each new ObjectId to the caller's
' ObjIDs collection. The polyline method instead keeps the newest line in pProfileLineObjID and
' erases the one stored there before. Errors are reported through MessageAdd and a False result
' rather than passed on to the caller.
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase


#Region "Static"

        ''' <summary>
        ''' Builds one 2D polyline through the diagram vertex of every usable station and records it
        ''' as the profile's single profile line. Returns True only when the new entity got a valid
        ''' ObjectId.
        ''' </summary>
        Private Function createProfilePlineFromStationColl(ByRef TrAct As Transaction,
                                                           ByRef AcadDoc As Document,
                                                           ByRef ModSp As BlockTableRecord) As Boolean
            Dim RetVal As Boolean = False
            ' Needs at least two stations and an open model space. A null ModSp is reported
            ' separately from a missing or too small station collection.
            If Me.pStations IsNot Nothing _
                    AndAlso Me.pStations.Count > 1 _
                    AndAlso ModSp IsNot Nothing Then
                Dim Pnts3d As New Point3dCollection
                Dim Point3d As Point3d
                ' Only stations that are valid, marked ShowInDiag and whose getVertexCoord
                ' succeeds give a vertex. For example, three stations with one hidden still give
                ' two points and a line.
                For Each ProfStat As HMapProfile.HMapProfilePoint In Me.pStations.Values
                    If ProfStat.isValid _
                        AndAlso ProfStat.ShowInDiag Then
                        If ProfStat.getVertexCoord(Me, Point3d) Then
                            Pnts3d.Add(Point3d)
                        End If
                    End If
                Next
                ' Filtering can drop the count below two even when the collection passed the
                ' guard, so it is checked again here.
                If Pnts3d.Count > 1 Then
                    Try
                        Dim Ok3D As Polyline2d
                        Dim LayID As ObjectId

                        ' The layer is created before the entity so the entity can be put on it.
                        ' If the returned id is unusable, the line stays on its default layer.
                        LayID = createLayer(TrAct,
                                            AcadDoc.Database,
                                            pProfileLayer,
                                            My.Settings.HMapPro_ProfLineLayerColor)
                        ' An open simple polyline with elevation 0, zero start and end widths and
                        ' no bulges; the vertices are taken in the order the stations' Values
                        ' enumeration returns them.
                        Ok3D = New Polyline2d(Poly2dType.SimplePoly,
                                              Pnts3d,
                                              0.0, False,
                                              0.0, 0.0, Nothing)

                        If LayID.IsValid _
                            AndAlso Not LayID.IsErased Then
                            Ok3D.LayerId = LayID
                        End If
                        ' The entity must be appended to the block and registered with the
                        ' transaction, otherwise it is not committed.
                        Dim ObjID As ObjectId = ModSp.AppendEntity(Ok3D)
                        TrAct.AddNewlyCreatedDBObject(Ok3D, True)
                        If ObjID.IsValid Then
                            'evtl. alte Polyline löschen
                            If Me.pProfileLineObjID.IsValid Then
                                ' The previous profile line is erased only after the new one was
                                ' appended. When creation fails, the old line and its stored id
                                ' therefore stay in place.
                                getObjectByObjectID(TrAct, Me.pProfileLineObjID, OpenMode.ForWrite).Erase(True)
                            End If
                            Me.pProfileLineObjID = ObjID 'Neu merken
                            RetVal = True
                        Else
                            MessageAdd("Fehler bei Erstellung der ProfilPolylinie",
                                       "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl")
                        End If
                    Catch ex As Exception
                        MessageAdd("Fehler bei Erstellung der ProfilPolylinie",
                                   "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl",
                                   ex)
                    End Try
                Else
                    MessageAdd("weniger als 2 Punkte in Profil",
                               "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl")
                End If
            Else
                ' A null ModSp is tested here because it is the only guard condition not tied to
                ' the station collection.
                If ModSp Is Nothing Then
                    MessageAdd("Modellbereich nicht zum Schreiben geöffnet",
                               "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl")
                Else
                    MessageAdd("Keine oder zu wenige Stationspunkte für Profil",
                               "TORTERIO.HMap.HMapObjects.HMapProfile.createProfilePlineFromStationColl")
                End If
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Draws one horizontal and one vertical axis line through the insertion point, spanning
        ''' the extents of the drawing. Returns True when axis lines are switched off. Returns False
        ''' when the upper extents are unset or an exception occurs.
        ''' </summary>
        Private Function createAxisLines(ByRef TrAct As Transaction,
                                         ByRef AcadDoc As Document,
                                         ByRef ModSp As BlockTableRecord,
                                         ByRef ObjIDs As ObjectIdCollection,
                                         AllExtents() As Double) As Boolean
            Dim RetVal As Boolean = True
            If Me.pAxisLinesShow Then
                Try
                    Dim LayID As ObjectId
                    Dim Extents() As Double
                    LayID = createLayer(TrAct,
                                        AcadDoc.Database,
                                        My.Settings.HMapPro_AxisLineLayer,
                                        My.Settings.HMapPro_AxisLineLayerColor)
                    ' Arrays are reference types, so Extents is the caller's AllExtents array:
                    ' lowering the minimum values below also changes them for the caller. Index 0
                    ' and 1 hold the minimum X and Y, index 2 and 3 the maximum X and Y.
                    Extents = AllExtents
                    ' Double.MinValue in the maximum slots means no extents were collected, so no
                    ' axis is drawn.
                    If Extents(2) > Double.MinValue AndAlso Extents(3) > Double.MinValue Then
                        ' The minimums are widened to include the insertion point, but the
                        ' maximums are not. With extents 10,5,100,50 and the insertion point at
                        ' 0,0, the x axis runs from 0 to 100 at Y 0 and the y axis from 0 to 50 at
                        ' X 0.
                        If Extents(0) > Me.pInsPnt.X Then Extents(0) = Me.pInsPnt.X
                        If Extents(1) > Me.pInsPnt.Y Then Extents(1) = Me.pInsPnt.Y
                        'die ProfilAchse selber ist bereits gemalt

                        'Breite/Länge einer x-Achse
                        Dim AchsLinie1 As New Line(New Point3d(Extents(0), Me.pInsPnt.Y, 0), New Point3d(Extents(2), Me.pInsPnt.Y, 0))
                        If LayID.IsValid Then
                            AchsLinie1.LayerId = LayID
                        End If
                        ' Each line's id is collected in ObjIDs so the caller can track everything
                        ' drawn for the diagram.
                        ObjIDs.Add(ModSp.AppendEntity(AchsLinie1))
                        TrAct.AddNewlyCreatedDBObject(AchsLinie1, True)
                        'Breite/Länge einer y-Achse
                        Dim AchsLinie2 As New Line(New Point3d(Me.pInsPnt.X, Extents(1), 0), New Point3d(Me.pInsPnt.X, Extents(3), 0))
                        If LayID.IsValid Then
                            AchsLinie2.LayerId = LayID
                        End If
                        ObjIDs.Add(ModSp.AppendEntity(AchsLinie2))
                        TrAct.AddNewlyCreatedDBObject(AchsLinie2, True)
                    Else
                        RetVal = False
                    End If
                Catch ex As Exception
                    MessageAdd("Fehler bei Erstellung von Profilachslinien",
                               "TORTERIO.HMap.HMapObjects.HMapProfile.createAxisLines",
                               ex)
                    RetVal = False
                End Try
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Draws the per-point lines for every station on one layer, then for every projected
        ''' geometry point on a second layer. The drawing is delegated to the two createPntLines
        ''' overloads of HMapProfilePoint.
        ''' </summary>
        Private Function createPntLines(ByRef TrAct As Transaction,
                                        ByRef AcadDoc As Document,
                                        ByRef ModSp As BlockTableRecord,
                                        ByRef ObjIDs As ObjectIdCollection,
                                        ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            Dim RetVal As Boolean = True
            ' One flag is enough to run, because the point methods receive the profile and decide
            ' themselves which direction to draw.
            If Me.pPntLineXShow OrElse Me.pPntLineYShow Then
                Dim LayID As ObjectId
                LayID = createLayer(TrAct,
                                    AcadDoc.Database,
                                    My.Settings.HMapPro_PntLineLayer,
                                    My.Settings.HMapPro_PntLineLayerColor)
                ' The first station that fails stops the station loop and sets the result to
                ' False.
                For Each profilStation As HMapProfile.HMapProfilePoint In Me.pStations.Values
                    If Not profilStation.createPntLines(TrAct, AcadDoc, ModSp, Me, LayID, ObjIDs) Then
                        RetVal = False
                        Exit For
                    End If
                Next
                ' Projected geometries are optional. Without them only the station lines are
                ' drawn.
                If Not projectedGeoms Is Nothing Then
                    Dim LayID2 As ObjectId
                    LayID2 = createLayer(TrAct,
                                        AcadDoc.Database,
                                        My.Settings.HMapPro_ProfLineLayer2,
                                        My.Settings.HMapPro_ProfLineLayerColor2)
                    For Each projectGeomPnts As HMapProfile.projectedGeomPoints In projectedGeoms.Values
                        For Each projectGeomPnt As HMapProfile.projectedGeomPoint In projectGeomPnts.GeomPoints.Values
                            If Not HMapProfile.HMapProfilePoint.createPntLines(TrAct, AcadDoc, ModSp, Me, LayID2, ObjIDs, projectGeomPnt) Then
                                RetVal = False
                                ' Exit For leaves only the inner loop, so the remaining geometry
                                ' groups are still drawn while the result stays False.
                                Exit For
                            End If
                        Next
                    Next
                End If
            End If
            Return RetVal
        End Function


        ''' <summary>
        ''' Inserts tick blocks along the x axis at the profile's base height and along the y axis
        ''' at the station base offset, and fills their attributes with distance or height. Returns
        ''' True when neither axis is enabled.
        ''' </summary>
        Private Function createTics(ByRef TrAct As Transaction,
                                    ByRef AcadDoc As Document,
                                    ByRef ModSp As BlockTableRecord,
                                    ByRef ObjIDs As ObjectIdCollection,
                                    AllExents() As Double) As Boolean
            Dim RetVal As Boolean = False
            ' An axis only gets ticks when it is switched on and its text scale is positive,
            ' because that scale sizes the inserted blocks.
            If (Me.pTicsXShow AndAlso Me.pAxisTextXScale > 0) _
                        OrElse (Me.pTicsYShow AndAlso Me.pAxisTextYScale > 0) Then
                'Höhe und Breite der Gesamten Profillinie ermitteln
                Dim DistMin As Double = 9999999
                ' The plus and minus 9999999 start values are replaced by the first station. With
                ' no stations they stay, and the minimums end up above the maximums.
                Dim DistMax As Double = -9999999
                Dim HeighMin As Double = 9999999
                Dim HeighMax As Double = -9999999

                Dim TicsXOrg As Double
                Dim TicsYOrg As Double
                ' The range covers all stations, including invalid or hidden ones, unlike the
                ' profile polyline.
                For Each ProfilStation As HMapProfile.HMapProfilePoint In Me.pStations.Values
                    If ProfilStation.Dist0 < DistMin Then DistMin = ProfilStation.Dist0
                    If ProfilStation.Dist0 > DistMax Then DistMax = ProfilStation.Dist0
                    If ProfilStation.Height < HeighMin Then HeighMin = ProfilStation.Height
                    If ProfilStation.Height > HeighMax Then HeighMax = ProfilStation.Height
                Next
                ' Distances are shifted by the station base offset, so ticks and their labels use
                ' offset stations.
                DistMin = DistMin + Me.pStationBaseOffset
                DistMax = DistMax + Me.pStationBaseOffset
                ' The height range is widened down to the base height. Each tick origin is the
                ' smallest multiple of the interval strictly above the minimum: with a minimum of
                ' 12 and an interval of 10, Int(22 / 10) = 2 gives 20, and a minimum of exactly 20
                ' gives 30.
                If Me.pBaseHeight < HeighMin Then HeighMin = Me.pBaseHeight

                'Grenzwerte für die Ausgabe berücksichtigen
                'Tics x
                TicsXOrg = Me.pTicsXInterval * Int((DistMin + Me.pTicsXInterval) / Me.pTicsXInterval)

                'Tics y
                TicsYOrg = Me.pTicsYInterval * Int((HeighMin + Me.pTicsYInterval) / Me.pTicsYInterval)

                Dim LayID As ObjectId
                LayID = createLayer(TrAct,
                                    AcadDoc.Database,
                                    My.Settings.HMapPro_AxisTicsLayer,
                                    My.Settings.HMapPro_AxisTicsLayerColor)
                'Ticblöcke einfügen
                RetVal = True

                If Me.pTicsXShow AndAlso Me.pAxisTextXScale > 0 Then
                    'Blockdefinition suchen
                    Dim TicBlockName As String = BlockNameToFullName(TrAct, AcadDoc, My.Settings.HMapPro_AxisTicsXBlockName,
                        {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                    ' An empty name means the block could not be resolved from the drawing or from
                    ' the two symbol directories. Both directories have their path placeholder
                    ' replaced first, the preferred one by comparing in upper case.
                    If TicBlockName.Length > 0 Then
                        'alle x-Specs einfügen
                        Dim Dist2 As Double
                        ' Ticks run from the origin up to and including DistMax when it falls on a
                        ' multiple of the interval.
                        For Dist2 = TicsXOrg To DistMax Step Me.pTicsXInterval
                            Dim InsPnt As New Point3d
                            ' A distance that cannot be mapped to a diagram coordinate is skipped
                            ' without affecting the result.
                            If HMapProfile.HMapProfilePoint.getCADCoord(Me, Dist2, Me.pBaseHeight, InsPnt) Then
                                ' The block is scaled by the axis text scale times the
                                ' profile-wide ScaleAll.
                                Dim AcBlRefID As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModSp, TicBlockName, InsPnt, LayID, Me.pAxisTextXScale * Me.ScaleAll)
                                If AcBlRefID.IsValid Then
                                    'Attribute beschriften
                                    ObjIDs.Add(AcBlRefID)
                                    ' The new block's attributes are labelled with the offset
                                    ' distance of this tick.
                                    Me.calcAttributes(TrAct, AcadDoc, AcBlRefID, Dist2)
                                Else
                                    ' A failed insert stops only the x ticks. The y ticks below
                                    ' are still attempted.
                                    RetVal = False
                                    'Innere Funktionen zum Erzeugen halten alles Nötige fest...
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_AxisTicsXBlockName & "')", _
                                    "TORTERIO.HMap.HMapObjects.HMapProfile.createTics")

                        RetVal = False
                    End If
                End If

                ' Works like the x ticks, but walks heights from TicsYOrg to HeighMax. For
                ' example, a minimum of 101.3, base height 100 and interval 5 give ticks at 105,
                ' 110 and so on.
                If Me.pTicsYShow AndAlso Me.pAxisTextYScale > 0 Then
                    'Blockdefinition suchen
                    Dim TicBlockName As String = BlockNameToFullName(TrAct, AcadDoc, My.Settings.HMapPro_AxisTicsYBlockName,
                        {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                    If TicBlockName.Length > 0 Then
                        Dim Heigh2 As Double
                        For Heigh2 = TicsYOrg To HeighMax Step Me.pTicsYInterval
                            Dim InsPnt As New Point3d
                            ' Every y tick sits at the station base offset, that is the left edge
                            ' of the diagram in offset stations.
                            If HMapProfile.HMapProfilePoint.getCADCoord(Me, Me.pStationBaseOffset, Heigh2, InsPnt) Then
                                Dim AcBlRefID As ObjectId = BlockRefInsert(TrAct, AcadDoc, ModSp, TicBlockName, InsPnt, LayID, Me.pAxisTextYScale * Me.ScaleAll)
                                If AcBlRefID.IsValid Then
                                    'Attribute beschriften
                                    ObjIDs.Add(AcBlRefID)
                                    ' The distance argument 0 is passed with the tick height for
                                    ' the attribute labels.
                                    Me.calcAttributes(TrAct, AcadDoc, AcBlRefID, 0, Heigh2)
                                Else
                                    RetVal = False
                                    'Innere Funktionen zum Erzeugen halten alles Nötige fest...
                                    Exit For
                                End If
                            End If
                        Next

                    Else
                        MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_AxisTicsYBlockName & "')", _
                                    "TORTERIO.HMap.HMapObjects.HMapProfile.createTics")

                        RetVal = False
                    End If
                End If
                'Sonst nix zu Malen...
            Else
                ' Nothing to draw counts as success.
                RetVal = True
            End If
            Return RetVal
        End Function

        ''' <summary>
        ''' Draws the raster grid: vertical lines at the profile's station intervals and horizontal
        ''' lines at its elevation intervals, each direction on its own layer.
        ''' </summary>
        Private Function createRasterLines(ByRef TrAct As Transaction,
                                           ByRef AcadDoc As Document,
                                           ByRef ModSp As BlockTableRecord,
                                           ByRef ObjIDs As ObjectIdCollection,
                                           AllExents() As Double) As Boolean
            Dim RetVal As Boolean = True
            Dim LayID As ObjectId
            If Me.pPntLineRasterXShow _
                            OrElse Me.pPntLineRasterYShow Then
                ' The result is True here and is not changed by any branch below, so this method
                ' never reports a failure.
                RetVal = True

                If Me.pPntLineRasterXShow Then
                    LayID = createLayer(TrAct,
                                        AcadDoc.Database,
                                        My.Settings.HMapPro_PntLineRasterX_Layer,
                                        My.Settings.HMapPro_PntLineRasterX_LayerColor)
                    ' Each vertical raster line starts at the base height of its station.
                    For Each Sta As Double In Me.getProfileIntervalsSTA
                        'Punkte ermitteln
                        Dim StartPnt As New Point3d
                        Dim EndPnt As New Point3d
                        Dim Y As Double
                        If HMapProfile.HMapProfilePoint.getCADCoord(Me, Sta, Me.pBaseHeight, StartPnt) Then
                            Y = Double.MinValue
                            ' The end height depends on the cut mode. Modes 1 and 2 both take the
                            ' terrain elevation from getElevAtStationDGM with argument 1, and mode
                            ' 3 takes the profile's maximum elevation. Any other mode leaves Y at
                            ' Double.MinValue.
                            Select Case Me.pPntLineRasterXCUT
                                Case 1
                                    Y = Me.getElevAtStationDGM(Sta, 1)
                                Case 2
                                    Y = Me.getElevAtStationDGM(Sta, 1)
                                Case 3
                                    Y = Me.getProfileElevMax
                            End Select
                            ' Without an end height, for example in an unknown mode, no line is
                            ' drawn at that station.
                            If Y > Double.MinValue Then
                                If HMapProfile.HMapProfilePoint.getCADCoord(Me, Sta, Y, EndPnt) Then
                                    'offsetlinie 
                                    Dim Li As New Line(StartPnt, EndPnt)
                                    ' Unlike the other methods, the layer id is assigned without
                                    ' checking it.
                                    Li.LayerId = LayID
                                    ObjIDs.Add(ModSp.AppendEntity(Li))
                                    TrAct.AddNewlyCreatedDBObject(Li, True)
                                End If
                            End If
                        End If
                    Next
                End If
                If Me.pPntLineRasterYShow Then
                    LayID = createLayer(TrAct,
                                        AcadDoc.Database,
                                        My.Settings.HMapPro_PntLineRasterY_Layer,
                                        My.Settings.HMapPro_PntLineRasterY_LayerColor)
                    ' Every horizontal line spans the full station range of the profile.
                    Dim Station1 As Double = Me.getProfileSTAMin
                    Dim Station2 As Double = Me.getProfileSTAMax
                    For Each ELEV As Double In Me.getProfileIntervalsELEV
                        'Punkte ermitteln
                        Dim StartPnt As New Point3d
                        Dim EndPnt As New Point3d
                        ' A line is only drawn when both end points map to diagram coordinates.
                        If HMapProfile.HMapProfilePoint.getCADCoord(Me, Station1, ELEV, StartPnt) _
                                        AndAlso HMapProfile.HMapProfilePoint.getCADCoord(Me, Station2, ELEV, EndPnt) Then

                            'offsetlinie 
                            Dim Li As New Line(StartPnt, EndPnt)
                            Li.LayerId = LayID
                            ObjIDs.Add(ModSp.AppendEntity(Li))
                            TrAct.AddNewlyCreatedDBObject(Li, True)
                        End If
                    Next
                End If
            End If
            ' The unused extents argument has no effect on the result.
            Return RetVal
        End Function

#End Region

    End Class
End Class
