' Provides commands that edit profile objects and traffic objects in the current drawing, each as
' a public shared method that works on its own. Most methods use the same frame: get the document,
' lock it, start a transaction, do the work, commit when it succeeds, and in Finally dispose the
' transaction first and then the lock. The profile commands also switch
' AcadDocHandler.EnableEvents off while they edit and back on in Finally, even after an exception.
' A profile is found from a picked curve through HMapProfile.getProfileFromEnt, and its changes go
' back to the drawing through saveCacheData inside the open transaction.
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Partial Public Class AppGlobal

#Region "    old"

    ''' <summary>
    ''' Lets the user pick profiles one after another and, after a yes/no confirmation, converts
    ''' each into plain geometry with getCacheData and explodeProfile, so it can no longer be
    ''' updated. Each pick runs in its own transaction. The loop ends when selectSingleCurve returns
    ''' Nothing. An exception also leaves the loop without a message, and Finally still turns events
    ''' back on and releases the lock.
    ''' </summary>
    Public Shared Sub disableProfile()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument
            AcadDocHandler.EnableEvents = False

            Do
                ' Disposing the previous round's transaction here keeps its changes if it was
                ' committed and discards them if it was not, so a declined or failed profile
                ' leaves no partial edits behind.
                If trans IsNot Nothing Then trans.Dispose()
                trans = ddoc.Database.TransactionManager.StartTransaction
                Dim obj As DBObject = selectSingleCurve(trans, ddoc, vbCr & "Profil wählen: ", OpenMode.ForRead, False)

                If Not obj Is Nothing Then
                    Dim hmp As HMapObjects.HMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(trans, ddoc, obj)
                    If Not hmp Is Nothing Then
                        If MsgBox("Profil ist nach dieser Funktion nicht mehr aktualisierbar, sind Sie sicher?",
                                  MsgBoxStyle.YesNo, "HMap-Frage") = MsgBoxResult.Yes Then
                            ' The cached data must load before explodeProfile is tried, and the
                            ' commit happens only when explodeProfile reports success.
                            If hmp.getCacheData(trans, ddoc, True) Then
                                If hmp.explodeProfile(trans, ddoc) Then
                                    trans.Commit()
                                End If
                            Else
                                MessageAdd("Profil konnte nicht bearbeitet werden",
                                           "TORTERIO.HMap.AppGlobal.disableProfile")
                            End If
                        End If
                    Else
                        MessageAdd("gewähltes Objekt ist kein updatebares Profil",
                                   "TORTERIO.HMap.AppGlobal.disableProfile")
                    End If
                Else
                    ' A Nothing result from the selection is the only way out of the loop other
                    ' than an exception.
                    Exit Do
                End If
            Loop
        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then ddoc = Nothing
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Moves one profile by a displacement that the user gives with two points. A cancelled prompt
    ''' at either point leaves the transaction uncommitted, so the profile stays where it was.
    ''' </summary>
    Public Shared Sub moveProfile()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument
            AcadDocHandler.EnableEvents = False

            trans = ddoc.Database.TransactionManager.StartTransaction
            Dim obj As DBObject = selectSingleCurve(trans, ddoc, vbCrLf & "Profil wählen: ", OpenMode.ForRead, False)
            If Not obj Is Nothing Then
                Dim hmp As HMapObjects.HMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(trans, ddoc, obj)
                If Not hmp Is Nothing Then
                    Dim selResult1 As PromptPointResult = ddoc.Editor.GetPoint(vbCrLf & "von Punkt: ")
                    If selResult1.Status = PromptStatus.OK Then
                        Dim selResult2Options As New PromptPointOptions(vbCrLf & "nach Punkt: ")
                        selResult2Options.BasePoint = selResult1.Value
                        ' With a base point set, the editor draws a dashed rubber band from the
                        ' first point while the user chooses the second.
                        selResult2Options.UseBasePoint = True
                        selResult2Options.UseDashedLine = True
                        Dim selResult2 As PromptPointResult = ddoc.Editor.GetPoint(selResult2Options)
                        If selResult2.Status = PromptStatus.OK Then
                            ' The prompted points are converted to world coordinates before the
                            ' difference is taken, so the offset is measured in the same system as
                            ' InsPnt.
                            Dim p1 As Point3d = getWcsPoint(ddoc, selResult1.Value)
                            Dim p2 As Point3d = getWcsPoint(ddoc, selResult2.Value)
                            ' For example, picking from (10,5,0) to (12,8,0) adds the vector
                            ' (2,3,0) to the insertion point.
                            hmp.InsPnt = hmp.InsPnt + p2.GetAsVector - p1.GetAsVector

                            ' saveCacheData writes the changed profile within this transaction,
                            ' and the commit that follows makes the change permanent.
                            hmp.saveCacheData(trans, ddoc, True, True)
                            trans.Commit()
                            ' The stored selection in HMapSelection is cleared only on the
                            ' successful path, after the commit.
                            HMapSelection.PGSelectedObjects = Nothing
                        End If
                    End If
                Else
                    MessageAdd("gewähltes Objekt ist kein updatebares Profil",
                               "TORTERIO.HMap.AppGlobal.updateProfile")
                End If
            End If
        Catch ex As Exception
            MessageAdd("Unbekanter Fehler aufgetreten",
                       "TORTERIO.HMap.AppGlobal.moveProfile", ex)
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then ddoc = Nothing
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Collects profiles by repeated picking and writes their stations and heights to a
    ''' semicolon-separated text file. Picking stops when selectSingleCurve returns Nothing. Nothing
    ''' is written unless at least one profile was collected, a file name was chosen and, for an
    ''' existing file, overwriting was confirmed. The transaction is used only for reading and is
    ''' disposed without a commit.
    ''' </summary>
    Public Shared Sub exportProfileToAscii()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument
            AcadDocHandler.EnableEvents = False

            trans = ddoc.Database.TransactionManager.StartTransaction
            Dim coll As New Collection
            Dim obj As DBObject
            Dim oHMapProfile As HMapObjects.HMapProfile
            Do
                obj = selectSingleCurve(trans, ddoc, vbCrLf & "Profil wählen: ", OpenMode.ForRead, False)
                If Not obj Is Nothing Then
                    oHMapProfile = HMapObjects.HMapProfile.getProfileFromEnt(trans, ddoc, obj)
                    If Not oHMapProfile Is Nothing Then
                        ' The Collection is keyed by the profile Key, so a profile picked twice is
                        ' exported once. Without this check, Add would raise an error on the
                        ' repeated key. Output order follows the order of first picks.
                        If Not coll.Contains(oHMapProfile.Key) Then
                            coll.Add(oHMapProfile, oHMapProfile.Key)
                        End If
                    Else
                        ' A pick that is not a profile only prints a message, and picking
                        ' continues.
                        AcSendMessage(vbCr & "gewähltes Objekt ist kein Profil", True, False, True)
                    End If
                Else
                    Exit Do
                End If
            Loop

            If coll.Count > 0 Then
                Dim filename As String = ""

                ' Suggests the drawing path with its last four characters replaced by ".txt", so
                ' "plan.dwg" becomes "plan.txt". This relies on a four-character extension such as
                ' ".dwg".
                HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.FileName = Left(ddoc.Database.Filename, ddoc.Database.Filename.Length - 4) & ".txt"
                If HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.ShowDialog() = DialogResult.OK AndAlso
                   HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.FileName <> "" Then
                    filename = HMapLoad.HMapMainUI.FDLG_ProfileExport_Select.FileName
                End If

                ' An empty file name, for example after the dialog was cancelled, ends the command
                ' without writing anything.
                If Not filename = "" Then
                    Dim ok As Boolean = True
                    If My.Computer.FileSystem.FileExists(filename) Then
                        ok = (MsgBox("Datei existiert bereits, überschreiben?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
                    End If
                    If ok Then
                        Dim txt As String = ""
                        txt &= "################################################################" & vbCrLf
                        txt &= "# Profilausgabe in Ascii-Datei" & vbCrLf
                        ' The major and minor version numbers of the running assembly are each
                        ' padded to two digits in the header.
                        txt &= "# HMapNET Version " & Format(My.Application.Info.Version.Major, "00") & "." & Format(My.Application.Info.Version.Minor, "00") & vbCrLf
                        txt &= "################################################################" & vbCrLf

                        ' Each profile produces a blank line, then its label text, then one
                        ' "station;height" line for each point in Stations.
                        For Each p As HMapObjects.HMapProfile In coll
                            txt &= vbCrLf
                            ' A user setting decides whether the two label texts go on separate
                            ' lines or are joined by ";" on a single line.
                            If My.Settings.HMapPro_AsciiExportOpt_BezAs2Lines Then
                                txt &= p.BlRefTEXT1 & vbCrLf
                                txt &= p.BlRefTEXT2 & vbCrLf
                            Else
                                txt &= p.BlRefTEXT1 & ";" & p.BlRefTEXT2 & vbCrLf
                            End If

                            For Each pkt As HMapObjects.HMapProfile.HMapProfilePoint In p.Stations.Values
                                ' The station is the point's Dist0 plus the profile's
                                ' StationBaseOffset, with three decimals. Replacing the comma
                                ' keeps a decimal point under any culture: Dist0 12.5 with offset
                                ' 100 gives "112.500" even where Format yields "112,500". This
                                ' also keeps ";" as the only separator.
                                txt &= Format(pkt.Dist0 + p.StationBaseOffset, "0.000").Replace(",", ".")
                                txt &= ";"
                                txt &= Format(pkt.Height, "0.000").Replace(",", ".")
                                txt &= vbCrLf
                            Next
                        Next

                        ' The existing file is deleted and then written fresh with append set to
                        ' False, so the new export fully replaces the old content.
                        If My.Computer.FileSystem.FileExists(filename) Then
                            My.Computer.FileSystem.DeleteFile(filename)
                        End If
                        My.Computer.FileSystem.WriteAllText(filename, txt, False)
                    End If

                End If
            End If

        Catch ex As Exception
            MessageAdd("Unbekanter Fehler aufgetreten",
                       "TORTERIO.HMap.AppGlobal.exportProfileToAscii", ex)
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then ddoc = Nothing
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user add and remove manual points on one profile until the prompt ends with a
    ''' status other than OK or a keyword. The profile is found in a short first transaction that is
    ''' disposed at once, and the same HMapProfile object is then used in the later step
    ''' transactions. Typing a keyword switches between adding, which uses a point prompt, and
    ''' removing, which uses an entity prompt. Each change is saved with saveCacheData.
    ''' </summary>
    Public Shared Sub addManualProfilePoints()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument
            AcadDocHandler.EnableEvents = False

            trans = ddoc.Database.TransactionManager.StartTransaction
            Dim obj As DBObject = selectSingleCurve(trans, ddoc, vbCrLf & "Profil wählen: ", OpenMode.ForRead, False)
            Dim profile As HMapObjects.HMapProfile = Nothing
            If Not obj Is Nothing Then
                profile = HMapObjects.HMapProfile.getProfileFromEnt(trans, ddoc, obj)
                If profile Is Nothing Then
                    MessageAdd("gewähltes Objekt ist kein updatebares Profil",
                               "TORTERIO.HMap.AppGlobal.updateProfile")
                End If

            End If
            ' The lookup transaction only read objects, so it is disposed without a commit before
            ' the interactive loop begins.
            If Not trans Is Nothing Then
                trans.Dispose()
                trans = Nothing
            End If

            If profile IsNot Nothing Then
                Dim cont As Boolean = True
                Dim addPointManual As Boolean = True
                Do While cont

                    ' Each prompt step runs in its own transaction, which is committed at the end
                    ' of the step.
                    trans = ddoc.Database.TransactionManager.StartTransaction
                    If addPointManual Then
                        Dim options As New PromptPointOptions(vbCrLf & "Punkt hinzufuegen: ")
                        options.Keywords.Add("Entfernen")
                        options.AppendKeywordsToMessage = True

                        Dim ptResult As PromptPointResult = ddoc.Editor.GetPoint(options)
                        ' The keyword only switches to remove mode, and this step changes nothing.
                        If ptResult.Status = PromptStatus.Keyword Then
                            addPointManual = False
                        ElseIf ptResult.Status = PromptStatus.OK Then
                            ' The picked point is converted to world coordinates before it is
                            ' added, as in moveProfile.
                            Dim point As Point3d = getWcsPoint(ddoc, ptResult.Value)
                            profile.ManualPointAdd(trans, ddoc, point)
                            profile.saveCacheData(trans, ddoc, False, True)
                        Else
                            ' Any other status, such as a cancel, ends the loop once this step's
                            ' transaction has been handled.
                            cont = False
                        End If
                    Else
                        ' Removal uses an entity prompt, so the user must hit an object, and the
                        ' pick location comes from PickedPoint.
                        Dim options As New PromptEntityOptions("Punkt entfernen: ")
                        options.Keywords.Add("Hinzufügen")
                        options.AppendKeywordsToMessage = True

                        Dim entResult As PromptEntityResult = ddoc.Editor.GetEntity(options)
                        If entResult.Status = PromptStatus.Keyword Then
                            addPointManual = True
                        ElseIf entResult.Status = PromptStatus.OK Then
                            Dim ent As ObjectId = entResult.ObjectId
                            Dim pt As Point3d = entResult.PickedPoint
                            ' ManualPointRemove receives the picked location, not the selected
                            ' entity.
                            profile.ManualPointRemove(pt)
                            profile.saveCacheData(trans, ddoc, False, True)
                        Else
                            cont = False
                        End If
                    End If

                    ' A step that only switched mode or ended the loop also commits, but its
                    ' transaction holds no changes.
                    If Not trans Is Nothing Then
                        trans.Commit()
                        trans.Dispose()
                        trans = Nothing
                    End If
                Loop
            End If
        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then ddoc = Nothing
            AcadDocHandler.EnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Makes every attribute of the listed blocks visible. It covers both placed block references,
    ''' found through a selection set, and the attribute definitions inside the matching block table
    ''' records. It uses the active document directly and leaves AcadDocHandler.EnableEvents
    ''' unchanged. All edits happen in one transaction that is committed at the end, and an
    ''' exception is reported through MessageAdd before disposal discards the work.
    ''' </summary>
    Public Shared Sub HMapDkmAttVisible()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
            docLock = ddoc.LockDocument
            trans = ddoc.TransactionManager.StartTransaction

            ' This comma-separated name list filters the selection and, after it is wrapped in
            ' commas further down, is used for name matching in the block table.
            Dim blname As String = "FIG003,FIG011,FIG012,FIG013,FIG014,FIG017,FIG018,FIG020,FIG024,FIG025,FIG026,FIG027,FIG130,FIG154,FIG155,FIG220,FIG224,FIG225,FIG124"

            Dim ed As Editor = ddoc.Editor
            Dim slset As SelectionSet = getSelectionSet_ByBlockNames(ed, blname, "*", True, False, "")
            If Not slset Is Nothing AndAlso slset.GetObjectIds.Length > 0 Then
                For Each id As ObjectId In slset.GetObjectIds
                    Dim br As BlockReference
                    If id.IsValid AndAlso Not id.IsErased Then
                        br = getObjectByObjectID(trans, id, OpenMode.ForRead)
                        If br IsNot Nothing Then
                            If br.AttributeCollection IsNot Nothing AndAlso br.AttributeCollection.Count > 0 Then
                                Dim attId As ObjectId
                                For Each attId In br.AttributeCollection
                                    If attId.IsValid AndAlso Not attId.IsErased Then
                                        Dim ar As AttributeReference = getObjectByObjectID(trans, attId, OpenMode.ForRead)
                                        ' Each attribute is opened for read and upgraded to write
                                        ' only when it needs a change. Both flags are checked
                                        ' because either one can hide the attribute.
                                        If Not ar Is Nothing AndAlso (ar.Invisible OrElse Not ar.Visible) Then
                                            ar.UpgradeOpen()
                                            If ar.Invisible Then ar.Invisible = False
                                            If Not ar.Visible Then ar.Visible = True
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Else
            End If

            ' Wrapping the list in commas makes Contains match whole names only. ",FIG011," is
            ' found, but a block named FIG01 gives ",FIG01,", which does not occur in the string.
            blname = "," & blname & ","

            Dim conex_blocktable As BlockTable = getObjectByObjectID(trans, ddoc.Database.BlockTableId, OpenMode.ForRead)
            If Not conex_blocktable Is Nothing Then
                For Each id As ObjectId In conex_blocktable
                    If id.IsValid AndAlso Not id.IsErased Then
                        Dim conex_blocktablerec As BlockTableRecord = getObjectByObjectID(trans, id, OpenMode.ForRead)
                        ' The record name is uppercased, so block names match the upper-case list
                        ' regardless of their case.
                        If blname.Contains("," & conex_blocktablerec.Name.ToUpper & ",") Then
                            For Each blid As ObjectId In conex_blocktablerec
                                If blid.IsValid AndAlso Not blid.IsErased Then
                                    ' Checking the DXF name first means only attribute definitions
                                    ' are opened, and all other entities in the block are skipped.
                                    If blid.ObjectClass.DxfName = "ATTDEF" Then
                                        Dim conex_attdef As AttributeDefinition = getObjectByObjectID(trans, blid, OpenMode.ForRead)
                                        If conex_attdef.Invisible OrElse Not conex_attdef.Visible Then
                                            conex_attdef.UpgradeOpen()
                                            If conex_attdef.Invisible Then conex_attdef.Invisible = False
                                            If Not conex_attdef.Visible Then conex_attdef.Visible = True
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            Else
                ' Without a block table, only the definition pass is skipped. The changes to
                ' placed references are still committed below.
                MessageAdd("Fehler bei Abfrage der 'Blocktable' aufgetreten",
                           "TORTERIO.HMap.HMapLoad.HMapCommands.HMapDkmAttVisible")
            End If


            ' The commit is reached only when no exception occurred earlier in the method.
            trans.Commit()
        Catch ex As Exception
            ' This command reports the exception.
            MessageAdd("Unbekanter Fehler aufgetreten",
                       "TORTERIO.HMap.HMapLoad.HMapCommands.HMapDkmAttVisible", ex)
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
        End Try
    End Sub

#End Region


#Region "TORTERIO_RegUpdate"
    '20180516
    Public Shared Sub addVerkehrObj_Linie()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument

            trans = ddoc.Database.TransactionManager.StartTransaction
            ' createObjMultiple does all its work in this transaction. The commit happens only
            ' when it returns True, and otherwise the disposal in Finally discards any partial
            ' work.
            If HMapObjects.HMapVerkLinie.createObjMultiple(trans, ddoc) Then
                trans.Commit()
            End If
        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then
                ddoc = Nothing
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Creates one traffic area with HMapVerkFlaeche.createObj and commits only when that call
    ''' returns an object. A Nothing result or an exception leaves the transaction to be disposed
    ''' without a commit. Unlike the profile commands, these creation commands do not switch events
    ''' off.
    ''' </summary>
    Public Shared Sub addVerkehrObj_Flaeche()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument

            trans = ddoc.Database.TransactionManager.StartTransaction
            Dim verkF As HMapObjects.HMapVerkFlaeche = HMapObjects.HMapVerkFlaeche.createObj(trans, ddoc)
            If Not verkF Is Nothing Then
                trans.Commit()
            End If
        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then
                ddoc = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Creates one traffic point of type Befestigung with HMapVerkPunkt.createObj and commits only
    ''' when an object comes back.
    ''' </summary>
    Public Shared Sub addVerkehrObj_Befestigung()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument

            trans = ddoc.Database.TransactionManager.StartTransaction

            Dim verkP As HMapObjects.HMapVerkPunkt = HMapObjects.HMapVerkPunkt.createObj(trans, ddoc,
                                                                                         HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Befestigung)
            If verkP IsNot Nothing Then
                trans.Commit()
            End If

        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then
                ddoc = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Creates one traffic point of type Betrachtung with HMapVerkPunkt.createObj and commits only
    ''' when an object comes back.
    ''' </summary>
    Public Shared Sub addVerkehrObj_Betrachtung()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument

            trans = ddoc.Database.TransactionManager.StartTransaction

            Dim verkP As HMapObjects.HMapVerkPunkt = HMapObjects.HMapVerkPunkt.createObj(trans, ddoc,
                                                                                         HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.Betrachtung)
            If verkP IsNot Nothing Then
                trans.Commit()
            End If

        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then
                ddoc = Nothing
            End If
        End Try
    End Sub

    '20180516
    Public Shared Sub addVerkehrObj_BodenText()
        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument

            trans = ddoc.Database.TransactionManager.StartTransaction

            ' The same commit rule applies here with the point type BodenMarkText.
            Dim verkP As HMapObjects.HMapVerkPunkt = HMapObjects.HMapVerkPunkt.createObj(trans, ddoc,
                                                                                         HMapObjects.HMapVerkPunkt.HMapVerkehrPointType.BodenMarkText)
            If verkP IsNot Nothing Then
                trans.Commit()
            End If

        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then
                ddoc = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Creates a direction arrow with HMapVerkFlaeche.createObj_Richtungspfeil, and its Boolean
    ''' result decides whether the transaction is committed.
    ''' </summary>
    Public Shared Sub addVerkehrObj_Richtungspfeil()

        Dim ddoc As Document = Nothing
        Dim docLock As DocumentLock = Nothing
        Dim trans As Transaction = Nothing

        Try
            ddoc = AcadDocHandler.AcadDoc
            docLock = ddoc.LockDocument

            trans = ddoc.Database.TransactionManager.StartTransaction
            Dim retVal As Boolean = HMapObjects.HMapVerkFlaeche.createObj_Richtungspfeil(trans, ddoc)
            If retVal Then
                trans.Commit()
            End If
        Catch ex As Exception
        Finally
            If trans IsNot Nothing Then
                trans.Dispose()
                trans = Nothing
            End If
            If docLock IsNot Nothing Then
                docLock.Dispose()
                docLock = Nothing
            End If
            If ddoc IsNot Nothing Then
                ddoc = Nothing
            End If
        End Try
    End Sub


#End Region


End Class
