' Commands for linking and grouping traffic-point blocks in the active drawing, and for logging in
' to and out of the traffic database. Every drawing command works the same way: it locks the
' active document, opens a transaction, lets the user pick blocks, changes model space, commits,
' and in Finally disposes the open transaction and the lock. The assignment command links a parent
' block to child blocks through reference lines and ID attributes, and the refresh command redraws
' those lines for a whole selection. The group commands insert background, group and zone-end
' blocks. Each login routine makes at most four attempts and then sets which controls on the
' database panel are enabled, based on the resulting login state.
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports TORTERIO.HMap.HMapObjects
Imports HMapObjects.HMapSkat
Imports TORTERIO.HMap.ConfigurationSettings

Partial Public Class AppGlobal


    '********************************************************************************************
    '* HMapVerkehrZuweisung
    '********************************************************************************************


    '------------------------------------------------------------------------------------------------------------------------
    ' Zuweisung von Betrachtung zu Verkehrszeichen
    Public Shared Sub zuweisenVerkehr_VZMastBetrachtung()
        ' The parent's type decides which child type the user must pick: a Befestigung takes
        ' Betrachtung children, and a Betrachtung takes VerkehrsZeichen children. Any number of
        ' children can be attached to one parent before the next parent is asked for.
        Dim docHMap As Document = Nothing
        Dim lockdocHMap As DocumentLock = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim tr As Transaction = Nothing

        Try
            docHMap = AcadDocHandler.AcadDoc
            lockdocHMap = docHMap.LockDocument
            Dim InsertKoordinaten As New Point3d
            Dim BlockRefBefBetr As BlockReference
            Dim VerkehrType_Bef_Betr As HMapObjects.HMapVerkPunkt.HMapVerkehrPointType
            Dim VerkehrType_Betr_VZ As HMapObjects.HMapVerkPunkt.HMapVerkehrPointType
            ' Each outer pass opens its own transaction and commits it at the end of the pass, so
            ' the work on earlier parents stays saved if a later pass fails. tr is reset to
            ' Nothing after it is disposed so the Finally block does not dispose it a second time.
            While True
                tr = docHMap.Database.TransactionManager.StartTransaction
                btr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, docHMap.Database, OpenMode.ForWrite)
                'Wahl der Befestigung oder Betrachtung
                BlockRefBefBetr = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "Übergeordnetes Element wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, -1, InsertKoordinaten), BlockReference)
                ' An empty or cancelled pick ends the command. The pass has made no changes yet,
                ' so the uncommitted transaction is simply disposed in Finally.
                If BlockRefBefBetr Is Nothing Then Exit While

                VerkehrType_Bef_Betr = HMapObjects.HMapVerkPunkt.getVerkehrBlockType(tr, BlockRefBefBetr)
                VerkehrType_Betr_VZ = HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.unknown
                ' A parent of any other type ends the whole command after a message, not just this
                ' pass. The transaction of this pass is discarded.
                Select Case VerkehrType_Bef_Betr
                    Case HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                        VerkehrType_Betr_VZ = HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                    Case HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                        VerkehrType_Betr_VZ = HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
                    Case Else
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine Befestigung oder Betrachtung gewählt", True, False, True)
                        Exit While
                End Select
                ' The inner loop stays on the same parent inside the same transaction. An empty
                ' pick leaves it and leads to the commit below. A child of the wrong type only
                ' produces a message and the prompt repeats.
                While True
                    Dim BlockRefBetr As BlockReference = Nothing
                    Select Case VerkehrType_Betr_VZ
                        Case HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                            ' The child is opened ForWrite because its reference lines, its
                            ' attributes and possibly its rotation are changed below.
                            BlockRefBetr = CType(TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "Betrachtung wählen: ", GetType(BlockReference).ToString, OpenMode.ForWrite, -1, InsertKoordinaten), BlockReference)
                            If BlockRefBetr Is Nothing Then Exit While
                            If HMapObjects.HMapVerkPunkt.getVerkehrBlockType(tr, BlockRefBetr) <> HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung Then
                                BlockRefBetr = Nothing
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Keine Betrachtung gewählt", True, False, True)
                            End If
                        Case HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
                            BlockRefBetr = CType(TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "Verkehrszeichen wählen: ", GetType(BlockReference).ToString, OpenMode.ForWrite, -1, InsertKoordinaten), BlockReference)
                            If BlockRefBetr Is Nothing Then Exit While
                            If HMapObjects.HMapVerkPunkt.getVerkehrBlockType(tr, BlockRefBetr) <> HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen Then
                                BlockRefBetr = Nothing
                                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein Verkehrszeichen gewählt", True, False, True)
                            End If
                    End Select

                    ' BlockRefBetr is Nothing here only after a wrong-type pick, so nothing is
                    ' written for that pick.
                    If BlockRefBetr IsNot Nothing Then
                        'Rotation von Verkehrszeichen nachziehen
                        If VerkehrType_Betr_VZ = HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen Then
                            ' Only signs are rotated, and they get the parent Betrachtung's
                            ' Rotation as the target value.
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefRotation(tr, BlockRefBetr, BlockRefBefBetr.Rotation)
                        End If
                        ' The two base points for the reference line start at (0,0,0). For a
                        ' Betrachtung parent without a $BlInsLine_MAST attribute, BaseInsertPos
                        ' keeps that origin value.
                        Dim BaseInsertPos As New Point3d
                        Dim BaseSubsPos As New Point3d
                        ' For a Befestigung parent, the line runs from the parent's position to
                        ' the child's position. For a Betrachtung parent, it runs from the
                        ' parent's MAST attribute text position to the parent's own position.
                        Select Case VerkehrType_Bef_Betr
                            Case HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                                BaseInsertPos = BlockRefBefBetr.Position
                                BaseSubsPos = BlockRefBetr.Position
                            Case HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                                Dim dbTxt As AttributeReference = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(tr, BlockRefBefBetr, "$BlInsLine_MAST;*", OpenMode.ForRead)
                                If dbTxt IsNot Nothing Then
                                    BaseInsertPos = dbTxt.Position
                                End If
                                BaseSubsPos = BlockRefBefBetr.Position
                        End Select
                        '-------------------------------------------------------
                        '--- Verweis-Linie eintragen
                        HMapObjects.HMapVerkPunkt.setVerkehrBlockVerweisLinien(docHMap, tr, btr, BlockRefBetr, BaseInsertPos, BaseSubsPos, True)
                        '--- Attribute mit ID-Strings setzen
                        HMapObjects.HMapVerkPunkt.setVerkehrBlockAttIDs(tr, BlockRefBefBetr, BlockRefBetr)
                    End If
                End While
                ' Commits all links made for this parent before the next parent is asked for.
                tr.Commit()
                tr.Dispose()
                tr = Nothing
            End While
        Catch ex As Exception
            ' The error is logged and not rethrown. Passes already committed stay in the drawing,
            ' and the current pass is discarded in Finally.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Zuweisung: " & ex.Message, "TORTERIO.HMap.AppGlobal.zuweisenVerkehr_VZMastBetrachtung", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If lockdocHMap IsNot Nothing Then
                lockdocHMap.Dispose()
                lockdocHMap = Nothing
            End If
            ' Only the local reference is cleared. The document itself is not closed.
            If docHMap IsNot Nothing Then
                docHMap = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Redraws the reference lines of every selected block in a single transaction, and commits
    ''' only if at least one block of a known type was found.
    ''' </summary>
    Public Sub zuweisenVerkehr_VerweisLinieDraw()
        Dim docHMap As Document = Nothing
        Dim lockdocHMap As DocumentLock = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim tr As Transaction = Nothing

        Try
            docHMap = AcadDocHandler.AcadDoc
            lockdocHMap = docHMap.LockDocument
            Dim cntChg As Integer = 0
            ' The selection is limited to block inserts (INSERT). If the set is Nothing or empty,
            ' no transaction is opened.
            Dim ssetFound As SelectionSet = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getSelectionSet_ByObjectType(docHMap.Editor, "INSERT", "*", True, pZuweisenVerkehr_VerweisLinieDraw_Selectmanually, "Befestigung/Betrachtung/VZ wählen: ")
            If ssetFound IsNot Nothing AndAlso ssetFound.GetObjectIds.Length > 0 Then
                tr = docHMap.Database.TransactionManager.StartTransaction
                btr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, docHMap.Database, OpenMode.ForWrite)
                ' Progress display is on only for fewer than 100 objects: 99 selected gives True,
                ' 100 gives False. The same flag is passed to every redraw call.
                Dim showProgress As Boolean = (ssetFound.GetObjectIds.Length < 100)
                For Each objId As ObjectId In ssetFound.GetObjectIds
                    ' Ids that are invalid or already erased are skipped without being counted.
                    If objId.IsValid AndAlso Not objId.IsErased Then
                        Dim blRef As BlockReference = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getObjectByObjectID(tr, objId, OpenMode.ForRead), BlockReference)
                        If blRef IsNot Nothing Then
                            Dim attRef As AttributeReference = Nothing
                            ' A Befestigung counts as handled even though nothing is redrawn. A
                            ' Betrachtung redraws its MAST line. A sign redraws both its MASTSICHT
                            ' and its MAST line. Any other block only shows a message and is not
                            ' counted.
                            Select Case HMapObjects.HMapVerkPunkt.getVerkehrBlockType(tr, blRef)
                                Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung
                                    '--- Da gibt es nichts zu tun ...
                                    cntChg = cntChg + 1
                                Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung
                                    ' The attribute is opened ForWrite because updateVerweisLinie
                                    ' receives it together with the block. A missing attribute
                                    ' skips the redraw but still counts the block.
                                    attRef = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(tr, blRef, "$BlInsLine_MAST;*", OpenMode.ForWrite)
                                    If attRef IsNot Nothing Then
                                        HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(docHMap, tr, btr, blRef, attRef, showProgress)
                                    End If
                                    cntChg = cntChg + 1
                                Case HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.VerkehrsZeichen
                                    attRef = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(tr, blRef, "$BlInsLine_MASTSICHT;*", OpenMode.ForWrite)
                                    If attRef IsNot Nothing Then
                                        HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(docHMap, tr, btr, blRef, attRef, showProgress)
                                    End If
                                    attRef = HMapObjects.HMapVerkPunkt.getVerkehrBlockAtt(tr, blRef, "$BlInsLine_MAST;*", OpenMode.ForWrite)
                                    If attRef IsNot Nothing Then
                                        HMapVerkDB2.VerkehrObjFunctions.updateVerweisLinie(docHMap, tr, btr, blRef, attRef, showProgress)
                                    End If
                                    cntChg = cntChg + 1
                                Case Else
                                    TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiger Block gewählt", True, False, True)
                            End Select
                        End If
                    End If

                Next

            End If
            ' With nothing counted, the transaction (if one was opened) is disposed uncommitted in
            ' Finally. When the selection was empty, tr is Nothing, but cntChg is also 0, so
            ' Commit is never reached on Nothing.
            If cntChg = 0 Then
                TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein gültiger Block gewählt", True, False, True)
            Else
                tr.Commit()
            End If
        Catch ex As Exception
            ' Any redraws already made in the open transaction are lost, because Finally disposes
            ' it without committing.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Aktualisierung der Verweis-Linien: " & ex.Message, "TORTERIO.HMap.AppGlobal.zuweisenVerkehr_VerweisLinieDraw", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If lockdocHMap IsNot Nothing Then
                lockdocHMap.Dispose()
                lockdocHMap = Nothing
            End If
            If docHMap IsNot Nothing Then
                docHMap = Nothing
            End If
        End Try
    End Sub
    'Zeichnen des Verkehrszeichen Background-Block (unter VZ Block einsetzen)
    Public Sub drawVzBackgroundBlock()
        ' A single pick. The background block is placed on the layer of the chosen sign block.
        Dim docHMap As Document = Nothing
        Dim lockdocHMap As DocumentLock = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim tr As Transaction = Nothing

        ' Errors in this method are caught and ignored without a message, and the uncommitted
        ' transaction is disposed in Finally.
        Try
            docHMap = AcadDocHandler.AcadDoc
            lockdocHMap = docHMap.LockDocument
            tr = docHMap.Database.TransactionManager.StartTransaction
            Dim cntChg As Integer = 0
            '--- Block wählen
            Dim blRefVZ As BlockReference = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "Verkehrszeichenblock wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, False), BlockReference)
            ' With no pick, nothing is drawn, but the empty transaction is still committed.
            If blRefVZ IsNot Nothing Then
                '--- Layout/Block öffnen
                btr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, docHMap.Database, OpenMode.ForWrite)
                'Den Background-Block einsetzen bzw. erzeugen ...
                HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem.drawExtentsBlRef(docHMap, tr, btr, blRefVZ, "VT_VZ_VZ00_BackGround", blRefVZ.LayerId, True)
            End If
            tr.Commit()
        Catch ex As Exception

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If lockdocHMap IsNot Nothing Then
                lockdocHMap.Dispose()
                lockdocHMap = Nothing
            End If
            If docHMap IsNot Nothing Then
                docHMap = Nothing
            End If
        End Try
    End Sub
    'Zeichnen des Verkehrszeichen GROUP-Block (unter VZ Block einsetzen)
    Public Sub drawVzGroupBlock()
        ' The user first picks an existing group block, or presses Enter to start a new group, and
        ' then picks sign blocks one after another. Each sign block is added to that same group,
        ' and each pass is committed separately.
        Dim docHMap As Document = Nothing
        Dim lockdocHMap As DocumentLock = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim tr As Transaction = Nothing

        Try
            docHMap = AcadDocHandler.AcadDoc
            lockdocHMap = docHMap.LockDocument
            Dim blRef As BlockReference = Nothing
            Dim allowAllSelect As Boolean = False
            ' allowAllSelect switches the loop into sign-picking mode. It becomes True when a
            ' block whose name starts with VT_VZ_VZ00_GROUP is picked, or when the pick is empty.
            ' After that, the group prompt is never shown again.
            While True
                tr = docHMap.Database.TransactionManager.StartTransaction
                '--- Block wählen
                If Not allowAllSelect Then
                    blRef = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "bestehenden Gruppierungsblock wählen (Enter für neu erstellen): ", GetType(BlockReference).ToString, OpenMode.ForRead, False), BlockReference)
                    ' If the picked block is not a group block, allowAllSelect stays False. That
                    ' pass commits nothing and the group prompt repeats.
                    If blRef IsNot Nothing Then
                        allowAllSelect = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockName(tr, blRef, False).ToUpper.StartsWith("VT_VZ_VZ00_GROUP")
                    Else
                        allowAllSelect = True
                    End If
                End If
                If allowAllSelect Then
                    Dim blRefVZ As BlockReference = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "Verkehrszeichenblock wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, False), BlockReference)
                    If blRefVZ IsNot Nothing Then
                        '--- Layout/Block öffnen
                        btr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, docHMap.Database, OpenMode.ForWrite)
                        'Den Group-Block einsetzen bzw. erzeugen ...
                        blRef = HMapVerkDB.HMapSkatInt.BlNames.BlInsDefItem.drawGroupBlRef(docHMap, tr, btr, "VT_VZ_VZ00_GROUP", blRefVZ, blRef, Nothing, -1, False)
                        If blRef IsNot Nothing Then
                            ' The draw order of the group block is set right after each insertion
                            ' or update.
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.setObjectDrawOrder(docHMap, blRef.ObjectId, True, True, False)
                        Else
                            ' If no group block comes back, the loop ends and this pass's changes
                            ' are discarded uncommitted.
                            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einsetzen des Gruppierungs-Blocks ('VT_VZ_VZ00_Group')", "TORTERIO.HMap.AppGlobal.drawVzGroupBlock", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)
                            Exit While
                        End If
                    Else
                        ' An empty sign pick ends the command. Model space was opened, but nothing
                        ' was drawn in this pass.
                        Exit While
                    End If
                End If
                tr.Commit()
                tr.Dispose()
                tr = Nothing
            End While
        Catch ex As Exception
            ' Passes that were already committed stay in place, and only the current pass is lost.
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einsetzen des Gruppierungs-Blocks: " & ex.Message, "TORTERIO.HMap.AppGlobal.drawVzGroupBlock", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If lockdocHMap IsNot Nothing Then
                lockdocHMap.Dispose()
                lockdocHMap = Nothing
            End If
            If docHMap IsNot Nothing Then
                docHMap = Nothing
            End If
        End Try
    End Sub
    'Zeichnen des Verkehrszeichen-Gruppen Ende-Blocks
    Public Sub drawVzGroupEndBlock()
        Dim docHMap As Document = Nothing
        Dim lockdocHMap As DocumentLock = Nothing
        Dim btr As BlockTableRecord = Nothing
        Dim tr As Transaction = Nothing

        Try
            docHMap = AcadDocHandler.AcadDoc
            lockdocHMap = docHMap.LockDocument
            Dim blRef As BlockReference = Nothing
            Dim allowAllSelect As Boolean = False
            ' The loop repeats until a zone-end block has been inserted or the pick is empty.
            ' allowAllSelect is never set here, so the group prompt appears on every pass.
            While True
                tr = docHMap.Database.TransactionManager.StartTransaction
                '--- Block wählen
                If Not allowAllSelect Then
                    blRef = CType(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.selectSingle_byGeomName(tr, docHMap, "bestehenden Gruppierungsblock wählen: ", GetType(BlockReference).ToString, OpenMode.ForRead, False), BlockReference)
                    If blRef IsNot Nothing Then
                        ' A block counts as a group block when its name, compared in upper case,
                        ' starts with VT_VZ_VZ00_GROUP, the same test drawVzGroupBlock uses.
                        If TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getBlockName(tr, blRef, False).ToUpper.StartsWith("VT_VZ_VZ00_GROUP") Then
                            'Den Group-Ende-Block einsetzen
                            '--- Layout/Block öffnen
                            btr = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, docHMap.Database, OpenMode.ForWrite)
                            ' Resolves the zone-end block name against the traffic symbol paths. A
                            ' Nothing or empty result means the block could not be found.
                            Dim groupBlockName As String = TORTERIOAcadConn.TORTERIOAcTools.BlockNameToFullName(tr, docHMap, "VT_VZ_VZ00_Group_ZoneEnd", HMapVerkDB.HMapVerkDBMain.getHMapVerkehrSymbPaths, True)
                            If groupBlockName IsNot Nothing AndAlso groupBlockName.Length > 0 Then
                                ' The zone-end block copies the group block's position, layer,
                                ' scale factors and rotation. Success is judged by whether the
                                ' returned ObjectId is valid.
                                If TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, docHMap, btr, groupBlockName, blRef.Position, blRef.LayerId, blRef.ScaleFactors, blRef.Rotation, True, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown).IsValid Then
                                    tr.Commit()
                                    ' After the commit, tr is still set, so Finally disposes it.
                                    Exit While
                                Else
                                    ' On a failed insert or a missing block, the code falls
                                    ' through to the commit below and the prompt repeats.
                                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Einsetzen des Zonen-Ende-Blocks ('VT_VZ_VZ00_Group_ZoneEnd')", "TORTERIO.HMap.AppGlobal.drawVzGroupEndBlock", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)
                                End If
                            Else
                                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Block 'VT_VZ_VZ00_Group_ZoneEnd' nicht gefunden", "TORTERIO.HMap.AppGlobal.drawVzGroupEndBlock", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)
                            End If
                        Else
                            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein GruppierungsBlock gewählt", True, False, True)
                        End If
                    Else
                        ' An empty pick ends the command, and the uncommitted transaction is
                        ' disposed in Finally.
                        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSendMessage("Kein Block gewählt", True, False, True)
                        Exit While
                    End If
                End If
                tr.Commit()
                tr.Dispose()
                tr = Nothing
            End While
        Catch ex As Exception

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If lockdocHMap IsNot Nothing Then
                lockdocHMap.Dispose()
                lockdocHMap = Nothing
            End If
            If docHMap IsNot Nothing Then
                docHMap = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The new object is created inside the transaction, and the transaction is committed only if
    ''' createObj returns an object. Otherwise everything it did is discarded when the transaction
    ''' is disposed.
    ''' </summary>
    Public Shared Sub addVerkehrObj_ParkplatzFlaeche()
        Dim docHMap As Document = Nothing
        Dim lockdocHMap As DocumentLock = Nothing
        Dim tr As Transaction = Nothing

        Try
            docHMap = AcadDocHandler.AcadDoc
            lockdocHMap = docHMap.LockDocument
            tr = docHMap.Database.TransactionManager.StartTransaction
            Dim newObj As HMapVerkParkplatzFlaeche = HMapVerkParkplatzFlaeche.createObj(tr, docHMap)
            If newObj IsNot Nothing Then
                tr.Commit()
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Erstellen der Parkplatzfläche: " & ex.Message, "TORTERIO.HMap.AppGlobal.addVerkehrObj_ParkplatzFlaeche", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.unknown, False, Nothing)

        Finally
            If tr IsNot Nothing Then
                tr.Dispose()
                tr = Nothing
            End If
            If lockdocHMap IsNot Nothing Then
                lockdocHMap.Dispose()
                lockdocHMap = Nothing
            End If
            If docHMap IsNot Nothing Then
                docHMap = Nothing
            End If
        End Try
    End Sub

    Public Shared Sub explodeParkplatzFlaeche()
        ' Hands the work to explodeSig with the "HMapSig" argument.
        explodeSig("HMapSig", True)
    End Sub

    ''' <summary>
    ''' Logs in only when the database is installed and enabled and its component is not already
    ''' running. setEnableState runs afterwards in every case, including after an exception.
    ''' </summary>
    Public Shared Sub HMapVerkDB_Login()
        Dim loginResult As Boolean = False
        Try
            If HMapVerkDB_IsInstalled() Then
                Dim cnt As Integer = 0
                If Not HMapVerkDB.HMapVerkDBMain.DllIsRunning() Then
                    Dim maxLogins As Integer = 5
                    ' The loop runs from 1 to maxLogins - 1, so it makes at most four attempts. If
                    ' getLoginData returns False, the loop ends at once. A failed attempt is
                    ' followed by Logout before the next try.
                    For cnt = 1 To maxLogins - 1
                        If Not HMapVerkDB.HMapVerkDBMain.getLoginData() Then
                            Exit For
                        End If
                        loginResult = HMapVerkDB.HMapVerkDBMain.Login()
                        If loginResult Then Exit For
                        HMapVerkDB.HMapVerkDBMain.Logout()
                    Next
                    ' The failure message appears only after the attempts are used up or login
                    ' data was not supplied. It does not appear for each failed attempt.
                    If Not loginResult Then
                        MsgBox("Login zu VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox("Login zu VerkehrDB fehlerhaft (2), Abbruch", MsgBoxStyle.Critical)
        Finally
        End Try
        setEnableState()
    End Sub
    ''' <summary>
    ''' The database counts as installed only if the configuration flag is set and DllIsEnabled is
    ''' also True.
    ''' </summary>
    Private Shared Function HMapVerkDB_IsInstalled() As Boolean
        'die DB ist installiert
        Dim ret As Boolean = UC_HMapConfig.HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled
        If ret Then
            'die DB kann auch ON/OFF per Registry gesetzt werden ...
            If HMapVerkDB.HMapVerkDBMain.DllIsEnabled Then
                ret = True
            Else
                ret = False
            End If
        End If
        Return ret
    End Function
    Public Shared Sub HMapVerkDB_LogOut()
        Try
            If HMapVerkDB_IsInstalled() Then
                ' Logout is skipped when the database is not installed. setEnableState still runs
                ' afterwards.
                HMapVerkDB.HMapVerkDBMain.myFinalize(False)
            End If
        Catch ex As Exception
            MsgBox("Logout von VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
        End Try
        setEnableState()
    End Sub
    ''' <summary>
    ''' The login state is true only if the database is installed and its component is running. The
    ''' Login control is enabled only when logged out, the Msg control always, and the Logout
    ''' control, every other tagged control and every untagged control only when logged in.
    ''' </summary>
    Private Shared Sub setEnableState()
        Try
            Dim loginOK As Boolean = HMapVerkDB_IsInstalled() AndAlso HMapVerkDB.HMapVerkDBMain.DllIsRunning()
            ' Without a main UI, nothing is changed. Exceptions are ignored, which leaves the
            ' controls in their previous state.
            If HMapLoad.HMapMainUI IsNot Nothing Then
                For Each ctrlLoop As System.Windows.Forms.Control In HMapLoad.HMapMainUI.PAN_HMapSkatDB.Controls
                    If ctrlLoop.Tag IsNot Nothing Then
                        Select Case ctrlLoop.Tag.ToString
                            Case "HMapSkatDB_Login"
                                ctrlLoop.Enabled = Not loginOK
                            Case "HMapSkatDB_Logout"
                                ctrlLoop.Enabled = loginOK
                            Case "HMapSkatDB_Msg"
                                ctrlLoop.Enabled = True
                            Case Else
                                ctrlLoop.Enabled = loginOK
                        End Select
                    Else
                        ctrlLoop.Enabled = loginOK
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unlike HMapVerkDB_Login, there is no installed check. It makes at most four attempts, and
    ''' versions 2 and 3 make the same doLogin call.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_Login()
        Dim loginResult As Boolean = False
        Try
            Dim maxLogins As Integer = 5
            For cnt = 1 To maxLogins - 1
                If HMapVerkDB2.DBConn.getLoginData Then
                    ' For any other version setting, loginResult stays False, so every pass counts
                    ' as a failed attempt.
                    If My.Settings.HMapVerk_UseProgVersion = 2 Then
                        loginResult = HMapVerkDB2.DBConn.doLogin(HMapVerkDB2.VerkehrConfig.DBConn_ConnectionString, HMapVerkDB2.VerkehrConfig.DBConn_UserName, HMapVerkDB2.VerkehrConfig.DBConn_UserPWD, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
                    ElseIf My.Settings.HMapVerk_UseProgVersion = 3 Then
                        loginResult = HMapVerkDB2.DBConn.doLogin(HMapVerkDB2.VerkehrConfig.DBConn_ConnectionString, HMapVerkDB2.VerkehrConfig.DBConn_UserName, HMapVerkDB2.VerkehrConfig.DBConn_UserPWD, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
                    End If
                Else
                    ' If getLoginData returns False, the loop ends without an error message.
                    loginResult = False
                    Exit For
                End If
                If loginResult Then Exit For
                ' After each failed attempt, a message is shown and HMapVerkDB2_LogOut is called,
                ' which also updates the controls before the next try.
                MsgBox("Login zu VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
                HMapVerkDB2_LogOut()
            Next
        Catch ex As Exception
            MsgBox("Login zu VerkehrDB fehlerhaft (2), Abbruch", MsgBoxStyle.Critical)
        Finally
        End Try
        setEnableState2()
    End Sub
    ''' <summary>
    ''' setEnableState2 runs even when doLogout throws.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_LogOut()
        Try
            HMapVerkDB2.DBConn.doLogout()
        Catch ex As Exception
            MsgBox("Logout von VerkehrDB fehlerhaft, Abbruch", MsgBoxStyle.Critical)
        End Try
        setEnableState2()
    End Sub

    ''' <summary>
    ''' Uses the same rules as setEnableState, but reads DBConn.LoginActive again for each control
    ''' instead of using one computed login state.
    ''' </summary>
    Private Shared Sub setEnableState2()
        Try
            If HMapLoad.HMapMainUI IsNot Nothing Then
                For Each ctrlLoop As System.Windows.Forms.Control In HMapLoad.HMapMainUI.PAN_HMapSkatDB.Controls
                    If ctrlLoop.Tag IsNot Nothing Then
                        Select Case ctrlLoop.Tag.ToString
                            Case "HMapSkatDB_Login"
                                ctrlLoop.Enabled = Not HMapVerkDB2.DBConn.LoginActive
                            Case "HMapSkatDB_Logout"
                                ctrlLoop.Enabled = HMapVerkDB2.DBConn.LoginActive
                            Case "HMapSkatDB_Msg"
                                ctrlLoop.Enabled = True
                            Case Else
                                ctrlLoop.Enabled = HMapVerkDB2.DBConn.LoginActive
                        End Select
                    Else
                        ctrlLoop.Enabled = HMapVerkDB2.DBConn.LoginActive
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub


End Class
