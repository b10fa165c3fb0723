' Inserts AutoCAD block references for a height profile: station label blocks in the band at base
' height, point blocks on the profile line itself, and a base block at the profile start joined by
' horizontal lines to the end of the profile line. Each routine works the same way. It looks up
' the block's full name in two symbol directories from the settings, gets a text layer from
' createLayer, and turns station and height into drawing coordinates with
' HMapProfilePoint.getCADCoord. It then inserts the block into ModSp inside the caller's
' transaction, appends every new ObjectId to the shared ObjIDs and fills attributes through
' calcAttributes. Nothing is committed here; results are True unless a block definition is
' missing, an insert fails or an exception is caught.
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>
        ''' createStationBlocks
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="AcadDoc"></param>
        ''' <param name="ModSp"></param>
        ''' <param name="ObjIDs"></param>
        ''' <param name="projectedGeoms">Wenn projizierte Geometrieobjekte vorhanden sind wie LongSection view Custum Command HMAP_PROF ist dieser Parameter <> NULL</param>
        ''' <returns></returns>
        Private Function createStationBlocks(ByRef TrAct As Transaction,
                                             ByRef AcadDoc As Document,
                                             ByRef ModSp As BlockTableRecord,
                                             ByRef ObjIDs As ObjectIdCollection,
                                             ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            ' The result starts True, so the early exits for no stations or a non-positive axis
            ' text scale count as success, not failure.
            createStationBlocks = True
            If pStations Is Nothing OrElse pStations.Count <= 0 Then Exit Function
            If pAxisTextXScale <= 0 Then Exit Function

            ' The three label types (DGM, LTG, INTERVAL) are handled independently. A missing
            ' block or failed insert in one sets the result to False but does not stop the later
            ' types.
            If Me.BandLabelType_DGM Then
                ' Two search directories are passed: the preferred one first, then the standard
                ' one, each with the "<TORTERIOAcadAppsPath>" placeholder replaced. The preferred
                ' path is uppercased before replacing, so the uppercased placeholder still
                ' matches. An empty result means the definition was not found.
                Dim sBlockFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandPntBlockNameDGM, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                If sBlockFullName.Length > 0 Then
                    Dim TxtLayerId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayer, My.Settings.HMapPro_ProfTextLayerColor, -1, 0, "", True, True, 0)
                    For Each PntItem As HMapProfilePoint In pStations.Values
                        Dim Pos As New Point3d
                        ' The station is Dist0 shifted by pStationBaseOffset; for example, Dist0
                        ' 12.5 with an offset of 100 gives station 112.5. The height is
                        ' pBaseHeight, and pBandOffset is passed negated. Points for which
                        ' getCADCoord returns False are skipped without a message.
                        If HMapProfilePoint.getCADCoord(Me, PntItem.Dist0 + pStationBaseOffset, pBaseHeight, Pos, pBandOffset * -1) Then
                            ' The block scale is pAxisTextXScale multiplied by ScaleAll, with
                            ' rotation 0.
                            Dim ObjId As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, sBlockFullName, Pos, TxtLayerId, pAxisTextXScale * ScaleAll, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                            ' In this single-line If, the Else branch holds both statements. A
                            ' failed insert therefore sets False and leaves the loop before
                            ' calcAttributes, and the invalid id is never added to ObjIDs.
                            If ObjId.IsValid Then ObjIDs.Add(ObjId) Else createStationBlocks = False : Exit For
                            ' Double.MinValue goes in the height slot here, whereas
                            ' createPLineBlocks passes the real PntItem.Height for the same kind
                            ' of point.
                            calcAttributes(TrAct, AcadDoc, ObjId, PntItem.Dist0 + pStationBaseOffset, Double.MinValue, PntItem.PNr, "", "", PntItem, projectedGeoms)
                        End If
                    Next
                Else
                    Call TORTERIOTools.TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & pBandPntBlockNameDGM & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createStationBlocks", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    createStationBlocks = False
                End If
            End If
            ' LTG labels come only from projected geometry. When projectedGeoms is Nothing this
            ' block is skipped silently, without the missing-definition message.
            If Me.BandLabelType_LTG AndAlso projectedGeoms IsNot Nothing Then
                Dim sBlockFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandPntBlockNameLTG, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                If sBlockFullName.Length > 0 Then
                    Dim TxtLayerId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayerLTG, My.Settings.HMapPro_ProfTextLayerColorLTG, -1, 0, "", True, True, 0)
                    For Each projectedGeom As projectedGeomPoints In projectedGeoms.Values
                        ' Projected geometries whose source object id is invalid or already erased
                        ' contribute no labels.
                        If projectedGeom.GeomObjID.IsValid AndAlso projectedGeom.GeomObjID.IsErased = False Then
                            For Each projectedGeomPt As projectedGeomPoint In projectedGeom.GeomPoints.Values
                                Dim Pos_LTG As New Point3d
                                ' Projected points already carry a station in Sta, so
                                ' pStationBaseOffset is not added as it is for DGM points.
                                If HMapProfilePoint.getCADCoord(Me, projectedGeomPt.Sta, pBaseHeight, Pos_LTG, pBandOffset * -1) Then
                                    Dim ObjId_LTG As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, sBlockFullName, Pos_LTG, TxtLayerId, pAxisTextXScale * ScaleAll, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                                    ' Exit For here leaves only the inner loop over this
                                    ' geometry's points; the outer loop continues with the next
                                    ' projected geometry.
                                    If ObjId_LTG.IsValid Then ObjIDs.Add(ObjId_LTG) Else createStationBlocks = False : Exit For
                                    ' LTG labels get no point number, no texts and Nothing as the
                                    ' profile point; only the station and projectedGeoms identify
                                    ' them.
                                    calcAttributes(TrAct, AcadDoc, ObjId_LTG, projectedGeomPt.Sta, Double.MinValue, "", "", "", Nothing, projectedGeoms)
                                End If
                            Next
                        End If
                    Next
                Else
                    Call TORTERIOTools.TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & pBandPntBlockNameLTG & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createStationBlocks", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    createStationBlocks = False
                End If
            End If
            ' Interval labels do not depend on projectedGeoms and use their own block name and
            ' layer settings.
            If Me.BandLabelType_INTERVAL Then
                Dim sBlockFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandPntBlockNameINTERVAL, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
                If sBlockFullName.Length > 0 Then
                    Dim TxtLayerId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayerINT, My.Settings.HMapPro_ProfTextLayerColorINT, -1, 0, "", True, True, 0)
                    ' Stations from getProfileIntervalsSTA are used as given, without adding
                    ' pStationBaseOffset.
                    For Each intervalSta As Double In getProfileIntervalsSTA()
                        Dim Pos_INTERVAL As New Point3d
                        If HMapProfilePoint.getCADCoord(Me, intervalSta, pBaseHeight, Pos_INTERVAL, pBandOffset * -1) Then
                            Dim ObjId_INTERVAL As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, sBlockFullName, Pos_INTERVAL, TxtLayerId, pAxisTextXScale * ScaleAll, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                            ' A failed insert ends the interval loop only; the function still
                            ' reaches its end and returns False.
                            If ObjId_INTERVAL.IsValid Then ObjIDs.Add(ObjId_INTERVAL) Else createStationBlocks = False : Exit For
                            calcAttributes(TrAct, AcadDoc, ObjId_INTERVAL, intervalSta, Double.MinValue, "", "", "", Nothing, projectedGeoms)
                        End If
                    Next
                Else
                    Call TORTERIOTools.TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & pBandPntBlockNameINTERVAL & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createStationBlocks", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    createStationBlocks = False
                End If
            End If
            Exit Function
        End Function


        ''' <summary>
        ''' StationText Blocks in Pline kreieren
        ''' </summary>
        ''' <param name="TrAct"></param>
        ''' <param name="AcadDoc"></param>
        ''' <param name="ModSp"></param>
        ''' <param name="ObjIDs"></param>
        ''' <param name="projectedGeoms">Wenn projizierte Geometrieobjekte vorhanden sind wie LongSection view Custum Command HMAP_PROF ist dieser Parameter <> NULL</param>
        ''' <returns></returns>
        Private Function createPLineBlocks(ByRef TrAct As Transaction,
                                           ByRef AcadDoc As Document,
                                           ByRef ModSp As BlockTableRecord,
                                           ByRef ObjIDs As ObjectIdCollection,
                                           ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            ' As in createStationBlocks, empty stations count as success. Scale checks are per
            ' kind, so the function proceeds if either the DGM or the LTG scale is positive.
            createPLineBlocks = True
            If pStations Is Nothing OrElse pStations.Count <= 0 Then Exit Function
            If pPntTextScaleDGM <= 0 AndAlso pPntTextScaleLTG <= 0 Then Exit Function

            ' One block definition from the settings serves both the DGM and the LTG point blocks;
            ' only the layer and the scale differ between them.
            Dim sBlockFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, My.Settings.HMapPro_PLinePntBlockName, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
            If sBlockFullName.Length > 0 Then
                ' The DGM text layer is created whenever the definition exists, even if only LTG
                ' points will be drawn.
                Dim TxtLayerId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayer, My.Settings.HMapPro_ProfTextLayerColor, -1, 0, "", True, True, 0)

                'BlockPnts into Rohr
                If pPntTextScaleDGM > 0 Then
                    For Each PntItem As HMapProfilePoint In pStations.Values
                        Dim Pos As New Point3d
                        ' Unlike the band labels, these blocks sit on the profile itself: the
                        ' height is the point's own Height and the vertical offset argument is 0.
                        If HMapProfilePoint.getCADCoord(Me, PntItem.Dist0 + pStationBaseOffset, PntItem.Height, Pos, 0) Then
                            Dim ObjId As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, sBlockFullName, Pos, TxtLayerId, pPntTextScaleDGM * ScaleAll, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                            If ObjId.IsValid Then ObjIDs.Add(ObjId) Else createPLineBlocks = False : Exit For
                            ' Passing the real height lets calcAttributes receive both station and
                            ' elevation for profile points.
                            calcAttributes(TrAct, AcadDoc, ObjId, PntItem.Dist0 + pStationBaseOffset, PntItem.Height, PntItem.PNr, "", "", PntItem, projectedGeoms)
                        End If
                    Next
                End If
                'BlockPnts into LongSectionAxis
                If pPntTextScaleLTG > 0 AndAlso projectedGeoms IsNot Nothing Then
                    ' The LTG points get their own layer, created only when LTG points are
                    ' actually drawn.
                    Dim TxtLayerLTGId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayerLTG, My.Settings.HMapPro_ProfTextLayerColorLTG, -1, 0, "", True, True, 0)
                    For Each projectedGeom As projectedGeomPoints In projectedGeoms.Values
                        If projectedGeom.GeomObjID.IsValid AndAlso projectedGeom.GeomObjID.IsErased = False Then
                            For Each projectedGeomPnt As projectedGeomPoint In projectedGeom.GeomPoints.Values
                                Dim Pos_LTG As New Point3d
                                ' Projected points are placed at their own station and elevation,
                                ' so they land on the long-section axis rather than in the band.
                                If HMapProfilePoint.getCADCoord(Me, projectedGeomPnt.Sta, projectedGeomPnt.Elev, Pos_LTG, 0) Then
                                    Dim ObjId_LTG As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, sBlockFullName, Pos_LTG, TxtLayerLTGId, pPntTextScaleLTG * ScaleAll, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                                    ' As in createStationBlocks, a failed insert stops only the
                                    ' current geometry's points.
                                    If ObjId_LTG.IsValid Then ObjIDs.Add(ObjId_LTG) Else createPLineBlocks = False : Exit For
                                    calcAttributes(TrAct, AcadDoc, ObjId_LTG, projectedGeomPnt.Sta, projectedGeomPnt.Elev, "", "", "", Nothing, projectedGeoms)
                                End If
                            Next
                        End If
                    Next
                End If
            Else
                Call TORTERIOTools.TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_PLinePntBlockName & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineBlocks", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                createPLineBlocks = False
            End If
            Exit Function
        End Function


        ''' <summary>
        ''' Resolves the configured base block name the same way the station blocks do, then
        ''' delegates. createBaseBlock2 repeats the show and scale checks because it accepts an
        ''' already resolved full name.
        ''' </summary>
        Public Overridable Function createBaseBlock(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection) As Boolean
            createBaseBlock = True
            If pBlRefShow = False Then Exit Function
            If pAxisTextXScale <= 0 Then Exit Function

            Dim sBlockFullName As String = TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandBaseBlockName, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath), Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)
            createBaseBlock = createBaseBlock2(TrAct, AcadDoc, ModSp, ObjIDs, sBlockFullName)
        End Function
        Private Function createBaseBlock2(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, FullFileName As String) As Boolean
            createBaseBlock2 = True

            ' Hidden base blocks and a non-positive scale are both treated as success with nothing
            ' inserted.
            If pBlRefShow = False Then Exit Function
            If pAxisTextXScale <= 0 Then Exit Function
            ' An empty full name is the only not-found signal from BlockNameToFullName, so it is
            ' reported and returns False before any layer is created.
            If FullFileName.Length <= 0 Then
                Call TORTERIOTools.TORTERIOMessaging.MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_BaseBlockName & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createBaseBlock2", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                createBaseBlock2 = False
                Exit Function
            End If

            Try
                Dim TxtLayerId As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayer, My.Settings.HMapPro_ProfTextLayerColor, -1, 0, "", True, True, 0)

                Dim Pos As New Point3d
                ' The base block uses the StationBaseOffset and BaseHeight properties with the
                ' same negated band offset as the station labels, so it lines up with them at the
                ' profile start.
                If HMapProfilePoint.getCADCoord(Me, StationBaseOffset, BaseHeight, Pos, pBandOffset * -1) Then
                    Dim ObjId As ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, FullFileName, Pos, TxtLayerId, pAxisTextXScale * ScaleAll, 0.0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
                    If ObjId.IsValid Then
                        ObjIDs.Add(ObjId)
                        ' The base block takes its two text attributes from pBlRefTEXT1 and
                        ' pBlRefTEXT2, and gets no profile point and no projected geometry.
                        calcAttributes(TrAct, AcadDoc, ObjId, StationBaseOffset, BaseHeight, "", pBlRefTEXT1, pBlRefTEXT2, Nothing, Nothing)
                        'BaseBlock => Profile verbinden
                        Try
                            Dim PLcurve As Autodesk.AutoCAD.DatabaseServices.Entity = TrAct.GetObject(pProfileLineObjID, OpenMode.ForRead)
                            ' The profile line must be a Curve; if it is not, the cast throws and
                            ' the inner handler reports the line error.
                            Dim ProfileLineEndPnt As Autodesk.AutoCAD.Geometry.Point3d = CType(PLcurve, Autodesk.AutoCAD.DatabaseServices.Curve).EndPoint

                            Dim BaseBlockRef As BlockReference = TrAct.GetObject(ObjId, OpenMode.ForRead)
                            Dim LoSecCollection As New DBObjectCollection
                            ' Explode returns non-database copies of the block's entities, already
                            ' transformed by the block reference's position and scale. Only the
                            ' DBPoint entries are used, as anchors for the connecting lines.
                            BaseBlockRef.Explode(LoSecCollection)
                            For Each ent As DBObject In LoSecCollection
                                ' The comparison is by exact type name, so subclasses of DBPoint
                                ' would not match.
                                If ent.GetType.ToString = GetType(DBPoint).ToString Then
                                    Dim StartPnt As Autodesk.AutoCAD.Geometry.Point3d = CType(ent, DBPoint).Position
                                    ' Each line is horizontal: it keeps the anchor's Y and Z and
                                    ' runs to the X of the profile line's end point. For example,
                                    ' an anchor at (100, 40) with the profile ending at X 350
                                    ' gives a line to (350, 40).
                                    Dim Line As New Line(StartPnt, New Point3d(ProfileLineEndPnt.X, StartPnt.Y, StartPnt.Z))
                                    ' The line inherits the layer of the exploded point, so layer
                                    ' choices made inside the block definition carry over.
                                    Line.LayerId = CType(ent, Autodesk.AutoCAD.DatabaseServices.Entity).LayerId
                                    ' The line's id also goes into ObjIDs, so callers collecting
                                    ' ObjIDs get the connecting lines together with the block.
                                    ObjIDs.Add(ModSp.AppendEntity(Line))
                                    TrAct.AddNewlyCreatedDBObject(Line, True)
                                End If
                                ' Every exploded copy is disposed, because none of them is added
                                ' to the database. The new Line is instead handed to the
                                ' transaction by AddNewlyCreatedDBObject.
                                ent.Dispose()
                            Next
                        Catch ex As System.Exception
                            Call TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Basisblock-Linienerstellung", "TORTERIO.HMap.HMapObjects.HMapProfile.createBaseBlock2", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            createBaseBlock2 = False
                        End Try

                    Else
                        createBaseBlock2 = False
                    End If
                End If
            Catch ex As System.Exception
                Call TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Basisblock-Defintion", "TORTERIO.HMap.HMapObjects.HMapProfile.createBaseBlock2", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                createBaseBlock2 = False
            End Try
            Exit Function
        End Function

    End Class
End Class
