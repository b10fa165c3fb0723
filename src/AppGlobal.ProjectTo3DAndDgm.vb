' Converts selected 2D lines, arcs and polylines into 3D polylines whose vertex heights come from
' nearby elevation blocks, and holds DGM and profile commands, most of which only report that they
' are not supported. In projectPolyTo3D, each curve is flattened into a temporary lightweight
' polyline. Elevation blocks within the plan tolerance become PntDist records keyed by distance
' along that polyline, and its vertices are added with Z = -1 as placeholders. The list is then
' sorted and the placeholders are interpolated linearly, and a Polyline3d is appended to model
' space inside the caller's transaction, which the caller must commit. createDgmByPoints and
' createHMapProfile each take a document lock and their own transaction and release both in
' reverse order. createHMapProfile also switches AcadDocHandler events off and back on around the
' work.
Imports System.Runtime.InteropServices

Imports TD = Teigha.Runtime
Imports TG = Teigha.Geometry
Imports TDB = Teigha.DatabaseServices

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports TORTERIO.TORTERIOTools

Imports TORTERIO.HMap.HMapDefinitions
Imports TORTERIO.HMap.HMapSymbols
Imports TORTERIO.HMap.HMapCommon
Imports TORTERIO.HMap.HMapCircles
Imports TORTERIO.HMap.HMapUtils
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.HMap.HMapDrawingObjects
Imports System.IO
Imports System.Timers
Imports TORTERIO.HMap.HMapTextLib


Partial Public Class AppGlobal

#Region "Properties"

    ''' <summary>
    ''' Projiziert einen Polylinie hoch zur Topographie auf Layer der Linie
    ''' </summary>
    Public Shared Function projectPolyTo3D(ByRef AcadDoc As Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, _
                                                                      LayerFromSourceobject As Boolean, _
                                                                      eraseSourceObject As Boolean, _
                                                                      Tolerance As Double, _
                                                                      SegDist As Double) As Boolean

        ' The result stays False unless the points branch finishes the loop over the selection;
        ' any exception caught by the outer Try also leaves it False.
        projectPolyTo3D = False

        Try

            Dim pCAD As Document = AcadDoc
            Dim pModelSpace As Teigha.DatabaseServices.BlockTableRecord = Nothing

            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

            'Linien waehlen
            Dim lines As Bricscad.EditorInput.SelectionSet
            ' The selection is filtered to POLYLINE, LWPOLYLINE, LINE and ARC on any layer ("*"),
            ' so every id that comes back can be read as a Curve further down.
            lines = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(pCAD.Editor, _
                                                                            "POLYLINE,LWPOLYLINE,LINE,ARC", _
                                                                            "*", _
                                                                            True, _
                                                                            True, _
                                                                            vbCr & "Elemente zum Projizieren waehlen: ")

            ' A cancelled prompt (Nothing) and an empty selection both end in the message branch
            ' at the bottom and return False.
            If Not lines Is Nothing AndAlso lines.GetObjectIds.Length > 0 Then

                'holen Projektionshoehe
                Dim ProjType As String = ""
                Const ProjType_Punkte As String = "Punkte"
                Const ProjType_Gelaende As String = "Gelaende"
                ' ProjectToGelaende is False here, so the keyword prompt is skipped and ProjType
                ' keeps the value "Punkte", which selects the elevation-point projection.
                Dim ProjectToGelaende As Boolean = False
                ProjType = ProjType_Punkte
                If ProjectToGelaende Then
                    Dim pPKO As New PromptKeywordOptions(vbCr & "Projektion definieren über: ")
                    pPKO.Keywords.Add(ProjType_Punkte)
                    pPKO.Keywords.Add(ProjType_Gelaende)
                    pPKO.AllowArbitraryInput = False
                    pPKO.AppendKeywordsToMessage = True
                    Dim pPIResult As Bricscad.EditorInput.PromptResult = pCAD.Editor.GetKeywords(pPKO)
                    ' If the keyword prompt is cancelled, ProjType becomes "", which fails the
                    ' Like test below, so the function returns False without a message.
                    If pPIResult.Status = PromptStatus.OK Then
                        ProjType = pPIResult.StringResult
                    Else
                        ProjType = ""
                    End If
                End If

                ' Both tests compare only the first letter of the upper-cased keyword, for example
                ' "Punkte" -> "PUNKTE" Like "P*".
                If ProjType.ToUpper Like "G*" OrElse ProjType.ToUpper Like "P*" Then

                    ' Model space is opened for write in the caller's transaction. New entities
                    ' are appended there, so they persist only if the caller commits TrAct.
                    pModelSpace = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(TrAct, pCAD.Database, Teigha.DatabaseServices.OpenMode.ForWrite)

                    If ProjType.ToUpper Like "G*" Then

                    ElseIf ProjType.ToUpper Like "P*" Then

                        ' A negative Tolerance argument means "ask the user". Zero or a positive
                        ' value is used as given and is not written to the settings.
                        Dim tol As Double = Tolerance
                        If tol < 0 Then
                            Dim pPDO As New PromptDistanceOptions("Toleranz fuer Abstand Punkt zu Linienzug: ")
                            pPDO.DefaultValue = My.Settings.ProjectTo3DTolerance
                            Dim pPIResult As PromptDoubleResult = pCAD.Editor.GetDistance(pPDO)
                            If pPIResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                ' A value the user enters is saved as the new default only when it
                                ' differs from the stored one, which avoids a settings write on
                                ' every run.
                                If My.Settings.ProjectTo3DTolerance <> pPIResult.Value Then
                                    My.Settings.ProjectTo3DTolerance = pPIResult.Value
                                    My.Settings.Save()
                                End If
                                tol = pPIResult.Value
                            Else
                                ' After a cancelled prompt tol stays negative, so the If below
                                ' skips all curves and the result stays False.
                                TORTERIOMessaging.MessageAdd2("Ungültiger Wert für Toleranz, Funktion abgebrochen.", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                            End If
                        End If
                        ' A tolerance of 0 is accepted; then only blocks whose plan position lies
                        ' exactly on the curve are used.
                        If tol >= 0 Then

                            Dim segDistance As Double = SegDist
                            ' SegDist <= 0 triggers a prompt that refuses zero and negative input.
                            ' If that prompt is cancelled, the non-positive argument is passed on
                            ' unchanged to CurveToPoints_SegArcsOnly.
                            If segDistance <= 0 Then
                                Dim pPDO As New PromptDistanceOptions("Distanz Segmentierung von Bögen (in Linienzug): ")
                                pPDO.DefaultValue = My.Settings.ProjectTo3DSegmentionDist
                                pPDO.AllowZero = False
                                pPDO.AllowNegative = False
                                Dim pPIResult As PromptDoubleResult = pCAD.Editor.GetDistance(pPDO)
                                If pPIResult.Status = Bricscad.EditorInput.PromptStatus.OK Then
                                    If My.Settings.ProjectTo3DSegmentionDist <> pPIResult.Value Then
                                        My.Settings.ProjectTo3DSegmentionDist = pPIResult.Value
                                        My.Settings.Save()
                                    End If
                                    segDistance = pPIResult.Value
                                End If
                            End If


                            ' Curves are processed independently. A failure on one curve is
                            ' reported by the inner Catch together with its handle, and the loop
                            ' continues with the next id.
                            For Each LineObjID As Teigha.DatabaseServices.ObjectId In lines.GetObjectIds

                                Dim pLine As Teigha.DatabaseServices.Curve = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, LineObjID, Teigha.DatabaseServices.OpenMode.ForRead)
                                Dim LayerID As Teigha.DatabaseServices.ObjectId = pLine.LayerId
                                ' With LayerFromSourceobject False, the new 3D polyline goes on
                                ' the drawing's current layer instead of the source curve's layer.
                                If Not LayerFromSourceobject Then LayerID = pLine.Database.Clayer

                                Dim Pnts As Teigha.Geometry.Point3dCollection = Nothing
                                ' The returned points become the vertices of the temporary working
                                ' polyline below, in the same order.
                                Pnts = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.CurveToPoints_SegArcsOnly(pLine, segDistance)

                                'Polylinie erzeugen 

                                Dim objPoly As New Teigha.DatabaseServices.Polyline(Pnts.Count)

                                ' Only X and Y are kept, with bulge 0, so the working polyline is
                                ' flat at Z 0 and made of straight segments only; arcs exist only
                                ' as their segment points.
                                For Each p As Teigha.Geometry.Point3d In Pnts

                                    objPoly.AddVertexAt(objPoly.NumberOfVertices, New Teigha.Geometry.Point2d(p.X, p.Y), 0, 0, 0)

                                Next

                                ' The closed flag is copied so that distances along a closed
                                ' source include the closing segment back to the start.
                                If pLine.Closed Then objPoly.Closed = True

                                ' The total length is used below to snap points near the end and
                                ' to give a start point a second copy at the end of closed curves.
                                Dim objPoly_Length As Double = objPoly.GetDistanceAtParameter(objPoly.EndParam)

                                ' The elevation blocks are selected again for every curve, without
                                ' a prompt message, and filtered per curve by tolerance.
                                Try

                                    'Vermessungspunkte waehlen (alle sichtbaren), pruefen ob im Toleranzbereich 
                                    Dim spts As SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(pCAD.Editor, _
                                                                                                                        TORTERIO.HMap.HMapSymbols.BlockNames_HOEHE, _
                                                                                                                        Nothing, _
                                                                                                                        True, _
                                                                                                                        False, _
                                                                                                                        "")
                                    ' If no elevation blocks are found, an error naming this
                                    ' curve's handle in hex is reported and the curve is skipped.
                                    If Not spts Is Nothing AndAlso spts.Count > 0 Then

                                        ' Each record holds X, Y, a height and the distance along
                                        ' objPoly. After Sort, the later code treats list order as
                                        ' order along the curve.
                                        Dim pntList As New List(Of PntDist)
                                        ' The loop runs backwards, but the order of collection
                                        ' does not matter because the list is sorted afterwards.
                                        For i As Integer = spts.Count - 1 To 0 Step -1
                                            Dim blkID As Teigha.DatabaseServices.ObjectId = spts.Item(i).ObjectId
                                            If blkID.IsValid AndAlso Not blkID.IsErased Then
                                                Dim pBR As Teigha.DatabaseServices.BlockReference = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(TrAct, blkID, Teigha.DatabaseServices.OpenMode.ForRead)
                                                If Not pBR Is Nothing Then
                                                    Dim p1 As Teigha.Geometry.Point3d = pBR.Position
                                                    ' The closest point is searched along the Z
                                                    ' direction, and both points are flattened before
                                                    ' measuring, so only the plan distance is compared
                                                    ' with tol. Example: a block at (10, 3, 452.1) next
                                                    ' to a curve on the X axis has its closest point at
                                                    ' (10, 0, 0); the distance is 3, so with tol 2.5 the
                                                    ' block is ignored.
                                                    Dim p2 As Teigha.Geometry.Point3d = objPoly.GetClosestPointTo(p1, New Teigha.Geometry.Vector3d(0, 0, 1), False)
                                                    Dim p31 As New Teigha.Geometry.Point3d(p1.X, p1.Y, 0)
                                                    Dim p32 As New Teigha.Geometry.Point3d(p2.X, p2.Y, 0)
                                                    If p31.DistanceTo(p32) <= tol Then
                                                        'Punkt ist nah genug, Entfernung innerhalb des Linienzuges ermitteln
                                                        Dim ph_blk As Teigha.Geometry.Point3d = HMapObjects.HMapBlock.getHMapBlockCoords(TrAct, pCAD, pBR.ObjectId)
                                                        Dim ph_line As Teigha.Geometry.Point3d = objPoly.GetClosestPointTo(ph_blk, New Teigha.Geometry.Vector3d(0, 0, 1), False)
                                                        Dim dist As Double = objPoly.GetDistAtPoint(ph_line)

                                                        ' Distances within tol/10 of either end are snapped
                                                        ' exactly to 0 or to the full length. Example: with
                                                        ' tol 0.5 and length 120, 0.03 becomes 0 and 119.97
                                                        ' becomes 120.
                                                        If Math.Abs(dist) < tol / 10 Then
                                                            dist = 0
                                                        ElseIf Math.Abs(dist - objPoly_Length) < tol / 10 Then
                                                            dist = objPoly_Length
                                                        End If


                                                        ' The record uses the XY of the foot point on the
                                                        ' curve, not the block's XY, so the 3D vertex stays
                                                        ' on the original plan line.
                                                        pntList.Add(New PntDist(ph_line.X, ph_line.Y, ph_blk.Z, dist))

                                                        'add startpoint if point is on startpoint
                                                        'allow tolerance in case of more than one point of elevation has the same distance (startpoint and birthpoint)
                                                        If dist = 0 AndAlso _
                                                            If(Not pLine.Closed, pLine.StartPoint.DistanceTo(pLine.EndPoint) < 0.0001, True) Then
                                                            pntList.Add(New PntDist(ph_line.X, ph_line.Y, ph_blk.Z, objPoly_Length))
                                                        End If


                                                    End If
                                                End If
                                            End If
                                        Next


                                        ' At least two height records are needed: one or none is
                                        ' reported as too few for this curve.
                                        If pntList.Count > 1 Then
                                            pntList.Sort()

                                            'fehlende Kotenpunke errechnen
                                            Dim pnt_i As Double = objPoly.StartParam
                                            Dim PointsOnVertixes As New Teigha.Geometry.Point3dCollection
                                            objPoly.GetStretchPoints(PointsOnVertixes)
                                            For Each p As Teigha.Geometry.Point3d In PointsOnVertixes

                                                Dim dist As Double = objPoly.GetDistAtPoint(p)
                                                Dim distByParam As Double = objPoly.GetDistanceAtParameter(pnt_i)

                                                'vertices could be bigger than curve by small amount
                                                If distByParam > dist Then dist = distByParam

                                                'check if point is on polyline-point...and stop if found
                                                Dim AddPnt As Boolean = False
                                                ' AddPnt is True when a measured height already sits
                                                ' at this vertex distance, within 0.0001. In that
                                                ' case no placeholder is added, so measured heights
                                                ' win over vertices.
                                                For Each pd As PntDist In pntList
                                                    If Math.Abs(pd.Dist - dist) < 0.0001 Then
                                                        AddPnt = True
                                                        Exit For
                                                    End If
                                                Next
                                                ' A height of -1 marks the vertex as a placeholder,
                                                ' to be filled by interpolation after the next sort.
                                                If Not AddPnt Then pntList.Add(New PntDist(p.X, p.Y, -1, dist))


                                                pnt_i += 1
                                            Next

                                            'Fehlende Punkte aufgrund der Parameter interpolieren
                                            pntList.Sort()

                                            ' Both the first and the last entry after sorting must
                                            ' carry a measured height greater than 0. Otherwise no
                                            ' neighbour exists to interpolate toward, and the
                                            ' curve is rejected with a message.
                                            If pntList(0).Z > 0 AndAlso pntList(pntList.Count - 1).Z > 0 Then

                                                ' P_i is always the entry just before the current
                                                ' one. Because placeholders are filled in place, an
                                                ' interpolated entry serves as the lower neighbour
                                                ' of the next one.
                                                Dim P_i As PntDist = pntList(0)
                                                Dim P_j As PntDist = Nothing

                                                For i As Integer = 0 To pntList.Count - 1

                                                    Dim pd As PntDist = pntList(i)

                                                    ' Only placeholders are recomputed; measured heights
                                                    ' pass through unchanged and only advance P_i.
                                                    If pd.Z = -1 Then


                                                        P_j = Nothing

                                                        'suche naechsten Punkt unterhalb
                                                        For j As Integer = i + 1 To pntList.Count - 1
                                                            ' The search for the upper neighbour skips other
                                                            ' placeholders (Z -1) and stops at the first entry
                                                            ' with a height.
                                                            Dim pd2 As PntDist = pntList(j)
                                                            If pd2.Z >= 0 Then
                                                                P_j = pd2
                                                                Exit For
                                                            End If
                                                        Next

                                                        ' The denominator (pd.Dist - P_i.Dist) + (P_j.Dist -
                                                        ' pd.Dist) reduces to P_j.Dist - P_i.Dist, so this
                                                        ' is linear interpolation by distance along the
                                                        ' curve. Example: P_i at Dist 10 with Z 400, P_j at
                                                        ' Dist 30 with Z 410 and pd at Dist 15 gives 400 +
                                                        ' 10/20 * 5 = 402.5.
                                                        If Not P_j Is Nothing Then
                                                            'distance to complete line-length
                                                            pd.Z = (P_j.Z - P_i.Z) / (pd.Dist - P_i.Dist + (P_j.Dist - pd.Dist)) * (pd.Dist - P_i.Dist) + P_i.Z
                                                        Else
                                                            pd.Z = 0
                                                        End If

                                                    End If

                                                    P_i = pd

                                                Next


                                                ' The vertex order of the 3D polyline follows the
                                                ' sorted distance order, which mixes measured points
                                                ' and former placeholders.
                                                Dim pColl As New Teigha.Geometry.Point3dCollection
                                                For i As Integer = 0 To pntList.Count - 1
                                                    Dim pd As PntDist = pntList(i)
                                                    pColl.Add(New Teigha.Geometry.Point3d(pd.X, pd.Y, pd.Z))
                                                Next

                                                ' The 3D polyline is closed if the working polyline
                                                ' is closed, or if its ends coincide within 0.0001.
                                                Dim closed As Boolean = If(Not objPoly.Closed, objPoly.StartPoint.DistanceTo(objPoly.EndPoint) < 0.0001, True)
                                                ' SimplePoly joins the vertices with straight
                                                ' segments, so the plan shape matches the flattened,
                                                ' segmented source.
                                                Dim obj3D As New Teigha.DatabaseServices.Polyline3d(Teigha.DatabaseServices.Poly3dType.SimplePoly, pColl, closed)
                                                obj3D.LayerId = LayerID
                                                pModelSpace.AppendEntity(obj3D)
                                                ' The entity is registered with the caller's
                                                ' transaction, so it is committed or rolled back
                                                ' together with that transaction.
                                                TrAct.AddNewlyCreatedDBObject(obj3D, True)

                                                ' The source curve is erased only after its 3D
                                                ' replacement has been appended; it was opened for
                                                ' read and is upgraded first.
                                                If eraseSourceObject Then
                                                    If Not pLine.IsWriteEnabled Then pLine.UpgradeOpen()
                                                    pLine.Erase()
                                                End If

                                            Else

                                                ' Besides the missing end points, this branch also
                                                ' catches measured end heights of 0 or less, because
                                                ' the check above uses Z > 0.
                                                TORTERIOMessaging.MessageAdd2("Vermessungspunkte (Anfang oder Ende) fuer Linienzug &h" & Hex(pLine.Handle.Value) & " innerhalb der Distanz nicht gefunden", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

                                            End If


                                        Else

                                            TORTERIOMessaging.MessageAdd2("Keine oder zu wenige Vermessungspunkte fuer Linienzug &h" & Hex(pLine.Handle.Value) & " innerhalb der Distanz gefunden", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

                                        End If

                                    Else

                                        TORTERIOMessaging.MessageAdd2("Keine Vermessungspunkte fuer Linienzug &h" & Hex(pLine.Handle.Value) & " innerhalb der Distanz gefunden", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)


                                    End If

                                Catch ex As Exception
                                    TORTERIOMessaging.MessageAdd2("Fehler Linienzug &h" & Hex(pLine.Handle.Value), ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
                                End Try

                                ' The working polyline was never added to the database, so it is
                                ' disposed here after every curve, whether or not an error was
                                ' caught.
                                If Not objPoly Is Nothing Then
                                    objPoly.Dispose()
                                    objPoly = Nothing
                                End If

                            Next

                            ' True means the loop finished, even if single curves were reported as
                            ' errors along the way.
                            projectPolyTo3D = True
                        End If

                    End If

                Else

                End If

            Else

                ' This message is shown when nothing, or nothing of the allowed types, was
                ' selected.
                TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage(vbCr & "Keine (gueltigen) Objekte gewaehlt", True, False, True)

            End If

        Catch ex As Exception
            ' The outer Catch reports any failure outside the per-curve Try, for example in the
            ' prompts or when opening model space.
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
        End Try

    End Function

#End Region

#Region "Diverse"

    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub createDtmCutObject()
        TORTERIOMessaging.MessageAdd("Function not supported for BricsCAD: 'createDtmCutObject'", "TORTERIO.HMap.AppGlobal.createDtmCutObject", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub

    ''' <summary>
    ''' The drawing must have a file name; an unsaved drawing with an empty Filename ends in the
    ''' message at the outer Else.
    ''' </summary>
    Public Shared Sub createDgmByPoints(Optional ByRef HMapSourceProperties As HMapObjects.HMapDGM = Nothing)

        Dim path As String = AcadDocHandler.AcadDocDB.Filename
        If Not path Is Nothing AndAlso path.Length > 0 Then

            Dim dgmIsActivated As Boolean = False
            ' dgmIsActivated is set to False just above, so control goes to the Else branch.
            ' Because path was already checked as non-empty, the message there is "DGM-Funktionen
            ' nicht aktiv".
            If dgmIsActivated Then

                Dim dgmName As String = pHMapMainUI.COMB_DGMName.Text
                If Not dgmName Is Nothing AndAlso dgmName.Trim.Length > 0 Then

                    ' Prüfen ob es Punkte gibt
                    Dim pCAD As Document = AcadDocHandler.AcadDoc
                    ' The document lock is held across the selection prompt and the transaction,
                    ' and is released only after the transaction has been disposed.
                    Dim ocklock As DocumentLock = pCAD.LockDocument()

                    Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing

                    Dim pPointSelectionSet As SelectionSet
                    ' The prompt accepts only block references whose names are in
                    ' BlockNames_HOEHE.
                    pPointSelectionSet = TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByBlockNames(pCAD.Editor, HMapSymbols.BlockNames_HOEHE, Nothing, True, True, vbCr & "Punkte für DGM wählen: ")

                    If Not pPointSelectionSet Is Nothing AndAlso pPointSelectionSet.GetObjectIds.Length > 0 Then

                        ' The VB Collection holds only the HMapBlock objects whose cache data
                        ' loaded successfully.
                        Dim points As New Collection
                        Try
                            'get selected elevationblocks and check values
                            TrAct = pCAD.Database.TransactionManager.StartTransaction()

                            For Each PointObjectId As Teigha.DatabaseServices.ObjectId In pPointSelectionSet.GetObjectIds
                                Dim pHMapBlock As HMapObjects.HMapBlock = New HMapObjects.HMapBlock(PointObjectId)
                                If Not pHMapBlock Is Nothing Then
                                    ' getCacheData reads the block through TrAct; blocks for which
                                    ' it returns False are silently left out.
                                    If pHMapBlock.getCacheData(TrAct) Then points.Add(pHMapBlock)
                                End If
                            Next

                            ' The transaction only reads. If an exception occurs in the loop it is
                            ' swallowed, and points keeps whatever was collected before it.
                            TrAct.Commit()
                        Catch ex As Exception
                            'do nothing
                        Finally
                            ' The transaction is disposed in Finally, so it is also released when
                            ' the loop throws.
                            If Not TrAct Is Nothing Then
                                TrAct.Dispose()
                                TrAct = Nothing
                            End If
                        End Try


                        'Erstellen
                        If points.Count > 0 Then

                        Else
                            TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", True, False, True)
                        End If
                    Else
                        TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("keine Punkte zur Erstellung eines DGM's verfügbar, Abbruch", True, False, True)
                    End If

                    ' In the shown paths TrAct is already Nothing after the Finally above, so this
                    ' check normally has nothing left to dispose.
                    If Not TrAct Is Nothing Then
                        TrAct.Dispose()
                        TrAct = Nothing
                    End If

                    ' The lock is disposed last, after the transaction, so the document stays
                    ' locked for as long as the transaction is alive.
                    If Not ocklock Is Nothing Then
                        ocklock.Dispose()
                        ocklock = Nothing
                    End If

                Else
                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("kein Name fuer DGM angegeben", True, False, True)
                End If
            Else

                ' The path test repeats the outer one, so inside this branch only the "not active"
                ' message can appear.
                If path Is Nothing OrElse path.Length = 0 Then
                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Zeichnung muss einen gültigen Namen haben (Speichern unter...)", True, False, True)
                Else
                    TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("DGM-Funktionen nicht aktiv, Abbruch", True, False, True)
                End If
            End If

        Else
            ' An unsaved drawing gets this "not supported" message rather than the "save under a
            ' name" text at 411.
            TORTERIOMessaging.MessageAdd2("Function not supported: 'createDgmByPoints'", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub createDgmByPoints2()
        TORTERIOMessaging.MessageAdd("Function not supported for BricsCAD: 'createDgmByPoints2'", "TORTERIO.HMap.AppGlobal.createDgmByPoints2", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub

    ''' <summary>
    ''' The argument is not read; the call only writes an error message.
    ''' </summary>
    Public Shared Sub createDgmByPoints3(ByVal transferBlockCircleRadiusToDGM As Boolean)
        TORTERIOMessaging.MessageAdd2("Function not supported for this version of AutoCAD/BricsCAD", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub

    ''' <summary>
    ''' Returns the largest circle radius in the block definition, multiplied by the reference's X
    ''' scale factor. Example: a circle of radius 0.5 with X scale 2 gives 1.0. Only X scale is
    ''' used, nested blocks are not entered, and a non-block id or any exception returns 0.
    ''' </summary>
    Private Shared Function getRadiusFromBlock(ByRef TrAct As Teigha.DatabaseServices.Transaction, ByVal ObjID As Teigha.DatabaseServices.ObjectId) As Double
        getRadiusFromBlock = 0

        Try
            Dim pBlkRef As Teigha.DatabaseServices.BlockReference = TryCast(TrAct.GetObject(ObjID, Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.BlockReference)
            If Not pBlkRef Is Nothing Then
                Dim pBlkTblRec As Teigha.DatabaseServices.BlockTableRecord = TrAct.GetObject(pBlkRef.BlockTableRecord, Teigha.DatabaseServices.OpenMode.ForRead)
                Using pBlkTblRecEnum As Teigha.DatabaseServices.BlockTableRecordEnumerator = pBlkTblRec.GetEnumerator

                    While pBlkTblRecEnum.MoveNext

                        Dim pBlkRefEntID As Teigha.DatabaseServices.ObjectId = pBlkTblRecEnum.Current

                        ' The type is checked through ObjectClass.DxfName, so only circles are
                        ' opened; other entities in the definition are never read.
                        If pBlkRefEntID.ObjectClass.DxfName = "CIRCLE" Then

                            Dim pBlkRefEnt As Teigha.DatabaseServices.Circle = TrAct.GetObject(pBlkRefEntID, Teigha.DatabaseServices.OpenMode.ForRead)
                            ' Keeping the maximum means the result does not depend on the order in
                            ' which the definition lists its circles.
                            If getRadiusFromBlock < pBlkRefEnt.Radius * pBlkRef.ScaleFactors.X Then
                                getRadiusFromBlock = pBlkRefEnt.Radius * pBlkRef.ScaleFactors.X
                            End If

                        End If
                    End While
                End Using

            End If
        Catch ex As Exception
            ' Errors return 0, the same value as a block without circles, so callers cannot tell
            ' these cases apart.
            getRadiusFromBlock = 0
        End Try

    End Function

    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub eraseDgmByPoints3()
        TORTERIOMessaging.MessageAdd2("Function not supported for this version of AutoCAD/BricsCAD", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub


    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub createDgmIslands()
        TORTERIOMessaging.MessageAdd("Function not supported for BricsCAD: 'createDgmIslands'", "TORTERIO.HMap.AppGlobal.createDgmIslands", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub

    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub createDGMIslandsOfIslands()
        TORTERIOMessaging.MessageAdd("Function not supported for BricsCAD: 'createDGMIslandsOfIslands'", "TORTERIO.HMap.AppGlobal.createDGMIslandsOfIslands", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub

    ''' <summary>
    ''' Only reports that the command is unsupported. pCAD, ocklock and TrAct stay Nothing, so the
    ''' Finally block has nothing to release.
    ''' </summary>
    Public Shared Sub setDGMBreakLines()

        Dim pCAD As Document
        Dim ocklock As DocumentLock
        Dim TrAct As Teigha.DatabaseServices.Transaction

        pCAD = Nothing
        ocklock = Nothing
        TrAct = Nothing

        Try

            TORTERIOMessaging.MessageAdd("Function not supported for active version of CAD-application: 'setDGMBreakLines'", "TORTERIO.HMap.AppGlobal.setDGMBreakLines", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)


        Catch ex As Exception
            'do nothing
        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If

            If Not ocklock Is Nothing Then
                ocklock.Dispose()
                ocklock = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only reports that the command is unsupported; the lock and transaction variables are never
    ''' assigned, so the Finally block disposes nothing.
    ''' </summary>
    Public Shared Sub setDGMBorder()
        Dim pCAD As Document
        Dim ocklock As DocumentLock
        Dim TrAct As Teigha.DatabaseServices.Transaction

        pCAD = Nothing
        ocklock = Nothing
        TrAct = Nothing
        Try

            TORTERIOMessaging.MessageAdd("Function not supported for this CAD application: 'setDGMBorder'", "TORTERIO.HMap.AppGlobal.setDGMBorder", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)


        Catch ex As Exception
            'do nothing
        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If

            If Not ocklock Is Nothing Then
                ocklock.Dispose()
                ocklock = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub setDGMContourText()
        TORTERIOMessaging.MessageAdd("Function not supported for BricsCAD: 'setDGMContourText'", "TORTERIO.HMap.AppGlobal.setDGMContourText", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub

    ''' <summary>
    ''' Reports the command as unsupported and does nothing else.
    ''' </summary>
    Public Shared Sub setDGMContourBreaks()
        TORTERIOMessaging.MessageAdd("Function not supported for BricsCAD: 'setDGMContourBreaks'", "TORTERIO.HMap.AppGlobal.setDGMContourBreaks", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

    End Sub


#End Region


#Region "Geometric Elements"

    ''' <summary>
    ''' Only reports that the command is unsupported; the local variables are never assigned, so the
    ''' Finally block finds nothing to dispose.
    ''' </summary>
    Public Shared Sub createBreakLines()

        Dim pCAD As Document
        Dim ocklock As DocumentLock
        Dim TrAct As Teigha.DatabaseServices.Transaction

        pCAD = Nothing
        ocklock = Nothing
        TrAct = Nothing


        Dim LayerNameDefault As String = ""

        Dim useSelectionSet As Boolean = False

        Try

            TORTERIOMessaging.MessageAdd2("Function not supported for this CAD-application: 'createBreakLines'", Nothing, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

        Catch ex As Exception

        Finally
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If

            If Not ocklock Is Nothing Then
                ocklock.Dispose()
                ocklock = Nothing
            End If
        End Try


    End Sub

#End Region


#Region "Raumnutzung"

    ''' <summary>
    ''' Creates an HMap profile inside its own lock and transaction, with document events switched
    ''' off while HMapProfile.createNew runs.
    ''' </summary>
    Public Shared Sub createHMapProfile()
        '
        'Erstellen eines HMap-Profils
        '

        Dim pCAD As Bricscad.ApplicationServices.Document = Nothing
        Dim ocklock As DocumentLock = Nothing
        Dim TrAct As Teigha.DatabaseServices.Transaction = Nothing

        Try

            pCAD = AcadDocHandler.AcadDoc
            ' The lock must be taken before the transaction starts and is released after it in
            ' Finally, keeping the document locked for the whole edit.
            ocklock = pCAD.LockDocument()
            TrAct = pCAD.Database.TransactionManager.StartTransaction

            ' Events are switched off only after the lock and transaction succeed, but they are
            ' switched back on in Finally on every path, including failures.
            AcadDocHandler.EnableEvents = False

            Dim p As HMapObjects.HMapProfile = HMapObjects.HMapProfile.createNew(TrAct, pCAD, False)

            ' If createNew returns Nothing, there is no Commit, and disposing the transaction in
            ' Finally rolls back any partial changes.
            If Not p Is Nothing Then
                TrAct.Commit()
            End If


        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Fehler beim Erstellen des Profils", ex, TORTERIOMessaging.MsgTypes.Err, False, Nothing)

        Finally

            ' The transaction is disposed before the lock is released, the reverse of the order in
            ' which both were acquired.
            If Not TrAct Is Nothing Then
                TrAct.Dispose()
                TrAct = Nothing
            End If

            If Not ocklock Is Nothing Then
                ocklock.Dispose()
                ocklock = Nothing
            End If

            If Not pCAD Is Nothing Then
                pCAD = Nothing
            End If


            ' Restoring events in Finally keeps AcadDocHandler from staying silent after an
            ' exception in profile creation.
            AcadDocHandler.EnableEvents = True
        End Try

    End Sub

#End Region

End Class
