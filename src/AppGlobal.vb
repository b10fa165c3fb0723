' Holds the shared state of the HMap add-in and wraps each HMap command in a fixed begin/end
' sequence against the active BricsCAD drawing. A command name is stored by
' HMapCommandStartFromInternal and later invoked by name on the registered instance by
' HMapCommandStartFromCommandLine. Every command run sits between HMapCommandBeforeStart and
' HMapCommandAfterEnd, which share the saved layer, OSMODE, undo-mark flag and message baseline.
' Changes of the document handler, the selection and the annotation-scale system variables are
' mirrored into the main user control. The drawing scale is read and written through the handler's
' HMap drawing properties.
Imports Bricscad.ApplicationServices
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcConn
Imports TORTERIO.TORTERIOTools.TORTERIOString

Imports BrxMgd = Bricscad.Runtime
Imports TD_Mgd = Teigha.Runtime

Partial Public Class AppGlobal


    ''' <summary>
    ''' aktive HMap-Mainform-Control für Rücksetzaktionen nach einem Fehler auf der COMMAND-Ebene
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared pHMapMainUI As UC_HMapMainUI

    ''' <summary>
    ''' Appl-Start / Einsprung und -Ende / Auflösung merken
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared pAppGlobal As AppGlobal

    ''' <summary>
    ''' Never read or assigned in this file.
    ''' </summary>
    Private Shared pHMapForm_ScaleListEdit As F_HMapScaleListEdit
    ''' <summary>
    ''' Message ID recorded at a successful command start; HMapCommandAfterEnd shows the messages
    ''' only when the latest ID has grown past it.
    ''' </summary>
    Private Shared pLastErrID As Long

    Friend pZuweisenVerkehr_VerweisLinieDraw_Selectmanually As Boolean = True

    ''' <summary>
    ''' Drawing scale cache, 1000 until getDwgScale or setDwgScale updates it.
    ''' </summary>
    Public Shared HMapDWGMassstab As Double = 1000
    ''' <summary>
    ''' Passed to getDwgHMapProperties together with the scale; this file never reads it afterwards.
    ''' </summary>
    Private Shared pHMapDWGUser As String = ""
    ''' <summary>
    ''' Method name invoked by CallByName in HMapCommandStartFromCommandLine; empty means no command
    ''' can start in command mode.
    ''' </summary>
    Private Shared pHMapLastCommand As String = ""
    ''' <summary>
    ''' Layer and OSMODE captured by HMapCommandBeforeStart and restored by HMapCommandAfterEnd.
    ''' </summary>
    Private Shared pAcadSave_CurrentLayer As String = ""
    Private Shared pAcadSave_Osnap As Integer = 0
    ''' <summary>
    ''' True while an undo mark opened by HMapCommandBeforeStart is still open; whoever closes the
    ''' mark resets it.
    ''' </summary>
    Private Shared pAcadSave_UndoSet As Boolean = False
    Private Shared pLastTeilungNr As Integer = 1

    ''' <summary>
    ''' Registers the instance in pAppGlobal, the object on which stored command names are invoked.
    ''' </summary>
    Public Sub New()
        F_HMapScaleListEdit.initFormObj(True)
        pAppGlobal = Me
    End Sub

    ''' <summary>
    ''' Releases the shared symbol collections and the handler so that a later start rebuilds them.
    ''' </summary>
    Public Sub myFinalize()
        pAppGlobal = Nothing
        If HMapSymbols.HMapBlockInfos IsNot Nothing Then HMapSymbols.HMapBlockInfos.Clear() : HMapSymbols.HMapBlockInfos = Nothing
        If HMapSymbols.HMapBlockProperties IsNot Nothing Then HMapSymbols.HMapBlockProperties.Clear() : HMapSymbols.HMapBlockProperties = Nothing
        If HMapSymbols.HMapBlockGroups IsNot Nothing Then HMapSymbols.HMapBlockGroups.Clear() : HMapSymbols.HMapBlockGroups = Nothing
        ' The traffic block collection is finalized only when that module is installed and the
        ' collection exists.
        If HMapVerkDB.HMapVerkConfig.IsInstalled() Then
            If HMapVerkDB.HMapVerkConfig.VerkBlockColl() IsNot Nothing Then HMapVerkDB.HMapVerkConfig.VerkBlockCollFinalize()
        End If
        F_HMapScaleListEdit.myFinalize()
        ' Assigning through the property, not the field, makes the setter call myFinalize on the
        ' current handler before dropping it.
        AcadDocHandler = Nothing
        pHMapMainUI = Nothing
    End Sub

    ''' <summary>
    ''' Expands a placeholder prefix into the configured applications path.
    ''' </summary>
    Public Shared Function HMapDirName(DirName As String) As String
        ' The prefix test is case-insensitive. Mid is 1-based: starting at Length + 1 of
        ' "<TORTERIOAcadAppsBase>" (22 characters) keeps everything after a prefix of that
        ' length, Length + 2 also drops the character following it, since the settings path
        ' already ends with "\". Other paths are returned unchanged.
        If DirName.ToUpper.StartsWith("<TORTERIOAcadAppsPath>".ToUpper) Then
            ' The Else branch keeps one more character, so the result gets exactly one separator
            ' either way.
            If My.Settings.TORTERIOAcadAppsPath.EndsWith("\") Then
                Return My.Settings.TORTERIOAcadAppsPath & Mid(DirName, "<TORTERIOAcadAppsBase>".Length + 2)
            Else
                Return My.Settings.TORTERIOAcadAppsPath & Mid(DirName, "<TORTERIOAcadAppsBase>".Length + 1)
            End If
        Else
            ' Paths without the prefix, including relative ones, pass through untouched.
            Return DirName
        End If
    End Function

    ''' <summary>
    ''' File names follow the same prefix rule as directories.
    ''' </summary>
    Public Shared Function HMapFileName(FileName As String) As String
        Return HMapDirName(FileName)
    End Function

#Region "AcadDoc photography Latest Update Command from AutoCAD"


    ''' <summary>
    ''' Startet einen übergebenen HMap_Befehl aus HMap-internen-Funktionen (s. DataTrans)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Aufrufeinbindung für BricsCAD-Commandline-Start in Standard-Module dieser Komponente (keine weiteren Aktionen möglich)</remarks>
    Public Shared Function HMapCommandStartFromInternal(HMapFunctionName As String) As Boolean
        ' The handler is checked before its document, so a missing handler reports first and
        ' AcadDoc is never read through Nothing.
        Dim ret As Boolean = False
        If pAcadDocHandler Is Nothing Then
            MsgBox("HMap-AutoCAD Handler nicht initialisiert")
        ElseIf AcadDocHandler.AcadDoc Is Nothing Then
            MsgBox("HMap-AutoCAD Handler nicht initialisiert (AcadDoc)")
        Else
            ' Queuing is allowed only while the editor is idle; otherwise the command would be
            ' mixed into the running one.
            If AcadDocHandler.AcadDocED.IsQuiescent Then
                If HMapFunctionName IsNot Nothing AndAlso HMapFunctionName.Length > 0 Then
                    ' The name is kept for HMapCommandStartFromCommandLine, which invokes it by
                    ' name on the registered instance.
                    pHMapLastCommand = HMapFunctionName
                    ' Queues "HMapCommand" plus a carriage return on the current document,
                    ' activating it and without echo; the call returns before the command runs.
                    AcadDocEditor_Current.Document.SendStringToExecute("HMapCommand" & vbCr, True, True, False)
                    ret = True
                Else
                    MessageAdd($"Kein gültiger Befehl '{HMapFunctionName}'", "TORTERIO.HMap.AppGlobal.HMapCommandStart", Nothing, MsgTypes.AllMessages, False, Nothing)
                End If
            Else
                MsgBox("AutoCAD-Befehl ist aktiv")
            End If
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Testet ob ein HMap-Befehl aus dem Button startet werden kann
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Aufrufeinbindung für BricsCAD-GUI-Start in Standard-Module dieser Komponente (keine weiteren Aktionen möglich)</remarks>
    Public Shared Function HMapCommandCanStart() As Boolean
        ' Same checks as HMapCommandStartFromInternal, but nothing is queued or stored.
        Dim ret As Boolean = False
        If pAcadDocHandler Is Nothing Then
            MsgBox("HMap-AutoCAD Handler nicht initialisiert")
        ElseIf AcadDocHandler.AcadDoc Is Nothing Then
            MsgBox("HMap-AutoCAD Handler nicht initialisiert (AcadDoc)")
        Else
            If AcadDocHandler.AcadDocED.IsQuiescent Then
                ret = True
            Else
                MsgBox("AutoCAD-Befehl ist aktiv")
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Startet einen HMap_Befehl aus der BricsCAD-Commandline (über Lisp-Bricscad-Commandline) mit dem Standard HMap-Action-Handling
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Aufrufeinbindung für BricsCAD-Commandline-Start in Standard-Module dieser Komponente (keine weiteren Aktionen möglich)</remarks>
    Public Shared Function HMapCommandStartFromCommandLine() As Boolean
        Dim ret As Boolean
        Dim bLast As Long = MessagesLastID(MsgTypes.AllMessages)

        ' In command mode the start also requires a stored command name and HMapCommand or
        ' AutografCommand in progress.
        If HMapCommandBeforeStart(False) Then
            Try
                ' CallByName needs pHMapLastCommand to name a method of AppGlobal that takes no
                ' arguments; an unknown name throws and is reported below.
                CallByName(pAppGlobal, pHMapLastCommand, CallType.Method, Nothing)
            Catch ex As Exception
                MessageAdd2("Befehlsaufruf fehlgeschlagen", ex, MsgTypes.AllMessages, False, Nothing)
            Finally
                ' Runs whether the call succeeded or threw, so layer, OSMODE and the undo mark are
                ' always restored after a started command.
                HMapCommandAfterEnd()
            End Try
        ElseIf pAcadSave_UndoSet Then
            AcadDocHandler.AcadDocCOM.EndUndoMark() : pAcadSave_UndoSet = False
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Ausgangsbedingungen vor Commands (Befehl, etc.) prüfen und im Fehlerfall einiges zum Abfangen des Fehlers
    ''' </summary>
    ''' <param name="NoCommand"></param>
    ''' <returns>true fortfahren / false keine korrekten Ausgangsbedingungen</returns>
    ''' <remarks></remarks>
    Public Shared Function HMapCommandBeforeStart(Optional NoCommand As Boolean = False) As Boolean
        ' Returns True only when all checks pass; on False, callers inspect pAcadSave_UndoSet to
        ' close a mark that was opened anyway.
        Dim boRet As Boolean = True
        pAcadSave_UndoSet = False
        Try
            ' A missing document only sets the flag; the undo mark is still attempted on the next
            ' line, and an exception there ends in the Catch.
            If boRet AndAlso AcadDocHandler.AcadDoc Is Nothing Then boRet = False
            ' The mark is opened before the checks, so a failed check leaves it open for the
            ' caller to close.
            AcadDocHandler.AcadDocCOM.StartUndoMark()
            pAcadSave_UndoSet = True
            If boRet AndAlso Not NoCommand AndAlso (pHMapLastCommand Is Nothing OrElse pHMapLastCommand.Length = 0) Then boRet = False
            ' In command mode the editor must be busy with HMapCommand itself, the command
            ' queued by HMapCommandStartFromInternal, or with AutografCommand, which calls it; an
            ' idle editor or any other command in progress stops the start.
            If boRet AndAlso Not NoCommand AndAlso (AcadDocHandler.AcadDocED.IsQuiescent OrElse (AcadDocHandler.AcadDoc.CommandInProgress.ToUpper <> "HMapCommand".ToUpper AndAlso AcadDocHandler.AcadDoc.CommandInProgress.ToUpper <> "AutografCommand".ToUpper)) Then boRet = False
            ' The layer and OSMODE snapshot and the message baseline are taken only when the start
            ' succeeds, so AfterEnd restores the values from the last successful start.
            If boRet = True Then
                pAcadSave_CurrentLayer = AcadDocHandler.AcadDocCOM.ActiveLayer.Name
                pAcadSave_Osnap = CInt(AcadDocHandler.AcadDocCOM.GetVariable("OSMODE"))

                TORTERIOAcConn.AcSetFocus()
                ' E.g. baseline 12: if messages 13 and 14 arrive during the command, AfterEnd
                ' calls MessagesShow with 12.
                pLastErrID = MessagesLastID(MsgTypes.AllMessages)
            End If

        Catch ex As Exception
            MessageAdd("Fehler von Command-Start", "TORTERIO.HMap.AppGlobal.HMapCommandBeforeStart", ex, MsgTypes.AllMessages, False, Nothing)
            boRet = False
        End Try
        Return boRet
    End Function
    ''' <summary>
    ''' Ausgangsbedingungen nach Commands (Befehl, etc.) setzen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function HMapCommandAfterEnd() As Boolean
        ' Returns False when restoring layer or OSMODE throws; the undo mark is closed regardless.
        Dim boRet As Boolean = True
        Try
            Try
                ' The layer is looked up again by its saved name; a layer deleted during the
                ' command makes Item throw, which is logged.
                If AcadDocHandler.AcadDocCOM.ActiveLayer.Name <> pAcadSave_CurrentLayer Then
                    AcadDocHandler.AcadDocCOM.ActiveLayer = AcadDocHandler.AcadDocCOM.Layers.Item(pAcadSave_CurrentLayer)  ' 'CLAYER' Systemvariable beeinflusst
                End If
                ' OSMODE is written only when it differs, avoiding a needless system variable
                ' change.
                If CInt(AcadDocHandler.AcadDocCOM.GetVariable("OSMODE")) <> pAcadSave_Osnap Then AcadDocHandler.AcadDocCOM.SetVariable("OSMODE", pAcadSave_Osnap)
                TORTERIOAcConn.AcSetFocus()
            Catch ex As Exception
                MessageAdd("Fehler von Command-End", "TORTERIO.HMap.AppGlobal.HMapCommandAfterEnd", ex, MsgTypes.AllMessages, False, Nothing)
                boRet = False
            End Try
        Finally
            ' Closing the mark in Finally keeps every command inside one undo step even when the
            ' restore fails.
            If pAcadSave_UndoSet Then AcadDocHandler.AcadDocCOM.EndUndoMark() : pAcadSave_UndoSet = False
        End Try

        ' Only messages added since the successful start are shown.
        If MessagesLastID(MsgTypes.AllMessages) > pLastErrID Then
            MessagesShow(pLastErrID, MsgTypes.AllMessages, Nothing, False, False)
        End If
        Return boRet
    End Function
    ''' <summary>
    ''' Startet einen HMapupdate-Befehl aus der BricsCAD-Commandline (über Lisp-Bricscad-Commandline) mit Zusatzfunktionen wie Befehlsverlängerung und andere Dialogabschaltung falls sinnvol.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Aufrufeinbindung für BricsCAD-Commandline-Start in Standard-Module dieser Komponente (keine weiteren Aktionen möglich)</remarks>
    Public Shared Function HMapUpdateStartFromCommandLine() As Boolean
        Dim ret As Boolean
        Dim bLast As Long = MessagesLastID(MsgTypes.AllMessages)

        ' NoCommand is True, so no stored command name and no running HMapCommand are needed; the
        ' editor must instead be idle below.
        If HMapCommandBeforeStart(True) Then
            Try
                If pAcadDocHandler Is Nothing Then
                    MsgBox("HMap-AutoCAD Handler nicht initialisiert")
                ElseIf AcadDocHandler.AcadDoc Is Nothing Then
                    MsgBox("HMap-AutoCAD Handler nicht initialisiert (AcadDoc)")
                Else
                    If AcadDocHandler.AcadDocED.IsQuiescent Then
                        ' Writes the properties of the category shown in the main control's combo
                        ' box; that path runs its own BeforeStart/AfterEnd pair inside this one.
                        saveAcadSelectionProperties()
                    Else
                        MsgBox("AutoCAD-Befehl ist aktiv")
                    End If
                End If

            Catch ex As Exception
                MessageAdd("Befehlsaufruf fehlgeschlagen", "TORTERIO.HMap.AppGlobal.HMapUpdateStartFromCommandLine", ex, MsgTypes.AllMessages, False, Nothing)
            Finally
                HMapCommandAfterEnd()
            End Try
        ElseIf pAcadSave_UndoSet Then
            AcadDocHandler.AcadDocCOM.EndUndoMark() : pAcadSave_UndoSet = False
        End If
        Return ret
    End Function

#End Region

#Region "HMapMainUI"
    ''' <summary>
    ''' Aktive HMap Maindialog-usercontrol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property HMapMainUI() As UC_HMapMainUI
        Get
            Return pHMapMainUI
        End Get
        Set(value As UC_HMapMainUI)
            pHMapMainUI = value
        End Set
    End Property
#End Region

#Region "AcadDocHandler"
    ''' <summary>
    ''' WithEvents lets pAcadDocHandler_AcadDocChanged react to the handler's AcadDocChanged event.
    ''' </summary>
    Private Shared WithEvents pAcadDocHandler As AcadDocHandler

    Public Shared Property AcadDocHandler() As AcadDocHandler
        Get
            Return pAcadDocHandler
        End Get
        Set(value As AcadDocHandler)
            ' Only the handler being replaced by Nothing is finalized; swapping in another handler
            ' does not finalize the old one.
            If value Is Nothing AndAlso pAcadDocHandler IsNot Nothing Then
                pAcadDocHandler.myFinalize()
            End If
            pAcadDocHandler = value
            ' start function 
            If value IsNot Nothing Then pAcadDocHandler_AcadDocChanged()
        End Set
    End Property


    ''' <summary>
    ''' Runs on every document change and once whenever a non-empty handler is assigned.
    ''' </summary>
    Private Shared Sub pAcadDocHandler_AcadDocChanged() Handles pAcadDocHandler.AcadDocChanged

        ' The main control is disabled while no drawing is active, so its commands cannot target a
        ' missing document.
        If AcadDocHandler.AcadDoc Is Nothing Then
            pHMapMainUI.Enabled = False
        Else
            pHMapMainUI.Enabled = True
            Dim dDwgScale As Double = getDwgScale()

            ' The combo is refilled before the search so its items match the current scale list.
            UC_HMapMainUI.setScaleComboContent(HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab)
            Dim scaleCB As Boolean = False
            ' Items are compared by their leading numeric value; e.g. scale 500 selects an item
            ' whose text starts with 500.
            For i As Integer = 0 To HMapMainUI.COMB_DWGProperties_MassStab.Items.Count - 1
                If Val(HMapMainUI.COMB_DWGProperties_MassStab.Items(i).ToString) = dDwgScale Then
                    HMapMainUI.COMB_DWGProperties_MassStab.SelectedItem = HMapMainUI.COMB_DWGProperties_MassStab.Items(i)
                    scaleCB = True
                    Exit For
                End If
            Next
            ' With no match, a positive scale such as 250 is shown as free text "250"; zero or a
            ' negative scale clears the combo.
            If scaleCB = False Then
                If dDwgScale > 0 Then
                    HMapMainUI.COMB_DWGProperties_MassStab.Text = dDwgScale.ToString
                Else
                    HMapMainUI.COMB_DWGProperties_MassStab.SelectedItem = Nothing
                    HMapMainUI.COMB_DWGProperties_MassStab.Text = ""
                End If
            End If
        End If
        ' The property grid selection is emptied so no objects from the previous drawing stay
        ' shown.
        HMapSelection.PGSelectedObjects = Nothing
    End Sub

#End Region

#Region "DWG Properties dealing"


    ''' <summary>
    ''' Passes the scale field, user, active annotation scale names and scaling flag to the handler,
    ''' then returns the scale field as it stands afterwards.
    ''' </summary>
    Public Shared Function getDwgScale() As Double
        AcadDocHandler.getDwgHMapProperties(HMapDWGMassstab, pHMapDWGUser, F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)
        Return HMapDWGMassstab
    End Function

    ''' <summary>
    ''' Performs the same property read as getDwgScale but returns the active annotation scale
    ''' names.
    ''' </summary>
    Public Shared Function getHMapAnnoScaleNamesActive() As String()
        AcadDocHandler.getDwgHMapProperties(HMapDWGMassstab, pHMapDWGUser, F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)
        Return F_HMapScaleListEdit.HMapAnnoScaleNamesActive
    End Function

    ''' <summary>
    ''' Writes the cached scale with the current Windows user name and the given scale names; any
    ''' exception yields False.
    ''' </summary>
    Public Shared Function setDwgScale(activeHMapAnnoScaleNames() As String, HMapAnnoScalesEnabled As Boolean) As Boolean
        Dim boRet As Boolean = True
        Try
            AcadDocHandler.setDwgHMapProperties(HMapDWGMassstab, Environment.UserName, activeHMapAnnoScaleNames, HMapAnnoScalesEnabled)
        Catch ex As Exception
            boRet = False
        End Try

        Return boRet
    End Function

    ''' <summary>
    ''' Writes the drawing properties first; if that throws, the cached scale stays unchanged and
    ''' False is returned.
    ''' </summary>
    Public Shared Function setDwgScale(HMapDwgScale As Double) As Boolean
        Dim boRet As Boolean = True
        Try
            AcadDocHandler.setDwgHMapProperties(HMapDwgScale, Environment.UserName, F_HMapScaleListEdit.HMapAnnoScaleNamesActive, F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive)

            ' The annotation scale is set only when DGMFunctionsEnabled returns False.
            If DGMFunctionsEnabled() Then
            Else
                Dim pDocLock As DocumentLock = Nothing
                Try
                    ' The document is locked for the database change and unlocked in Finally;
                    ' errors in this block are swallowed, so the cache update still happens.
                    pDocLock = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument.LockDocument
                    ' The scale is passed as text, e.g. 500 becomes "500".
                    F_HMapScaleListEdit.setCurrentAnnoScale(AcadDocHandler.AcadDocDB, HMapDwgScale.ToString)
                Catch ex As Exception
                Finally
                    If pDocLock IsNot Nothing Then pDocLock.Dispose() : pDocLock = Nothing
                End Try
            End If

            ' The cache takes the new value only after the properties were written.
            HMapDWGMassstab = HMapDwgScale
            setVlxSettings(HMapDwgScale)
        Catch ex As Exception
            boRet = False
        End Try

        Return boRet
    End Function

    ''' <summary>
    ''' Return alway true
    ''' </summary>
    ''' <param name="NewDwgScale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function setVlxSettings(NewDwgScale As Double) As Boolean
        ' Every path returns True; the application object and settings string are not used
        ' further.
        Dim ret As Boolean = True
        Dim pacAppCOM As BricscadApp.IAcadApplication = AcadDocHandler.AcadAppCOM
        Dim sVlxSettings As String = ""
        Return ret
    End Function

#End Region

#Region "HMapProperties/SelectedObjects"
    ''' <summary>
    ''' Combobox mit Items gefüllt
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub AcadSelectionChanged(HMapObjectsSelected As HMapSelection)
        ' The list is cleared first so an empty selection leaves no stale entries.
        pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items.Clear()
        If HMapObjectsSelected IsNot Nothing AndAlso HMapObjectsSelected.Count("") > 0 Then
            Dim objTypeList As List(Of String) = HMapObjectsSelected.getObjectTypesList

            pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items.AddRange(objTypeList.ToArray)

            If pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items.Count > 0 Then
                ' Profilblock und Profil soll einfacher aufrufbar sein
                If objTypeList.Count = 3 AndAlso objTypeList(1).ToUpper Like "*BLÖCK*" AndAlso objTypeList(2).ToUpper Like "*PROFIL*" Then
                    pHMapMainUI.COMB_HMapProperties_SelectedObjects.SelectedItem = pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items(1)
                Else
                    pHMapMainUI.COMB_HMapProperties_SelectedObjects.SelectedItem = pHMapMainUI.COMB_HMapProperties_SelectedObjects.Items(0)
                End If
            End If
        Else    ' leeren SelectionSet setzen
            ' An empty or missing selection also empties the property grid.
            HMapSelection.PGSelectedObjects = Nothing
        End If
    End Sub

    Public Shared Sub getAcadSelectionPropertiesByType(ComboListtext As String)
        ' Hidden first, so any category not listed below, including failures, leaves the button
        ' hidden.
        pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = False
        Try
            ' The property objects of the chosen category feed the property grid.
            HMapSelection.PGSelectedObjects = AcadDocHandler.HMapSelectedObjects.getObjectProperties(ComboListtext).ToArray
            ' Matched on the trimmed result of TORTERIO_StringPart with index 0 and separator "(";
            ' the six categories after HMapBlöcke enable saving defaults.
            Select Case TORTERIO_StringPart(ComboListtext, 0, "(").Trim
                Case "HMapBlöcke"
                Case "HMapSignatur-Böschungen"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapSignatur-Mauern"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapSignatur-Treppe"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapSignatur-Zäune"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapGelände"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case "HMapProfile"
                    pHMapMainUI.CMD_SavePropertiesAsDefaults.Visible = True
                Case Else
            End Select
        Catch ex As Exception
            ' On failure the grid is emptied rather than showing objects of another category.
            HMapSelection.PGSelectedObjects = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Uses the combo's current text as the category; any exception gives False.
    ''' </summary>
    Public Shared Function saveAcadSelectionProperties() As Boolean
        Dim boRet As Boolean = False
        Try
            boRet = saveAcadSelectionPropertiesByType(pHMapMainUI.COMB_HMapProperties_SelectedObjects.Text)
        Catch ex As Exception
            boRet = False
        End Try

        Return boRet
    End Function
    Public Shared Function saveAcadSelectionPropertiesByType(ComboListtext As String) As Boolean
        Dim boRet As Boolean = False
        Try
            ' NoCommand is True, so only a document and a working undo mark are required.
            If HMapCommandBeforeStart(True) Then
                ' The parentheses pass the property as a value expression, so even a ByRef
                ' parameter cannot assign back to PGSelectedObjects.
                boRet = HMapSelection.saveObjectProperties(AcadDocHandler.AcadDoc, ComboListtext, (HMapSelection.PGSelectedObjects))
            End If
        Catch ex As Exception
            boRet = False
        Finally
            ' True only when the save succeeded and the state was restored.
            If Not HMapCommandAfterEnd() OrElse Not boRet Then boRet = False
        End Try
        Return boRet

    End Function

    ''' <summary>
    ''' Only the first selected object is saved as defaults, cast to the class of its category.
    ''' </summary>
    Public Shared Sub saveHMapObjPropsAsDefaults(ComboListtext As String)
        If HMapSelection.PGSelectedObjects IsNot Nothing Then
            ' HMapBlöcke and unknown categories keep True and therefore produce no error message.
            Dim boRet As Boolean = True
            Select Case TORTERIO_StringPart(ComboListtext, 0, "(").Trim
                Case "HMapBlöcke"
                Case "HMapSignatur-Böschungen"
                    boRet = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigBoesch).savePropertiesAsDefaults
                Case "HMapSignatur-Mauern"
                    boRet = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigMauer).savePropertiesAsDefaults
                Case "HMapSignatur-Treppe"
                    boRet = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigTreppe).savePropertiesAsDefaults
                Case "HMapSignatur-Zäune"
                    boRet = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigZaun).savePropertiesAsDefaults
                Case "HMapGelände"
                    boRet = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapDGM).savePropertiesAsDefaults
                Case "HMapProfile"
                    boRet = CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapProfile).savePropertiesAsDefaults
                Case Else
            End Select
            If Not boRet Then
                MessageAdd2("Vorgabewerte konnten nicht gespeichert werden ('" & TORTERIO_StringPart(ComboListtext, 0, "(").Trim & "')", Nothing, MsgTypes.AllMessages, False, Nothing)
            End If
        End If
    End Sub

#End Region

#Region "HMap Anno Scale dealing"
    Public Shared Sub AcadSysvarChanged_CANNOSCALE()
        ' Only while HMap annotation scaling is active; the combo follows the drawing's current
        ' annotation scale, passing True.
        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
            Dim acScale As Teigha.DatabaseServices.AnnotationScale = AcadDocHandler.AcadDocDB.Cannoscale
            HMapLoad.HMapMainUI.setScaleComboActiveItem(acScale.Name, True)
        End If
    End Sub

    Public Shared Sub AcadSysvarChanged_CVPORT()
        ' Reads the annotation scale of the viewport that just became current, passing False to
        ' the combo.
        If F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive Then
            Dim pTrx As Teigha.DatabaseServices.Transaction = Nothing
            Try
                pTrx = AcadDocHandler.AcadDocDB.TransactionManager.StartTransaction
                Dim pVport As Teigha.DatabaseServices.Viewport = pTrx.GetObject(AcadDocHandler.AcadDocED.CurrentViewportObjectId, Teigha.DatabaseServices.OpenMode.ForRead)
                Dim acScaleName As String = pVport.AnnotationScale.Name

                ' The read transaction is closed before the UI update so the combo work runs
                ' outside it; nulling the variable keeps Finally from disposing it twice.
                If pTrx IsNot Nothing Then pTrx.Dispose() : pTrx = Nothing

                HMapLoad.HMapMainUI.setScaleComboActiveItem(acScaleName, False)
            Catch ex As Exception
            Finally
                ' Covers the exception path; errors are swallowed and the combo stays as it was.
                If pTrx IsNot Nothing Then pTrx.Dispose() : pTrx = Nothing
            End Try
        End If
    End Sub


#End Region

#Region "Verkehr Zuweisen Logik"
    Public Shared Function AcadInsertSimulate(ByRef BlRefCOM As BricscadDb.AcadBlockReference) As Boolean
        Try
            ' Both checks are needed before the lookup; the key uses the upper-cased block
            ' name, e.g. "Abc" is looked up as "TORTERIOKey_ABC". Errors are swallowed.
            If HMapSymbols.torteRioMapKnownBlock(BlRefCOM.Name, False, False) AndAlso HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & BlRefCOM.Name.ToUpper) Then
                ' The entry is cast to Type2Block; a missing or different entry yields no
                ' post-processing.
                Dim oHMapType2Blk As Type2Block = CType(HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & BlRefCOM.Name.ToUpper), Type2Block)
                ' Double.MinValue and an empty string are passed on to the post-processing for the
                ' block reference.
                If oHMapType2Blk IsNot Nothing Then AcadInsertSimulatePostProcess(AcadDocHandler.AcadDoc, BlRefCOM, oHMapType2Blk, Double.MinValue, "")
            End If
            ' True whether or not the block was known; if an exception is caught, the function
            ' ends without Return and yields False, the Boolean default.
            Return True
        Catch ex As Exception
        End Try
    End Function
#End Region

End Class
