' Places block references for a height-profile drawing into model space inside the caller's
' transaction. It adds label blocks at profile stations and at projected geometry points, a base
' block with horizontal foot lines running to the profile end, and per-station symbol blocks. Each
' routine resolves a block name to a file through a preferred symbol directory and then a fallback
' one, creates or fetches the target layer, and converts a station/height pair into drawing
' coordinates with HMapProfilePoint.getCADCoord. It then inserts the block and appends the new id
' to the shared ObjIDs collection. Problems the routines detect are reported through MessageAdd
' and a False result, and objects already created stay in ObjIDs.
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Runtime
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcGeomTools
Imports TORTERIO.HMap.HMapConstants


Partial Public Class HMapObjects
    Partial Public Class HMapProfile
        Inherits HMapObjectBase

        ''' <summary>
        ''' Inserts the point-label block at every station, scaled by pPntTextScaleDGM, and at every
        ''' point of each live projected geometry, scaled by pPntTextScaleLTG, on two separate
        ''' layers. With no stations, or with both scales zero or negative, it does nothing and
        ''' returns True.
        ''' </summary>
        Private Function createPLineBlocks(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByRef projectedGeoms As Dictionary(Of Integer, projectedGeomPoints)) As Boolean
            Dim isOK As Boolean = True

            'PLine-Blöcke definieren
            If Not pStations Is Nothing AndAlso pStations.Count > 0 AndAlso (pPntTextScaleDGM > 0 OrElse pPntTextScaleLTG > 0) Then
                ' The preferred directory is upper-cased before its placeholder is replaced, so
                ' its placeholder matches regardless of case, while the fallback directory only
                ' matches the exact-case placeholder. An empty result means the block file was not
                ' found in either directory.
                Dim FullFileName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, My.Settings.HMapPro_PLinePntBlockName, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                                                                                                                   Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)

                If FullFileName.Length > 0 Then
                    ' One layer is created before the loop and shared by every station label.
                    Dim BlLayerOID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayer,
                                                                                          My.Settings.HMapPro_ProfTextLayerColor, -1, 0, "", True, True, 0)
                    'Normale Punkte
                    If pPntTextScaleDGM > 0 Then
                        For Each HMapProfilePnt In pStations.Values
                            'Position des Blockes ermitteln
                            Dim RefPos As Point3d = New Point3d
                            ' The abscissa is Dist0 shifted by pStationBaseOffset, so Dist0 12.5
                            ' with offset 100 places the label at station 112.5. Points for which
                            ' getCADCoord returns False are skipped silently and do not change
                            ' isOK.
                            If HMapProfilePoint.getCADCoord(Me, HMapProfilePnt.Dist0 + pStationBaseOffset, HMapProfilePnt.Height, RefPos, 0) Then
                                'Block einfügen
                                Dim BlRefObjID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, FullFileName, RefPos, BlLayerOID, Me.pPntTextScaleDGM * ScaleAll, 0, True, MsgTypes.All)
                                If BlRefObjID.IsValid Then
                                    ObjIDs.Add(BlRefObjID)

                                    ' The same shifted station and height used for placement are
                                    ' handed on, together with the point number and the point
                                    ' itself, so the attributes match the block's position.
                                    calcAttributes(TrAct, AcadDoc, BlRefObjID, HMapProfilePnt.Dist0 + pStationBaseOffset, HMapProfilePnt.Height, HMapProfilePnt.PNr, "", "", HMapProfilePnt, projectedGeoms)
                                Else
                                    isOK = False
                                    ' The first failed insert ends the station loop, but blocks
                                    ' already inserted remain in ObjIDs, and the
                                    ' projected-geometry section below still runs because isOK is
                                    ' not checked.
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    'Projezierte Profillinien
                    If pPntTextScaleLTG > 0 AndAlso Not projectedGeoms Is Nothing Then
                        ' Projected-geometry labels get their own layer and colour, distinct from
                        ' the station labels.
                        Dim BlLayerOIDLTG As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayerLTG,
                                                                                                  My.Settings.HMapPro_ProfTextLayerColorLTG, -1, 0, "", True, True, 0)
                        For Each projectedGeom As projectedGeomPoints In projectedGeoms.Values
                            ' Geometries whose source id is invalid or already erased are skipped
                            ' entirely.
                            If projectedGeom.GeomObjID.IsValid AndAlso Not projectedGeom.GeomObjID.IsErased Then
                                For Each projectedGeomPoint As projectedGeomPoint In projectedGeom.GeomPoints.Values
                                    'Position des Blockes ermitteln
                                    Dim RefPos As Point3d = New Point3d
                                    ' Projected points already carry station and elevation in
                                    ' profile terms, so no pStationBaseOffset is added here,
                                    ' unlike the station loop.
                                    If HMapProfilePoint.getCADCoord(Me, projectedGeomPoint.Sta, projectedGeomPoint.Elev, RefPos, 0) Then
                                        'Block einfügen
                                        Dim BlRefObjID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, FullFileName, RefPos, BlLayerOIDLTG, Me.pPntTextScaleLTG * ScaleAll, 0, True, MsgTypes.All)
                                        If BlRefObjID.IsValid Then
                                            ObjIDs.Add(BlRefObjID)

                                            ' No point number, texts or station object are passed
                                            ' for projected points; only the position values and
                                            ' the geometry dictionary.
                                            calcAttributes(TrAct, AcadDoc, BlRefObjID, projectedGeomPoint.Sta, projectedGeomPoint.Elev, "", "", "", Nothing, projectedGeoms)
                                        Else
                                            isOK = False
                                            ' This leaves only the inner loop over the current
                                            ' geometry's points, and the outer loop continues with
                                            ' the next geometry.
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                Else
                    ' Reached when the label block file cannot be resolved, in which case no
                    ' labels of either kind are placed.
                    MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_PLinePntBlockName & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineBlocks", Nothing, MsgTypes.All, False, Nothing)
                    isOK = False
                End If

            End If

            Return isOK
        End Function

        ''' <summary>
        ''' Erstellt den Profil-Basisblock
        ''' </summary>
        Public Overridable Function createBaseBlock(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection) As Boolean
            Dim isOK As Boolean = True

            'Achs-BasisBlockName ermitteln
            If pBlRefShow AndAlso pAxisTextXScale > 0 Then
                ' Resolves pBandBaseBlockName with the same two-directory lookup and hands the
                ' result to createBaseBlock2. When pBlRefShow is off or pAxisTextXScale is not
                ' positive, True is returned without any lookup.
                Dim FullFileName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, pBandBaseBlockName, {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                                                                   Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)

                isOK = createBaseBlock2(TrAct, AcadDoc, ModSp, ObjIDs, FullFileName)
            End If

            Return isOK
        End Function

        ''' <summary>
        ''' Erstellt den Profil-Basisblock
        ''' </summary>
        Private Function createBaseBlock2(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection, ByVal FullFileName As String) As Boolean
            ' The guard from createBaseBlock is repeated, so this function is a no-op returning
            ' True whenever the base block is disabled.
            Dim isOK As Boolean = True

            'Achs-BasisBlockName ermitteln
            If pBlRefShow AndAlso pAxisTextXScale > 0 Then
                If FullFileName.Length > 0 Then
                    Try
                        Dim BlLayerOID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_ProfTextLayer,
                                                                                              My.Settings.HMapPro_ProfTextLayerColor, -1, 0, "", True, True, 0)
                        'Position des Blockes ermitteln
                        Dim RefPos As Point3d = New Point3d
                        ' The base block sits at the base offset and base height, with the band
                        ' offset passed negated, so a pBandOffset of 5 is handed over as -5.
                        If HMapProfilePoint.getCADCoord(Me, StationBaseOffset, BaseHeight, RefPos, -1 * pBandOffset) Then
                            'Block einfügen
                            Dim BlRefObjID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, FullFileName, RefPos, BlLayerOID, Me.pAxisTextXScale * ScaleAll, 0, True, MsgTypes.All)
                            If BlRefObjID.IsValid Then
                                ObjIDs.Add(BlRefObjID)

                                ' The base block receives the two configured texts and neither a
                                ' station point nor projected geometries.
                                calcAttributes(TrAct, AcadDoc, BlRefObjID, StationBaseOffset, BaseHeight, "", pBlRefTEXT1, pBlRefTEXT2, Nothing, Nothing)

                                'PLINE-Fußlinien-Linie erstellen
                                Try
                                    'Endpunkt des Profiles ermitteln
                                    Dim RefPosEndProfile As Point3d = CType(TrAct.GetObject(pProfileLineObjID, OpenMode.ForRead), Curve).EndPoint

                                    'Bezugspunkt der erzeugten Linie
                                    Dim Bloc As BlockReference = TrAct.GetObject(BlRefObjID, OpenMode.ForRead)
                                    Dim BlocExploCol As DBObjectCollection = New DBObjectCollection
                                    ' Exploding yields in-memory copies of the block's entities
                                    ' transformed by the reference, so the points found carry
                                    ' drawing coordinates. None of these copies is added to the
                                    ' database. The profile line read just above must be a Curve;
                                    ' otherwise the cast throws and lands in the inner Catch.
                                    Bloc.Explode(BlocExploCol)
                                    For Each TextExplObj As DBObject In BlocExploCol
                                        ' Matching by full type-name string accepts only objects
                                        ' whose runtime type is exactly DBPoint, not subclasses.
                                        If TextExplObj.GetType.ToString = GetType(DBPoint).ToString Then
                                            Dim BasisPkt As Point3d = CType(TextExplObj, DBPoint).Position
                                            ' Each point becomes the start of a horizontal line
                                            ' ending at the profile end's X, keeping the point's Y
                                            ' and Z. For example, a point at (10,-5,0) with the
                                            ' profile ending at X 250 gives a line to (250,-5,0).
                                            ' A block with two points yields two lines, and one
                                            ' with none yields no line.
                                            Dim FussLineProfil As New Line(BasisPkt, New Point3d(RefPosEndProfile.X, BasisPkt.Y, BasisPkt.Z))
                                            ' The foot line takes the layer of the exploded point
                                            ' rather than BlLayerOID.
                                            FussLineProfil.LayerId = CType(TextExplObj, Entity).LayerId
                                            ' The entity must be appended to model space before it
                                            ' is registered with the transaction via
                                            ' AddNewlyCreatedDBObject.
                                            ObjIDs.Add(ModSp.AppendEntity(FussLineProfil))
                                            TrAct.AddNewlyCreatedDBObject(FussLineProfil, True)
                                        End If
                                        ' Every exploded copy is disposed, including used points,
                                        ' since the new line has already copied the point's
                                        ' position.
                                        TextExplObj.Dispose()
                                    Next
                                Catch ex As System.Exception
                                    ' On this path the base block stays inserted and listed in
                                    ' ObjIDs, although False is returned.
                                    MessageAdd("Fehler bei Basisblock-Linienerstellung", "TORTERIO.HMap.HMapObjects.HMapProfile.createBaseBlock2", Nothing, MsgTypes.All, False, Nothing)
                                    isOK = False
                                End Try

                            Else
                                isOK = False
                            End If
                        End If
                    Catch ex As System.Exception
                        MessageAdd("Fehler bei Basisblock-Defintion", "TORTERIO.HMap.HMapObjects.HMapProfile.createBaseBlock2", Nothing, MsgTypes.All, False, Nothing)
                        isOK = False
                    End Try
                Else
                    MessageAdd("BlockDefinition nicht gefunden ('" & My.Settings.HMapPro_BaseBlockName & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createBaseBlock2", Nothing, MsgTypes.All, False, Nothing)
                    isOK = False
                End If
            End If
            Return isOK
        End Function


        'Alle Profil-Punkt-Symbole erstellen
        Private Function createPLineSymbs(ByRef TrAct As Transaction, ByRef AcadDoc As Document, ByRef ModSp As BlockTableRecord, ByRef ObjIDs As ObjectIdCollection) As Boolean
            ' Inserts each station's own symbol block, named by BlNameProfile, with per-axis
            ' scaling on the point-symbol layer. The new block id is stored back on the station in
            ' ProfileExtraBlockID.
            Dim isOK As Boolean = True

            'PLine-Blöcke definieren
            If Not pStations Is Nothing AndAlso pStations.Count > 0 AndAlso pPntSymbDraw Then
                Try

                    Dim BlLayerOID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, My.Settings.HMapPro_PntSymbLayer,
                                                                                         My.Settings.HMapPro_PntSymbLayerColor, -1, 0, "", True, True, 0)
                    For Each HMapProfilePnt In pStations.Values
                        ' Clearing the id first means a station without a symbol, or whose insert
                        ' is skipped, does not keep an id from an earlier run.
                        HMapProfilePnt.ProfileExtraBlockID = ObjectId.Null
                        ' Stations with an empty block name get no symbol and cause no error.
                        If HMapProfilePnt.BlNameProfile <> "" Then
                            Dim FullFileName As String = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(TrAct, AcadDoc, HMapProfilePnt.BlNameProfile,
                                                                                                        {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                                                                         Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)

                            If FullFileName.Length > 0 Then
                                'Position des Blockes ermitteln
                                Dim RefPos As Point3d = New Point3d
                                If HMapProfilePoint.getCADCoord(Me, HMapProfilePnt.Dist0 + pStationBaseOffset, HMapProfilePnt.Height, RefPos, 0) Then
                                    ' X scale is BlScaleXProfile*ScaleX*ScaleAll, Y is
                                    ' BlScaleYProfile*ScaleY*ScaleAll and Z is ScaleAll. For
                                    ' example, BlScaleXProfile 2, ScaleX 1, BlScaleYProfile 1,
                                    ' ScaleY 10 and ScaleAll 0.5 give (1, 5, 0.5).
                                    Dim NewScale As Scale3d = New Scale3d(HMapProfilePnt.BlScaleXProfile * ScaleX, HMapProfilePnt.BlScaleYProfile * ScaleY, 1) * ScaleAll

                                    'Block einfügen
                                    Dim BlRefObjID As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, ModSp, FullFileName, RefPos, BlLayerOID, NewScale, 0, True, MsgTypes.All)
                                    If BlRefObjID.IsValid Then
                                        ObjIDs.Add(BlRefObjID)
                                        HMapProfilePnt.ProfileExtraBlockID = BlRefObjID
                                    Else
                                        isOK = False
                                        MessageAdd("Fehler bei Profil-Symbol-Erstellung (0)", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineSymbs", Nothing, MsgTypes.All, False, Nothing)
                                        ' Stopping here leaves later stations unvisited, so their
                                        ' ProfileExtraBlockID is not reset and keeps whatever
                                        ' value it had.
                                        Exit For
                                    End If
                                End If
                            Else
                                ' A missing file for one station is reported and marks the result
                                ' False, but the loop continues with the remaining stations.
                                MessageAdd("BlockDefinition nicht gefunden ('" & HMapProfilePnt.BlNameProfile & "')", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineBlocks", Nothing, MsgTypes.All, False, Nothing)
                                isOK = False
                            End If
                        End If
                    Next
                Catch ex As System.Exception
                    ' An exception anywhere in the loop ends processing of all remaining stations.
                    MessageAdd("Fehler bei Profil-Symbol-Erstellung (1)", "TORTERIO.HMap.HMapObjects.HMapProfile.createPLineSymbs", Nothing, MsgTypes.All, False, Nothing)
                    isOK = False
                End Try
            End If

            Return isOK
        End Function


    End Class
End Class
