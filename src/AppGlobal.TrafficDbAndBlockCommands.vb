' Shared command routines of AppGlobal that run traffic-database, traffic-symbol, road-marking and
' block operations on the active drawing. Most routines save AcadDocHandler.EnableEvents, switch
' it off while they work and restore the saved value afterwards, so document event handlers stay
' quiet during bulk edits. Routines that both lock the document and open a transaction dispose the
' transaction before the lock. Errors either appear in a critical message box or are queued in
' TORTERIOMessaging. Queued Attention messages are shown at the end only when the last Attention
' id has grown since the routine began, so only messages from the current run appear.
Imports System.Windows.Forms
Imports Teigha
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime
Imports AcActiveSpace = BricscadDb.AcActiveSpace
Imports BrxAp = Bricscad.ApplicationServices
Imports BrxDb = Teigha.DatabaseServices
Imports BrxEd = Bricscad.EditorInput
Imports BrxGe = Teigha.Geometry
Imports TORTERIOAcBase = TORTERIO.TORTERIOAcadConn.TORTERIOAcBase
Imports TORTERIOAcConn = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIOAcSelect = TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_SELECTOR
Imports TORTERIOAcTools = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports ISHMEEB = TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_MEEB
Imports TORTERIOTools = TORTERIO.TORTERIOTools

Partial Public Class AppGlobal

#Region "HMapVerkehrDB2"

    ''' <summary>
    ''' Loads traffic signs from the traffic database into the drawing, using the symbol directory
    ''' and apps path from the user settings. It does this only while a database login is active,
    ''' and keeps document events off during the load.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_VZQueryFromDB()
        ' The previous value is captured rather than assumed, so Finally can restore it even if
        ' the caller had already turned events off.
        Dim blnEvents As Boolean = AcadDocHandler.EnableEvents
        Try
            ' Without an active login the routine does nothing and shows no message.
            If HMapVerkDB2.DBConn.LoginActive Then
                AcadDocHandler.EnableEvents = False
                HMapVerkDB2.VerkehrObjFunctions.getVzFromDB(True, False, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath)
            End If
        Catch ex As System.Exception
            ' An exception with an empty message is swallowed silently; any other ends the command
            ' with a critical message box.
            If ex.Message <> "" Then MsgBox("Abfragen von VerkehrDB fehlerhaft, Abbruch" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            AcadDocHandler.EnableEvents = blnEvents
        End Try
    End Sub

    ''' <summary>
    ''' Saves the drawing's traffic objects to the database while the login is active. OnlyBM is
    ''' passed unchanged to saveToDB and defaults to False.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_VzSave(Optional OnlyBM As Boolean = False)
        Dim blnEvents As Boolean = AcadDocHandler.EnableEvents
        Try
            If HMapVerkDB2.DBConn.LoginActive Then
                AcadDocHandler.EnableEvents = False
                HMapVerkDB2.DBConn.saveToDB(OnlyBM)
            End If
        Catch ex As System.Exception
            If ex.Message <> "" Then MsgBox("Sichern in VerkehrDB fehlerhaft, Abbruch" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            AcadDocHandler.EnableEvents = blnEvents
        End Try
    End Sub

    ''' <summary>
    ''' Deletes traffic objects from the database while the login is active. It uses the same event
    ''' and error handling as the save routine, and OnlyBM is forwarded to deleteFromDB.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_VZDelete(Optional OnlyBM As Boolean = False)
        Dim blnEvents As Boolean = AcadDocHandler.EnableEvents
        Try
            If HMapVerkDB2.DBConn.LoginActive Then
                AcadDocHandler.EnableEvents = False
                HMapVerkDB2.DBConn.deleteFromDB(OnlyBM)
            End If
        Catch ex As System.Exception
            If ex.Message <> "" Then MsgBox("Löschen in VerkehrDB fehlerhaft, Abbruch" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            AcadDocHandler.EnableEvents = blnEvents
        End Try
    End Sub

    ' Routes of the DB panel under the version-1 names; the version-2 functions do the work
    ' (saving and deleting of signs take road markings along; the marking routes take markings alone).
    Public Shared Sub HMapVerkDB_VZQueryFromDB()
        HMapVerkDB2_VZQueryFromDB()
    End Sub
    Public Shared Sub HMapVerkDB_VZSave()
        HMapVerkDB2_VzSave()
    End Sub
    Public Shared Sub HMapVerkDB_VZDelete()
        HMapVerkDB2_VZDelete()
    End Sub
    Public Shared Sub HMapVerkDB_BmSave()
        HMapVerkDB2_VzSave(True)
    End Sub
    Public Shared Sub HMapVerkDB_BmDelete()
        HMapVerkDB2_VZDelete(True)
    End Sub
    Public Shared Sub HMapVerkDB_showMessagesSkatInt()
        ' Shows the whole message list of every type, starting at id 0. The command routines below
        ' show only Attention messages added after their own start.
        TORTERIOTools.TORTERIOMessaging.MessagesShow(0, TORTERIOTools.TORTERIOMessaging.MsgTypes.AllMessages, Nothing, False, False)
    End Sub
    Public Shared Sub HMapVerkDB_selectSkatElements()
        ' The transaction is used only to read objects. It is never committed, so disposing it at
        ' End Using leaves the drawing unchanged.
        Using tr As Transaction = AcadDocHandler.AcadDoc.TransactionManager.StartTransaction()
            ' Each traffic object becomes its GeomObjID, and the resulting ids become the editor's
            ' implied (pick-first) selection. If the drawing has no traffic objects, the selection
            ' is empty.
            AcadDocHandler.AcadDocED.SetImpliedSelection(HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(AcadDocHandler.AcadDoc, tr, True, True).VerkehrObjArr.Select(Function(o) o.GeomObjID).ToArray)
        End Using
    End Sub

#End Region 'HMapVerkehrDB2

#Region "HMapVerkehr2014"

    Public Shared Sub HMapVerkehr_ColorToGrey()
        HMapVerkehr_convertColor(False)
    End Sub

    Public Shared Sub HMapVerkehr_GreyToColor()
        HMapVerkehr_convertColor(True)
    End Sub

    ''' <summary>
    ''' Converts the 2D symbols of the drawing's traffic objects between grey and colour. With
    ''' ToColor True, only objects in greysymbol state are converted; with False, only those in
    ''' colorsymbol state. Objects in any other state are skipped and counted nowhere. Successes and
    ''' failures are counted, committed once and reported on the command line.
    ''' </summary>
    Private Shared Sub HMapVerkehr_convertColor(ToColor As Boolean)
        ' The Attention id noted here is the cut-off for the message display at the end of the
        ' routine.
        Dim LastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention)
        Dim actdoc As BrxAp.Document = Nothing
        Dim ThisDrawing As BrxAp.DocumentLock = Nothing
        Dim myT As BrxDb.Transaction = Nothing
        Dim blnEvents As Boolean = AcadDocHandler.EnableEvents
        ' Events are switched off before the Try, and the saved value is restored after it at the
        ' end of the routine.
        AcadDocHandler.EnableEvents = False

        Try
            actdoc = BrxAp.Application.DocumentManager.MdiActiveDocument
            ' Locking the document lets the database be written when the routine runs outside a
            ' command context, for example from a palette.
            ThisDrawing = actdoc.LockDocument
            myT = actdoc.TransactionManager.StartTransaction

            ' When the module is disabled, only an Attention message is queued and the transaction
            ' is disposed without a commit.
            If M_Declaration.ModuleEnabled_VerkehrDB Then
                Dim vzobjs As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(actdoc, myT, True, False)

                If Not vzobjs Is Nothing AndAlso vzobjs.Count > 0 Then
                    Dim anz As Integer = 0
                    Dim anzErr As Integer = 0
                    For Each VkObj As HMapVerkDB2.VerkehrObj_Base In vzobjs.VerkehrObjArr
                        ' For example, with ToColor True, a grey symbol goes through
                        ' convertToColor2D, while a colour symbol fails both branches and is left
                        ' as it is.
                        If VkObj.isGreySymbol2D = HMapVerkDB2.VerkehrObj_Base.GreyState.greysymbol AndAlso ToColor Then
                            If VkObj.convertToColor2D(actdoc, myT, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath, True) Then
                                anz += 1
                            Else
                                anzErr += 1
                            End If
                        ElseIf VkObj.isGreySymbol2D = HMapVerkDB2.VerkehrObj_Base.GreyState.colorsymbol AndAlso Not ToColor Then
                            If VkObj.convertToGrey2D(actdoc, myT, My.Settings.HMapSymbolDir, My.Settings.TORTERIOAcadAppsPath, True) Then
                                anz += 1
                            Else
                                anzErr += 1
                            End If
                        End If
                    Next
                    ' One commit covers every conversion in the loop. If an exception escapes the
                    ' loop, the commit is skipped and disposing the transaction discards all
                    ' conversions from this run.
                    myT.Commit()
                    ' With 5 successes and 1 failure, the command line shows "5 Blöcke
                    ' konvertiert, 1 konnten nicht konvertiert werden".
                    TORTERIOAcConn.AcSendMessage(vbCrLf & anz.ToString & " Blöcke konvertiert, " & anzErr.ToString & " konnten nicht konvertiert werden", True, True, True)
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Verkehrszeichen in der aktuellen Zeichnung gefunden, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_convertColor", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                End If

            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_convertColor", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
            End If

        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
        Finally
            ' The transaction is disposed before the document lock is released. An uncommitted
            ' transaction is rolled back when it is disposed.
            If Not myT Is Nothing Then
                myT.Dispose()
                myT = Nothing
            End If
            If Not ThisDrawing Is Nothing Then
                ThisDrawing.Dispose()
                ThisDrawing = Nothing
            End If
        End Try

        ' Only Attention messages added after LastMsgID are shown, so earlier messages are not
        ' repeated.
        If LastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, Nothing, False, False)
        AcadDocHandler.EnableEvents = blnEvents
    End Sub

    ''' <summary>
    ''' Turns road-marking objects of the drawing into blocks. Point markings are converted one by
    ''' one, and other markings once per marking group. Markings that already have a matching user
    ''' block file are skipped with a message. The routine reports how many conversions succeeded
    ''' and how many failed.
    ''' </summary>
    Public Shared Sub convertBM2BLOCK()
        Dim LastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention)
        Dim actdoc As BrxAp.Document = Nothing
        Dim myT As BrxDb.Transaction = Nothing
        Dim blnEvents As Boolean = AcadDocHandler.EnableEvents

        ' This check runs before events are touched, so an early return leaves EnableEvents as it
        ' was.
        If Not M_Declaration.ModuleEnabled_VerkehrDB Then
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Modul VerkehrDB ist nicht aktiviert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
            Return
        End If

        Try
            AcadDocHandler.EnableEvents = False
            actdoc = BrxAp.Application.DocumentManager.MdiActiveDocument
            myT = actdoc.TransactionManager.StartTransaction
            Dim vzobjs As HMapVerkDB2.VerkehrObjects = HMapVerkDB2.VerkehrObjFunctions.getObjectsFromDWG(actdoc, myT, True, False)
            ' The transaction serves only to read the objects and is disposed before any
            ' conversion. Each convertBMtoBlock call receives just the editor.
            If Not myT Is Nothing Then myT.Dispose()

            If Not vzobjs Is Nothing AndAlso vzobjs.Count > 0 Then
                Dim anz As Integer = 0
                Dim anzErr As Integer = 0
                ' Point markings are added without a key, so each one is processed. Any other
                ' marking is keyed by HMapInternalBMGroupID, so only the first member of each
                ' group is kept. For example, three markings sharing one group id plus two point
                ' markings give three entries.
                Dim coll As New Collection
                For Each VkObj As HMapVerkDB2.VerkehrObj_Base In vzobjs.VerkehrObjArr
                    If VkObj.isTypeBM Then
                        If VkObj.GetType.Equals(GetType(HMapVerkDB2.VerkehrObj_BMPoint)) Then
                            coll.Add(VkObj)
                        Else
                            If Not coll.Contains(CType(VkObj, HMapVerkDB2.VerkehrObj_BMBase).HMapInternalBMGroupID) Then coll.Add(VkObj, CType(VkObj, HMapVerkDB2.VerkehrObj_BMBase).HMapInternalBMGroupID)
                        End If
                    End If
                Next
                If coll.Count > 0 Then
                    Dim doProcess As Boolean
                    For Each vk As HMapVerkDB2.VerkehrObj_BMBase In coll
                        doProcess = True
                        ' A marking is skipped only when all of these hold: it already has a block
                        ' name, a user marking directory is configured and exists, and that
                        ' directory holds "<BlockName2D>.DWG". In every other case the marking is
                        ' converted, even when it has a block name.
                        If vk.BlockName2D.Trim.Length > 0 Then
                            'Symbol gefunden -> Bodenmarkierung wahrscheinlich bereits konvertiert
                            If HMapVerkDB2.VerkehrConfig.DirectoryUserBM = "" Then
                                'keine benutzerdefinierte Bodenmarkierung
                            Else
                                If My.Computer.FileSystem.DirectoryExists(HMapVerkDB2.VerkehrConfig.DirectoryUserBM) Then
                                    Dim fn As String = My.Computer.FileSystem.CombinePath(HMapVerkDB2.VerkehrConfig.DirectoryUserBM, vk.BlockName2D & ".DWG")
                                    If My.Computer.FileSystem.FileExists(fn) Then
                                        TORTERIOTools.TORTERIOMessaging.MessageAdd("Benutzerdefinierte Bodenmarkierung ist schon konvertiert (Name: " & vk.BlockName2D & "), Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                                        doProcess = False
                                    End If
                                End If
                            End If
                        End If
                        If doProcess Then
                            Dim retOID As ObjectId = vk.convertBMtoBlock(actdoc.Editor)
                            ' Success means a valid ObjectId that has not been erased. Anything
                            ' else counts as a failure.
                            If retOID.IsValid AndAlso Not retOID.IsErased Then
                                anz += 1
                            Else
                                anzErr += 1
                            End If
                        End If

                    Next
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Bodenmarkierung zu konvertieren, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
                End If
                ' The summary is printed even when nothing was collected, in which case it shows 0
                ' and 0 after the "nothing to convert" message.
                TORTERIOAcConn.AcSendMessage(vbCrLf & anz.ToString & " Blöcke konvertiert, " & anzErr.ToString & " konnten nicht konvertiert werden", True, True, True)
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Bodenmarkierung selektiert, Abbruch", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
            End If
        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.convertBM2BLOCK", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
        Finally
            If Not myT Is Nothing Then
                myT.Dispose()
                myT = Nothing
            End If
        End Try

        If LastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, Nothing, False, False)
        AcadDocHandler.EnableEvents = blnEvents
    End Sub

#End Region 'HMapVerkehr2014

#Region "HMapVerkehrDB Module"

    ''' <summary>
    ''' Runs the layer-structure check against the database with events off. Unlike the other
    ''' database routines, it does not check for an active login first.
    ''' </summary>
    Public Shared Sub HMapVerkDB2_getObjsWithWrongLayerFilters()
        Dim blnEvents As Boolean = AcadDocHandler.EnableEvents
        Try
            AcadDocHandler.EnableEvents = False
            HMapVerkDB2.DBConn.getObjsWithWrongLayer()
        Catch ex As System.Exception
            If ex.Message <> "" Then MsgBox("Prüfung der Layerstruktur endete mit Fehler, Abbruch" & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
        Finally
            AcadDocHandler.EnableEvents = blnEvents
        End Try
    End Sub

#End Region 'HMapVerkehrDB Module

#Region "HMapLoad_Commands"

    ''' <summary>
    ''' Unlike the database routines, the previous event state is not saved; events are set to True
    ''' after the call, whatever they were before.
    ''' </summary>
    Public Shared Sub AsciiFileImport()
        AcadDocHandler.EnableEvents = False
        HMapLoad.HMapAsciiInOut.AsciiFileImport()
        AcadDocHandler.EnableEvents = True
    End Sub

    Public Shared Sub AsciiFileExport()
        AcadDocHandler.EnableEvents = False
        HMapLoad.HMapAsciiInOut.AsciiFileExport()
        AcadDocHandler.EnableEvents = True
    End Sub

    Public Shared Sub AcadPointToHMapSymbol()
        AcadDocHandler.EnableEvents = False
        HMapLoad.HMapAsciiInOut.AcadPointToHMapSymbol()
        AcadDocHandler.EnableEvents = True
    End Sub

    ''' <summary>
    ''' Refreshes the drawing's block definitions from the MUSTER symbol folder, whose path is first
    ''' resolved through HMapDirName. The routine locks the document but opens no transaction and
    ''' leaves events untouched.
    ''' </summary>
    Public Shared Sub updateAllBlocks()
        Dim LastMsgID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention)
        Dim actdoc As Bricscad.ApplicationServices.Document = BrxAp.Application.DocumentManager.MdiActiveDocument
        Dim ThisDrawing As BrxAp.DocumentLock = Nothing
        Try
            ThisDrawing = actdoc.LockDocument
            Dim srcDir As String = HMapDirName("<TORTERIOAcadAppsPath>\Symbols\HMap\MUSTER")
            TORTERIO.TORTERIOAcadConn.TORTERIOAcadTools_BlockTools.BlockDefUpdate(actdoc.Database, srcDir, True, True)


        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.AppGlobal.updateAllBlocks", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
        Finally
            If Not ThisDrawing Is Nothing Then
                ThisDrawing.Dispose()
                ThisDrawing = Nothing
            End If
            ' Regen sits in Finally, so the display is redrawn even when the update failed
            ' part-way.
            actdoc.Editor.Regen()
        End Try

        If LastMsgID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention) Then TORTERIOTools.TORTERIOMessaging.MessagesShow(LastMsgID, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, Nothing, False, False)

    End Sub

    ''' <summary>
    ''' Builds a catalogue of symbol blocks in model space. Each block from HMapBlockInfos whose
    ''' GroupName matches a user-entered pattern is inserted at the origin on layer 0. It is then
    ''' moved so its extents start at x = 0, one unit above the previous block's top, and labelled
    ''' with its block name and group name.
    ''' </summary>
    Public Shared Sub insertAllBlocks()
        Dim acDoc As Bricscad.ApplicationServices.Document = Nothing
        Dim acDocLock As Bricscad.ApplicationServices.DocumentLock = Nothing
        Dim acTrans As Teigha.DatabaseServices.Transaction = Nothing

        Dim defaultEvents As Boolean = AcadDocHandler.EnableEvents

        Try
            AcadDocHandler.EnableEvents = False

            acDoc = AcadDocHandler.AcadDoc

            ' If the prompt is cancelled or fails, the filter stays "*", so every group matches
            ' the VB Like pattern.
            Dim GroupNameFilter As String = "*"
            Dim pr As BrxEd.PromptResult = acDoc.Editor.GetString("Filter auf BlockGruppenbezeichnungen, die zu listen sind: ")
            If Not pr Is Nothing AndAlso pr.Status = BrxEd.PromptStatus.OK Then
                GroupNameFilter = pr.StringResult
            End If

            acDocLock = acDoc.LockDocument
            acTrans = acDoc.Database.TransactionManager.StartTransaction()

            Dim recModelSpace As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(acTrans, acDoc.Database, Teigha.DatabaseServices.OpenMode.ForWrite)
            ' The id of layer "0" is used for each inserted block and for each label.
            Dim layerID As Teigha.DatabaseServices.ObjectId = CType(TORTERIOAcTools.getLayerDef(acTrans, acDoc.Database, "0", Teigha.DatabaseServices.OpenMode.ForRead), Teigha.DatabaseServices.DBObject).ObjectId

            Dim lastY As Double = 0
            Dim spacing As Double = 1

            For Each TypeBlk As Type2Block In HMapSymbols.HMapBlockInfos

                If TypeBlk.GroupName Like GroupNameFilter Then

                    TORTERIOAcConn.AcSendMessage("Create: '" & TypeBlk.BlockName & "'", True, False, True)
                    TORTERIOAcConn.AcSetFocus()

                    Dim bid As Teigha.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(acTrans, acDoc, recModelSpace, TypeBlk.BlockFullName, New Teigha.Geometry.Point3d(0, 0, 0), layerID, New Teigha.Geometry.Scale3d(1, 1, 1), 0, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention)

                    ' A failed or erased insertion is skipped without a message at this level, and
                    ' lastY stays unchanged.
                    If bid.IsValid AndAlso Not bid.IsErased Then
                        Dim br As BrxDb.BlockReference = TORTERIOAcTools.getObjectByObjectID(acTrans, bid, Teigha.DatabaseServices.OpenMode.ForWrite)

                        ' An error in one block only prints a command-line message, so the loop
                        ' goes on with the next block.
                        Try
                            Dim ext As Extents3d = br.GeometricExtents
                            ' Example: with extents min (2, -3) and max (5, 1) and lastY = 0, the
                            ' displacement is (-2, 3 + 0 + 1) = (-2, 4). The block then spans y 1
                            ' to 5, lastY becomes 5, and the next block starts at y 6.
                            Dim mov As Matrix3d = Matrix3d.Displacement(New Vector3d(ext.MinPoint.X * -1, -1 * ext.MinPoint.Y + lastY + spacing, 0))
                            br.TransformBy(mov)

                            Dim Dtext = New Teigha.DatabaseServices.DBText()
                            ' The label is placed at the block's lower-left corner after the move,
                            ' so it sits inside the block's bottom edge.
                            Dtext.Position = br.GeometricExtents.MinPoint
                            Dtext.TextString = TypeBlk.BlockName & "  ......  " & TypeBlk.GroupName
                            Dtext.LayerId = layerID
                            recModelSpace.AppendEntity(Dtext)
                            acTrans.AddNewlyCreatedDBObject(Dtext, True)

                            lastY = br.GeometricExtents.MaxPoint.Y
                        Catch ex2 As System.Exception
                            TORTERIOAcConn.AcSendMessage("Fehler bei Block '" & TypeBlk.BlockName & "'", True, False, True)
                        End Try

                    End If

                End If
            Next

            ' One commit keeps every insertion and label. An exception in the outer Try skips it,
            ' and disposing the transaction discards the whole catalogue.
            acTrans.Commit()

        Catch ex As System.Exception
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Bemassungsvoreinstellungen", "TORTERIO.HMap.AppGlobal.createBemRechtWinkelMass", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
        Finally
            If Not acTrans Is Nothing Then
                acTrans.Dispose()
                acTrans = Nothing
            End If
            If Not acDocLock Is Nothing Then
                acDocLock.Dispose()
                acDocLock = Nothing
            End If
            If Not acDoc Is Nothing Then acDoc = Nothing
            AcadDocHandler.EnableEvents = defaultEvents
        End Try
    End Sub

    ''' <summary>
    ''' Returns False in every case.
    ''' </summary>
    Public Shared Function DGMFunctionsEnabled() As Boolean
        ' as of 2014-06-26 set to False by default

        Dim ProductName As String = TORTERIOAcConn.AcadApp_ProductName
        Return False
    End Function

#Region "HMapDrawUI2"

    ''' <summary>
    ''' Freezes or thaws layers to match the rows of the layer grid. Column 2 holds a Like pattern,
    ''' compared in upper case against each layer name, and column 0 holds a checkbox. In model
    ''' space, the global freeze state is changed; when a model viewport is active in a layout, only
    ''' that viewport's layer state is changed. Layer "0" is never touched.
    ''' </summary>
    Public Shared Sub HMapDraw_SetLayerFilter()

        Dim acDoc As BrxAp.Document = Nothing
        Dim acDocLock As BrxAp.DocumentLock = Nothing
        Dim actTrans As BrxDb.Transaction = Nothing
        Dim refreshDwG As Boolean = False

        Try

            acDoc = AcadDocHandler.AcadDoc
            acDocLock = acDoc.LockDocument
            actTrans = acDoc.Database.TransactionManager.StartTransaction

            ' The filter works in model space, or in a layout when a model viewport is active. A
            ' pure paper-space view gets only a message.
            If TORTERIOAcConn.AcadDocCOM.ActiveSpace = AcActiveSpace.acModelSpace OrElse TORTERIOAcConn.AcadDocCOM.MSpace Then

                Dim li_acftlie As Viewport = Nothing

                Dim LayerTable As LayerTable = TORTERIOAcTools.getObjectByObjectID(actTrans, acDoc.Database.LayerTableId, OpenMode.ForRead)

                For Each LayerID As ObjectId In LayerTable
                    If LayerID.IsValid AndAlso Not LayerID.IsErased Then
                        Dim LayerTableRecord As LayerTableRecord = TORTERIOAcTools.getObjectByObjectID(actTrans, LayerID, OpenMode.ForRead)

                        Select Case LayerTableRecord.Name

                            Case "0"
                            Case Else
                                ' When several patterns match one layer, each row is applied in
                                ' grid order against the current state, so the last matching row
                                ' decides.
                                For Each row As DataGridViewRow In HMapLoad.HMapDrawUI.DGV_LayerReplaces.Rows
                                    If LayerTableRecord.Name.ToUpper Like row.Cells(2).Value.ToString.ToUpper Then
                                        Dim l_kol1 As Object = CType(row.Cells(0), DataGridViewCheckBoxCell).Value
                                        ' A checkbox that was never set yields Nothing, and the
                                        ' row is ignored.
                                        If l_kol1 Is Nothing Then
                                        Else
                                            Select Case TORTERIOAcConn.AcadDocCOM.ActiveSpace
                                                Case AcActiveSpace.acModelSpace
                                                    ' Val of the cell value is compared with 1 to thaw
                                                    ' and with 0 to freeze. Any other result leaves the
                                                    ' layer unchanged.
                                                    If LayerTableRecord.IsFrozen AndAlso Val(l_kol1) = 1 Then
                                                        LayerTableRecord.UpgradeOpen()
                                                        LayerTableRecord.IsFrozen = False
                                                        refreshDwG = True
                                                    ElseIf LayerTableRecord.IsFrozen = False AndAlso Val(l_kol1) = 0 Then
                                                        ' The current layer cannot be frozen. It is guarded
                                                        ' both by its COM ActiveLayer name and by the
                                                        ' database's Clayer id.
                                                        If TORTERIOAcConn.AcadDocCOM.ActiveLayer.ToString.ToUpper = LayerTableRecord.Name.ToUpper Then
                                                        Else
                                                            LayerTableRecord.UpgradeOpen()
                                                            If acDoc.Database.Clayer = LayerTableRecord.ObjectId Then
                                                            Else
                                                                LayerTableRecord.IsFrozen = True
                                                            End If
                                                            refreshDwG = True
                                                        End If
                                                    End If

                                                Case AcActiveSpace.acPaperSpace
                                                    ' The active viewport is opened for write once, on
                                                    ' first need, and reused for all remaining layers.
                                                    If li_acftlie Is Nothing Then li_acftlie = TORTERIOAcTools.getObjectByObjectID(actTrans, acDoc.Editor.ActiveViewportId, OpenMode.ForWrite)

                                                    If li_acftlie.IsLayerFrozenInViewport(LayerID) AndAlso Val(l_kol1) = 1 Then
                                                        ' Thawing in a viewport would not show a globally
                                                        ' frozen layer, so the global freeze is cleared as
                                                        ' well.
                                                        If LayerTableRecord.IsFrozen Then
                                                            LayerTableRecord.UpgradeOpen()
                                                            LayerTableRecord.IsFrozen = False
                                                        End If
                                                        Dim ObjIDc As New ObjectIdCollection
                                                        ObjIDc.Add(LayerTableRecord.ObjectId)
                                                        ' The viewport methods take an enumerator of ids, so
                                                        ' the single layer id is wrapped in a collection.
                                                        li_acftlie.ThawLayersInViewport(ObjIDc.GetEnumerator)
                                                        refreshDwG = True
                                                    ElseIf li_acftlie.IsLayerFrozenInViewport(LayerID) = False AndAlso Val(l_kol1) = 0 Then
                                                        Dim ObjIDc As New ObjectIdCollection
                                                        ObjIDc.Add(LayerTableRecord.ObjectId)
                                                        li_acftlie.FreezeLayersInViewport(ObjIDc.GetEnumerator)
                                                        refreshDwG = True
                                                    End If
                                            End Select
                                        End If
                                    End If
                                Next
                        End Select

                    End If
                Next
            Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Im Papierbereich ist der Layerfilter nicht anwendbar", "TORTERIO.HMap.AppGlobal.HMapDraw_SetLayerFilter", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Attention, False, Nothing)
            End If

            ' Committing only when something changed ties the commit to the Regen below. Otherwise
            ' the transaction is disposed without a commit, and the drawing has no changes to
            ' lose.
            If refreshDwG Then actTrans.Commit()

        Catch ex As System.Exception
        Finally
            ' Any exception from the Try reaches an empty Catch and is dropped without a message;
            ' this cleanup still runs.
            If Not actTrans Is Nothing Then actTrans.Dispose()
            actTrans = Nothing
            If Not acDocLock Is Nothing Then acDocLock.Dispose()
            acDocLock = Nothing
            If refreshDwG Then acDoc.Editor.Regen()
            If Not acDoc Is Nothing Then acDoc = Nothing
            ' Focus and the command prompt are handed back to the drawing window after the grid is
            ' used.
            TORTERIOAcConn.AcSetFocus()
            TORTERIOAcConn.AcSendCommandPrompt()
        End Try

    End Sub

#End Region 'HMapDrawUI2

#End Region 'HMapLoad_Commands

End Class
