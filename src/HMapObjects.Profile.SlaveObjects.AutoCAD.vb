' Keeps a height profile object linked to the AutoCAD entities that belong to it, tying them
' together through extended data whose application name is the profile's Key. getAllSlaveGeom and
' getAllBaseGeom read the drawing back into the object. The first finds the axis, the profile line
' and the generated slave entities; the second rebuilds the station list from the base entities
' along the axis. createSlaveObjects redraws the diagram from those stations into model space and
' records each new entity in pSlaveObjectIDs, which deleteSlaveObjects later erases.
' explodeProfile strips the profile tags, and isBaseEntIncluded tells whether a set of ids touches
' anything the profile depends on. All of them work inside the caller's transaction; apart from
' isBaseEntIncluded, they catch exceptions and report failure as a False result, mostly with a
' logged message.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop.Common
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapObjects

    Partial Public Class HMapProfile
        Inherits HMapObjectBase

#Region "profEntityBuild"
        ''' <summary>
        ''' removes the profile information from the entities of the ProfileEntity
        ''' </summary>
        Public Function explodeProfile(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            ' Clears the profile tags from each entity the object holds ids for, inside the
            ' caller's transaction; the AcadDoc argument is not used. Returns False only when an
            ' exception occurs, after logging it.
            Dim tmpR As Boolean = True
            Try
                ' Setting XData with nothing but the application name (group code 1001) leaves
                ' that application with no data values. Each entity therefore loses the role code
                ' it carried under Key but keeps its geometry.
                Dim eedKeyIDs As Short() = {1001}
                Dim eedKeyVals As Object() = {Key}
                Dim eedIdxIDs As Short() = {1001}
                ' The profile line also carries data under the application name HMapProf, which is
                ' cleared the same way below.
                Dim eedIdxVals As Object() = {"HMapProf"}
                If pAchseObjID.IsValid Then
                    CType(getObjectByObjectID(TrAct, pAchseObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(eedKeyIDs, eedKeyVals)
                End If

                If pProfileLineObjID.IsValid Then
                    CType(getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(eedKeyIDs, eedKeyVals)
                    CType(getObjectByObjectID(TrAct, pProfileLineObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(eedIdxIDs, eedIdxVals)
                End If

                If pStations IsNot Nothing Then
                    For Each pPt As HMapProfilePoint In pStations.Values
                        Dim tmpObjID As ObjectId

                        ' Station points refer to the entity they came from: the terrain model for
                        ' Dgm points and the block reference for Punkt points. The Select sets no
                        ' id for any other point type.
                        Select Case pPt.PntType
                            Case ProfEntityType.Dgm
                                tmpObjID = pPt.DgmObjID
                            Case ProfEntityType.Punkt
                                tmpObjID = pPt.BlockObjID
                        End Select


                        If tmpObjID.IsValid Then
                            CType(getObjectByObjectID(TrAct, tmpObjID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(eedKeyIDs, eedKeyVals)
                        End If
                    Next
                End If


                ' Generated diagram parts lose their tag too. The id collection itself is left as
                ' it is.
                If pSlaveObjectIDs IsNot Nothing Then
                    For Each objID As ObjectId In pSlaveObjectIDs
                        If objID.IsValid Then
                            CType(getObjectByObjectID(TrAct, objID, OpenMode.ForWrite).AcadObject, AcadEntity).SetXData(eedKeyIDs, eedKeyVals)
                        End If
                    Next
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd("Fehler bei Entfernung der Profil-Objektinformationen", "TORTERIO.HMap.HMapObjects.HMapProfile.explodeProfile", ex, MsgTypes.Err, False, Nothing)
                tmpR = False
            End Try

            Return tmpR

        End Function
#End Region

#Region "SlaveObjectBuild"

        ''' <summary>
        ''' Rebuilds the whole drawn diagram for this profile in model space. It needs at least one
        ''' station and a valid axis, which getAllBaseGeom and getAllSlaveGeom provide; otherwise it
        ''' logs an error and returns False. AllExtents is passed through to the builders for axis
        ''' lines, tics, raster lines and cross-section points.
        ''' </summary>
        Public Function createSlaveObjects(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                       AllExtents() As Double) As Boolean

            Dim tmpR As Boolean = True
            Try

                'profile + axisline + tics + rasterlines
                ' for each station line, labels, textlines, Dgm-Crosslines, other slave objects

                If pStations IsNot Nothing AndAlso pStations.Count > 0 Then
                    If pAchseObjID.IsValid Then
                        Dim BlockTabRec As BlockTableRecord = getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
                        If BlockTabRec IsNot Nothing Then
                            If My.Settings.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(vbCr & "Regen HMapObj: " & Key, False, False, True)

                            ' The value -999 marks an unset base height. In that case the base
                            ' height is computed automatically before the profile polyline is
                            ' built.
                            If BaseHeight = -999 Then
                                BaseHeight = getBaseHeightAuto()
                            End If

                            ' The result of this call seeds tmpR, so a failure here skips every
                            ' later builder in the chain.
                            tmpR = createProfilePlineFromStationColl(TrAct, AcadDoc, BlockTabRec)
                            Dim gemPnts As Dictionary(Of Integer, projectedGeomPoints) = Nothing
                            ' Entities that getAllSlaveGeom found inside the profile area are
                            ' projected into the profile. The arrays are sized for all ids, filled
                            ' only with valid, non-erased ones, and then shrunk to the filled
                            ' count.
                            If pGeomInsideProfileObjIDs IsNot Nothing AndAlso pGeomInsideProfileObjIDs.Count > 0 Then
                                Dim sLayers(pGeomInsideProfileObjIDs.Count - 1) As String
                                Dim geomPnts(pGeomInsideProfileObjIDs.Count - 1) As projectedGeomPoints
                                Dim idx As Integer = 0
                                For Each objID As ObjectId In pGeomInsideProfileObjIDs
                                    If objID.IsValid AndAlso Not objID.IsErased Then
                                        Dim gemPnt As New projectedGeomPoints(TrAct, objID, Me)
                                        sLayers(idx) = gemPnt.LayerName
                                        geomPnts(idx) = gemPnt
                                        idx += 1
                                    End If
                                Next
                                ' Example: three ids with one erased give idx = 2, and the arrays
                                ' are cut to two entries. Array.Sort then orders both arrays by
                                ' layer name, so layers B and A become A then B, and the
                                ' dictionary keys them 1 and 2. With no usable id, gemPnts stays
                                ' Nothing and the builders receive it that way.
                                If idx > 0 Then
                                    ReDim Preserve sLayers(idx - 1)
                                    ReDim Preserve geomPnts(idx - 1)
                                    Array.Sort(sLayers, geomPnts)
                                    gemPnts = New Dictionary(Of Integer, projectedGeomPoints)
                                    For idx = geomPnts.GetLowerBound(0) To geomPnts.GetUpperBound(0)
                                        gemPnts.Add(idx + 1, geomPnts(idx))
                                    Next

                                Else
                                    gemPnts = Nothing
                                End If
                            End If

                            ' Any previous slave collection is disposed and replaced by a fresh
                            ' one, so the builders record only the entities they create now. The
                            ' old entities themselves are not erased here; only their ids are
                            ' dropped.
                            If pSlaveObjectIDs IsNot Nothing Then
                                pSlaveObjectIDs.Dispose()
                                pSlaveObjectIDs = Nothing
                            End If
                            pSlaveObjectIDs = New ObjectIdCollection

                            ' The builders run in a fixed order, and each one runs only while all
                            ' earlier ones have succeeded. Axis lines, tics and raster lines are
                            ' drawn only when the runtime type is exactly HMapProfile, so derived
                            ' classes skip them. Point symbols and draw functions run only when
                            ' pPntSymbDraw is set.
                            If tmpR AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then tmpR = createAxisLines(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs, AllExtents)
                            If tmpR Then tmpR = createPntLines(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs, gemPnts)
                            If tmpR AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then tmpR = createTics(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs, AllExtents)
                            If tmpR AndAlso Me.GetType.Equals(GetType(HMapProfile)) Then tmpR = createRasterLines(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs, AllExtents)
                            If tmpR Then tmpR = createStationBlocks(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs, gemPnts)
                            If tmpR Then tmpR = createPLineBlocks(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs, gemPnts)
                            If tmpR Then tmpR = createBaseBlock(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs)
                            If tmpR AndAlso pPntSymbDraw Then tmpR = createPLineSymbs(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs)
                            If tmpR AndAlso pPntSymbDraw Then tmpR = execDrawFunctions(TrAct, AcadDoc, BlockTabRec, pSlaveObjectIDs)
                            ' Rescaling the projected geometry comes after the drawing builders
                            ' and before the cross-section points, which also receive the axis id
                            ' and the projected geometry.
                            If tmpR Then tmpR = rescaleGeomProjected(TrAct, AcadDoc, BlockTabRec)
                            If tmpR Then tmpR = createCrossSectionPoints(TrAct, AcadDoc, BlockTabRec, pAchseObjID, pSlaveObjectIDs, AllExtents, gemPnts)

                            If My.Settings.HMapDebugOutput Then TORTERIOAcConn.AcSendMessage(" finished", True, False, True)
                        Else
                            ' The error messages in this If chain give createNew as their source;
                            ' only the catch-all below names this method.
                            MessageAdd("Modellbereich kann nicht zum Schreiben geöffnet werden", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew", Nothing, MsgTypes.Err, False, Nothing)
                            tmpR = False
                        End If

                    Else
                        MessageAdd("keine Achse definiert", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew", Nothing, MsgTypes.Err, False, Nothing)
                        tmpR = False
                    End If
                Else
                    MessageAdd("keine Basiselemente zur Höhenermittlung vorhanden (Dgm bzw. Vermessungspunkte)", "TORTERIO.HMap.HMapObjects.HMapProfile.createNew", Nothing, MsgTypes.Err, False, Nothing)
                    tmpR = False
                End If

            Catch ex As Exception
                MessageAdd("Fehler beim Erstellen von ProfilDiagramm-Teilen", "TORTERIO.HMap.HMapObjects.HMapProfile.createSlaveObjects", ex, MsgTypes.Err, False, Nothing)
                tmpR = False
            End Try


            Return tmpR
        End Function

#End Region

#Region "DataBuild"
        ''' <summary>
        ''' Reads the profile's parts back from the drawing. It selects all entities tagged with Key
        ''' and sorts them by the role code stored in their extended data. Unless ReInit is set, an
        ''' object whose axis and profile line ids are already valid counts as loaded, and nothing
        ''' is read. A reload also resets pStations to an empty list, so the stations must be
        ''' rebuilt before createSlaveObjects, which rejects an empty list. Returns True only when
        ''' both the axis and the profile line are known.
        ''' </summary>
        Public Function getAllSlaveGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                   ReInit As Boolean, getExtGeomsInsideExtents As Boolean) As Boolean

            Dim tmpR As Boolean = False
            ' Extents gathers the union of the boxes of the profile line and the slave entities.
            ' hasExtents records whether the first box has been taken: the first box is assigned,
            ' and later ones are merged into it.
            Dim Extents As New Autodesk.AutoCAD.DatabaseServices.Extents3d
            Dim hasExtents As Boolean = False


            If Key IsNot Nothing AndAlso Key.Length > 0 Then
                Try
                    If Not ReInit AndAlso pAchseObjID.IsValid AndAlso pProfileLineObjID.IsValid Then
                        'already init, obviously
                        tmpR = True
                    Else

                        If pSlaveObjectIDs IsNot Nothing Then
                            pSlaveObjectIDs.Dispose()
                            pSlaveObjectIDs = Nothing
                        End If
                        pStations = New SortedList(Of Double, HMapProfilePoint)

                        pSlaveObjectIDs = New ObjectIdCollection
                        Dim ssEnts As Autodesk.AutoCAD.EditorInput.SelectionSet = getSelectionSet_ByEEDAppName(AcadDoc.Editor, Key, False, "")
                        If ssEnts IsNot Nothing AndAlso ssEnts.GetObjectIds.Length > 0 Then
                            For Each SSEnt As Autodesk.AutoCAD.EditorInput.SelectedObject In ssEnts
                                Dim tmpEnt As DatabaseServices.Entity = TrAct.GetObject(SSEnt.ObjectId, OpenMode.ForRead)
                                Dim EedData() As Autodesk.AutoCAD.DatabaseServices.TypedValue = tmpEnt.XData.AsArray()
                                ' Each entity's XData is scanned for a 1001 entry equal to Key.
                                ' The entry right after it holds the role code.
                                For idx As Integer = 0 To EedData.GetUpperBound(0)
                                    If EedData(idx).TypeCode = 1001 Then
                                        If CStr(EedData(idx).Value.ToString) = Key Then
                                            Select Case CInt(EedData(idx + 1).Value)
                                                Case HMapObjPnt.AchseEED
                                                    pAchseObjID = SSEnt.ObjectId
                                                Case HMapObjPnt.ProfileEED
                                                    pProfileLineObjID = SSEnt.ObjectId
                                                    If hasExtents Then Extents.AddExtents(tmpEnt.GeometricExtents) Else Extents = tmpEnt.GeometricExtents : hasExtents = True
                                                Case HMapObjPnt.ProfileSlave
                                                    pSlaveObjectIDs.Add(SSEnt.ObjectId)
                                                    If hasExtents Then Extents.AddExtents(tmpEnt.GeometricExtents) Else Extents = tmpEnt.GeometricExtents : hasExtents = True
                                                ' The base geometry roles are ignored here because
                                                ' getAllBaseGeom evaluates them. Any unrecognized
                                                ' role code is treated as a slave object.
                                                Case HMapObjPnt.ProfBaseGeom
                                                Case HMapObjPnt.ProfBaseEnt
                                                Case HMapObjPnt.ProfBaseDgm
                                                Case Else
                                                    pSlaveObjectIDs.Add(SSEnt.ObjectId)
                                                    If hasExtents Then Extents.AddExtents(tmpEnt.GeometricExtents) Else Extents = tmpEnt.GeometricExtents : hasExtents = True
                                            End Select
                                        End If
                                    End If
                                Next

                            Next
                        End If


                        ' Optionally collects the entities that lie fully inside the profile's
                        ' extents, for createSlaveObjects to project into the diagram. The layer
                        ' filter comes from the settings, and * (all layers) is used when it is
                        ' empty.
                        If getExtGeomsInsideExtents Then
                            pGeomInsideProfileObjIDs = New ObjectIdCollection


                            Dim layerfilter As String = My.Settings.HMapPro_ProjGeom_LayerFilter

                            If String.IsNullOrWhiteSpace(layerfilter) Then
                                layerfilter = "*"
                            End If
                            Dim ssGeomEnts As Autodesk.AutoCAD.EditorInput.SelectionSet = getSelectionSet_ByObjectType(AcadDoc.Editor, "INSERT,*LINE*,*TEXT*,POINT", layerfilter, True, False, "")
                            If ssGeomEnts IsNot Nothing AndAlso ssGeomEnts.Count > 0 Then
                                For Each objID As ObjectId In ssGeomEnts.GetObjectIds
                                    If objID.IsValid AndAlso Not objID.IsErased Then
                                        Dim tmpEnt As DatabaseServices.Entity = TrAct.GetObject(objID, OpenMode.ForRead)
                                        Try
                                            Dim Ext As Autodesk.AutoCAD.DatabaseServices.Extents3d = tmpEnt.GeometricExtents
                                            ' Containment is tested in X and Y only, and touching
                                            ' edges count as inside. Example: a profile box of
                                            ' 0..100 by 0..50 rejects an entity spanning 10..20 by
                                            ' 5..60, because its maximum Y of 60 exceeds 50.
                                            If Extents.MinPoint.X <= Ext.MinPoint.X AndAlso Extents.MinPoint.Y <= Ext.MinPoint.Y Then
                                                If Extents.MaxPoint.X >= Ext.MaxPoint.X AndAlso Extents.MaxPoint.Y >= Ext.MaxPoint.Y Then
                                                    pGeomInsideProfileObjIDs.Add(objID)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            ' Reading the extents throws for some entities. Those
                                            ' are logged as warnings with their handle in hex and
                                            ' skipped, so the scan continues.
                                            MessageAdd2("Error evaluating GeomExtents for Profile (Handle: &h" & Hex(objID.Handle.Value) & ")", ex, MsgTypes.Warn, False, Nothing)
                                        End Try
                                    End If
                                Next
                            End If

                        End If

                    End If
                Catch ex As Exception
                    MessageAdd("Fehler beim Einlesen der Profil-Teile", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllSlaveGeom", ex, MsgTypes.Err, False, Nothing)
                    Return False
                End Try
                If pAchseObjID.IsValid AndAlso pProfileLineObjID.IsValid Then
                    tmpR = True
                End If
            Else
                tmpR = False
            End If


            Return tmpR
        End Function


        ''' <summary>
        ''' Rebuilds pStations, the height points along the axis keyed by Dist0, from all entities
        ''' tagged with Key as base geometry. It needs a Key and a valid axis id, so getAllSlaveGeom
        ''' must have found the axis first. Unless ReInit is set, an existing non-empty station list
        ''' is kept. Returns True only when at least two stations result.
        ''' </summary>
        Public Function getAllBaseGeom(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document,
                                   ReInit As Boolean) As Boolean

            Dim tmpR As Boolean = False

            If Key IsNot Nothing AndAlso Key.Length > 0 Then
                If pAchseObjID.IsValid Then
                    Try
                        If Not ReInit AndAlso pStations IsNot Nothing AndAlso pStations.Count > 0 Then
                            'already init, obviously
                            tmpR = True
                        Else
                            ' The axis is opened as a Curve. An axis of another type makes the
                            ' cast throw, and the Catch returns False.
                            Dim tmpCurve As DatabaseServices.Curve = TrAct.GetObject(pAchseObjID, OpenMode.ForRead)
                            If tmpCurve IsNot Nothing Then
                                ' A copy of the axis projected onto the XY plane through the
                                ' origin is used for the intersections, so base entities at other
                                ' elevations still cross it in plan.
                                Dim ProjCurve As Curve = tmpCurve.GetOrthoProjectedCurve(New Geometry.Plane)

                                If pStations IsNot Nothing Then
                                    pStations.Clear()
                                    pStations = Nothing
                                End If

                                pStations = New SortedList(Of Double, HMapProfilePoint)

                                Dim ssEnts As Autodesk.AutoCAD.EditorInput.SelectionSet = getSelectionSet_ByEEDAppName(AcadDoc.Editor, Key, False, "")
                                If ssEnts IsNot Nothing AndAlso ssEnts.GetObjectIds.Length > 0 Then
                                    For Each SSEnt As Autodesk.AutoCAD.EditorInput.SelectedObject In ssEnts

                                        ' test for same key
                                        Dim EedData() As Autodesk.AutoCAD.DatabaseServices.TypedValue = getObjectByObjectID(TrAct, SSEnt.ObjectId, OpenMode.ForRead).XData.AsArray
                                        ' This is the same Key and role code scan as in
                                        ' getAllSlaveGeom. Here only the three base roles add
                                        ' stations, and the other roles are skipped.
                                        For idx As Integer = 0 To EedData.GetUpperBound(0)
                                            If EedData(idx).TypeCode = 1001 Then
                                                If CStr(EedData(idx).Value.ToString) = Key Then
                                                    Select Case CInt(EedData(idx + 1).Value)
                                                        Case HMapObjPnt.AchseEED
                                                        Case HMapObjPnt.ProfileEED
                                                        Case HMapObjPnt.ProfileSlave
                                                        Case HMapObjPnt.ProfBaseGeom
                                                            'additional Point
                                                            Dim ProfPnt As New HMapProfilePoint(TrAct, AcadDoc, SSEnt.ObjectId, tmpCurve)
                                                            ' Stations are unique per Dist0, so a point at a
                                                            ' distance already present is dropped and the first
                                                            ' entity read wins. Example: two points both at 12.5
                                                            ' keep only the first one.
                                                            If ProfPnt IsNot Nothing AndAlso ProfPnt.isValid AndAlso Not pStations.ContainsKey(ProfPnt.Dist0) Then
                                                                pStations.Add(ProfPnt.Dist0, ProfPnt)
                                                            End If
                                                        Case HMapObjPnt.ProfBaseEnt

                                                            ' Invalid or erased base entities are skipped
                                                            ' without a message.
                                                            If SSEnt.ObjectId.IsValid AndAlso Not SSEnt.ObjectId.IsErased Then
                                                                Dim tmpEnt As DatabaseServices.Curve = TrAct.GetObject(SSEnt.ObjectId, OpenMode.ForRead)
                                                                ' Each crossing of the flattened axis with the base
                                                                ' curve becomes a station. Its distance is measured
                                                                ' on the flattened axis at the point's X and Y, and
                                                                ' the intersection point's Z is passed along with
                                                                ' it.
                                                                Dim PntColl As Geometry.Point3dCollection = getProjectedIntersectionPoints(ProjCurve, tmpEnt)
                                                                If PntColl IsNot Nothing AndAlso PntColl.Count > 0 Then
                                                                    For Each PPnt As Geometry.Point3d In PntColl
                                                                        Dim ProfPntDist As Double = ProjCurve.GetDistAtPoint(New Geometry.Point3d(PPnt.X, PPnt.Y, 0.0))
                                                                        Dim ProfPnt As New HMapProfilePoint(TrAct, AcadDoc, SSEnt.ObjectId, ProfPntDist, PPnt.Z)
                                                                        If ProfPnt IsNot Nothing AndAlso ProfPnt.isValid AndAlso Not pStations.ContainsKey(ProfPnt.Dist0) Then
                                                                            pStations.Add(ProfPnt.Dist0, ProfPnt)
                                                                        End If
                                                                    Next
                                                                End If

                                                            End If
                                                        ' An invalid or erased terrain model logs an error
                                                        ' but does not stop the scan of the other entities.
                                                        Case HMapObjPnt.ProfBaseDgm
                                                            ' each Dgm Point
                                                            If SSEnt.ObjectId.IsValid AndAlso Not SSEnt.ObjectId.IsErased Then

                                                                ' Terrain model points are sampled along the
                                                                ' original, unflattened axis, using the chord height
                                                                ' from the settings.
                                                                Dim PntColl As Geometry.Point3dCollection = HMapDGM.getDGMPointsFromCurve(TrAct, AcadDoc, SSEnt.ObjectId, tmpCurve, My.Settings.HMapArcSegmentation_DGM_ChordHeight)
                                                                If PntColl IsNot Nothing AndAlso PntColl.Count > 0 Then
                                                                    For Each DgmPnt As Geometry.Point3d In PntColl
                                                                        Dim ProfPnt As New HMapProfilePoint(TrAct, AcadDoc, DgmPnt, SSEnt.ObjectId, tmpCurve)
                                                                        If ProfPnt IsNot Nothing AndAlso ProfPnt.isValid AndAlso Not pStations.ContainsKey(ProfPnt.Dist0) Then
                                                                            pStations.Add(ProfPnt.Dist0, ProfPnt)
                                                                        End If
                                                                    Next
                                                                Else
                                                                    ' An empty sample only logs an error. The method can
                                                                    ' still succeed if other entities supply at least
                                                                    ' two stations.
                                                                    MessageAdd("keine Punkte von Achse auf Gelände projizierbar", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", Nothing, MsgTypes.Err, False, Nothing)
                                                                End If

                                                            Else
                                                                MessageAdd("kein Gelände wählbar", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", Nothing, MsgTypes.Err, False, Nothing)
                                                            End If
                                                    End Select
                                                End If
                                            End If
                                        Next

                                    Next
                                End If


                                ' Fewer than two stations leave the result False, even though no
                                ' error message is logged.
                                If pStations IsNot Nothing AndAlso pStations.Count > 1 Then
                                    tmpR = True

                                End If

                            Else
                                MessageAdd("auf Achse kann nicht zugegriffen werden", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", Nothing, MsgTypes.Err, False, Nothing)
                                tmpR = False
                            End If
                        End If
                    Catch ex As Exception
                        MessageAdd("Fehler bei der Auswertung der Höhen aus der Achse", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", ex, MsgTypes.Err, False, Nothing)
                        tmpR = False
                    End Try
                Else
                    MessageAdd("Achse nicht vorhanden", "TORTERIO.HMap.HMapObjects.HMapProfile.getAllBaseGeom", Nothing, MsgTypes.Err, False, Nothing)
                    tmpR = False

                End If
            Else
                tmpR = False
            End If


            Return tmpR
        End Function

#End Region

        ''' <summary>
        ''' Erases each entity recorded in pSlaveObjectIDs from last to first, then disposes the
        ''' collection and sets it to Nothing. A failure on a single entity is ignored so the rest
        ''' are still erased; False results only from an error outside that loop. createSlaveObjects
        ''' replaces the collection without erasing anything, so this method is what removes an old
        ''' diagram from the drawing.
        ''' </summary>
        Public Function deleteSlaveObjects(ByRef TrAct As Transaction, ByRef AcadDoc As Autodesk.AutoCAD.ApplicationServices.Document) As Boolean
            Dim tmpR As Boolean = True

            Try
                If pSlaveObjectIDs IsNot Nothing AndAlso pSlaveObjectIDs.Count > 0 Then
                    For idx As Integer = pSlaveObjectIDs.Count - 1 To 0 Step -1
                        Try
                            Dim ObjID As ObjectId = pSlaveObjectIDs.Item(idx)
                            If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                                Dim tmpEnt As DatabaseServices.DBObject = TrAct.GetObject(ObjID, OpenMode.ForWrite)
                                If tmpEnt IsNot Nothing Then tmpEnt.Erase(True)
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
                If pSlaveObjectIDs IsNot Nothing Then
                    If Not pSlaveObjectIDs.IsDisposed Then pSlaveObjectIDs.Dispose()
                    pSlaveObjectIDs = Nothing
                End If
            Catch ex As Exception
                tmpR = False
            End Try

            Return tmpR
        End Function

        ''' <summary>
        ''' Reports whether ObjIDs contains any entity the profile is built from: the axis, the
        ''' profile line, or the source of a station (the terrain model for Dgm points, the block
        ''' for Punkt points). The checks stop at the first match. Slave objects are not considered,
        ''' and ObjIDs is used without a check for Nothing.
        ''' </summary>
        Public Function isBaseEntIncluded(ByRef ObjIDs As ObjectIdCollection) As Boolean

            Dim tmpR As Boolean = False


            If ObjIDs.Contains(pAchseObjID) Then tmpR = True
            If Not tmpR Then
                If ObjIDs.Contains(pProfileLineObjID) Then tmpR = True
            End If

            If Not tmpR Then
                If pStations IsNot Nothing AndAlso pStations.Count > 0 Then
                    For Each ProFPnt As HMapProfilePoint In pStations.Values
                        Select Case ProFPnt.PntType
                            Case ProfEntityType.Dgm
                                If ObjIDs.Contains(ProFPnt.DgmObjID) Then
                                    tmpR = True
                                    Exit For
                                End If
                            Case ProfEntityType.Punkt
                                If ObjIDs.Contains(ProFPnt.BlockObjID) Then
                                    tmpR = True
                                    Exit For
                                End If
                        End Select
                    Next
                End If

            End If

            Return tmpR

        End Function

    End Class
End Class
