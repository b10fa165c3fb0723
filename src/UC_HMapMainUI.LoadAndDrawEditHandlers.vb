' Initializes the HMap main palette control on load and routes its buttons, combos and panels to
' drawing commands. Loading first records each collapsible panel's expanded height in its Tag and
' collapses the panels. It then enables or disables feature areas by module flags and runs symbol,
' dimension style, type config, traffic database and survey coding setup in that order, each later
' step gated by the running lStartupOK flag. The block-group combo fills the block-code combo,
' whose selection drives the thumbnail preview and the drag source for inserting blocks.
' Scale-combo refills set the shared pComboListIsCurrentlyFilling flag so the text-changed handler
' skips rescaling the drawing meanwhile.
Imports TORTERIO.HMap.HMapSurveyCoding
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Bricscad.Windows
Imports System.Text
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapVerkDB

Partial Public Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Runs once when the control loads: it lays out the panels, applies the module flags, then
    ''' initializes the data sources one after another, posting any messages each step produced.
    ''' </summary>
    Private Sub UC_HMapMainUI_Load(sender As Object, e As System.EventArgs) _
        Handles MyBase.Load
        Dim pMsg As New StringBuilder()
        Dim pMsgIndex As Integer
        Dim pMsgLastIndex As Integer

        '08.11.2017
        Dim pMsgType As TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes

        ' Later steps fold their results in with And rather than AndAlso, so each init call still
        ' runs after an earlier failure and only its result is combined.
        Dim lStartupOK As Boolean = True

        'Die Höhe ändern, wenn nicht das DGM_Modul aktiviert ist
        'AUCH h_verkehr
        AppGlobal.AppFormPanHeight.ActualHeight = PAN_HMapMain_DrawEdit.Height
        ' Each panel's Tag keeps its expanded height, which CHK_PanVisible_DrawEdit_CheckedChanged
        ' reads back when it restores the panel, so the Tag must be set before the collapse below.
        PAN_HMapMain_DrawEdit.Tag = PAN_HMapMain_DrawEdit.Height
        If ModuleEnabled_DGMV2 Then
            PAN_HMapMain_DGM.Tag = PAN_HMapMain_DGM.Height
        Else
            PAN_HMapMain_DGM.Tag = PAN_HMapDGM.Top + PAN_HMapDGM.Height + 4
        End If
        PAN_HMapMain_DGM.Tag = PAN_HMapDGM2009.Top + PAN_HMapDGM2009.Height + 4

        PAN_HMapMain_Verkehr.Tag = PAN_HMapMain_Verkehr.Height
        PAN_HMapMain_VerkehrDB.Tag = PAN_HMapMain_VerkehrDB.Height
        PAN_HMapMain_Properties.Tag = PAN_HMapMain_Properties.Height

        ' Collapses these panels to the height of the L_HMapMain_DrawEdit header label, which the
        ' toggle handler treats as the collapsed state.
        PAN_HMapMain_DGM.Height = L_HMapMain_DrawEdit.Height
        PAN_HMapMain_Verkehr.Height = L_HMapMain_DrawEdit.Height
        PAN_HMapMain_VerkehrDB.Height = L_HMapMain_DrawEdit.Height
        L_HMapMain_DrawEdit.Enabled = True
        L_HMapMain_DGM.Enabled = True
        L_HMapMain_Verkehr.Enabled = True
        L_HMapMain_VerkehrDatenbank.Enabled = True

        ' With neither DGM module licensed, the panel is cut to end just below PAN_HMapDGM, and
        ' Panel15 and every control in PAN_DGMFunctions are disabled.
        If Not (ModuleEnabled_DGM) AndAlso Not (ModuleEnabled_DGM_BC) Then
            PAN_HMapMain_DGM.Height = PAN_HMapDGM.Top + PAN_HMapDGM.Height + 2
            Panel15.Enabled = False
            For Each C As Control In PAN_DGMFunctions.Controls
                C.Enabled = False
            Next C
        ElseIf Not (ModuleEnabled_DGM) AndAlso ModuleEnabled_DGM_BC Then
            ' With only the BC variant, the panel is cut the same way and both island buttons are
            ' turned off. In PAN_DGMFunctions, surfaces 0, 6 and 8 and the 2D/3D break-line
            ' buttons are skipped by Continue For and stay enabled; every other control is
            ' disabled.
            PAN_HMapMain_DGM.Height = PAN_HMapDGM.Top + PAN_HMapDGM.Height + 2
            CMD_DGMSurface_CreateIslands.Enabled = False
            CMD_DGMSurface_CreateIslandsOfIslands.Enabled = False
            For Each C As Control In PAN_DGMFunctions.Controls
                Select Case C.Name
                    Case CMD_DGMSurface0.Name
                        Continue For
                    Case CMD_DGMSurface6.Name
                        Continue For
                    Case CMD_DGMBruchkanteDraw_2D.Name
                        Continue For
                    Case CMD_DGMBruchkanteDraw_3D.Name
                        Continue For
                    Case CMD_DGMSurface8.Name
                        Continue For
                    Case Else
                        C.Enabled = False
                End Select
            Next C
        End If

        '20.9.2016
        Dim AppSi_verdoppeltGezogen As Boolean = False
        Dim RetVal As Boolean
        If (ModuleEnabled_VerkehrDB) Then

            ' Only program version 2 initializes the traffic symbol lookup here, over the CO and
            ' SW symbol folders under the apps path.
            If My.Settings.HMapVerk_UseProgVersion = 2 Then
                Dim SearchPaths As New Collection()
                'e:\icad\CARLO\COADD\Symbols\HMap\CARLO\CO\AppSi.dwg=1
                'e:\icad\CARLO\COADD\Symbols\HMap\CARLO\SW\AppSi.dwg=1
                SearchPaths.Add(My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "Symbols\HMap\CARLO\CO"))
                SearchPaths.Add(My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "Symbols\HMap\CARLO\SW"))
                Try
                    ' A False result or an exception turns the traffic database module off for the
                    ' rest of this load, which also skips the database step further down.
                    RetVal = HMapVerkDB2.VerkehrObjFunctions.init(SearchPaths, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories)
                    If Not RetVal Then
                        ModuleEnabled_VerkehrDB = False
                    End If
                Catch ex As Exception
                    TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Verkehr-Symbole/-pfade definiert", "TORTERIO.UC_HMapMainUI.Load")
                    ModuleEnabled_VerkehrDB = False
                End Try
            End If
        End If

        ' Disables the database panel and its label whenever the module is off, whether from
        ' licensing or from the failed init above.
        If Not (ModuleEnabled_VerkehrDB) Then
            PAN_HMapMain_VerkehrDB.Enabled = False
            PAN_Dist03.Enabled = False
            L_HMapMain_VerkehrDatenbank.Enabled = False
        End If

        If Not (ModuleEnabled_SurveyCoding) Then
            PAN_SurveyCoding.Enabled = False
            L_SurveyCoding.Enabled = False
        End If

        ' PAN_DGMFunctions is enabled in every case except one: when the DGM module is on and
        ' AppGlobal.DGMFunctionsEnabled is True, its state is left as it is.
        If ModuleEnabled_DGM Then
            If AppGlobal.DGMFunctionsEnabled = False Then
                PAN_DGMFunctions.Enabled = True
            End If
        Else
            PAN_DGMFunctions.Enabled = True
        End If

        '20.9.2016

        'Symbolauswahl
        Try
            pMsg.AppendLine("RUN:  Call HMapSymbols.HMapSymbolsMain.init ()")
            ' Message IDs are sampled before and after the init call. The pMsg summary is posted
            ' and shown only when the call itself added messages; for example, IDs 40 before and
            ' 42 after show the messages from 40 on.
            pMsgIndex = MessagesLastID
            pMsgLastIndex = pMsgIndex
            ' If an earlier step failed, this still runs, and a failure here sets the message type
            ' to Err.
            lStartupOK = lStartupOK And HMapSymbols.TORTERIO_HMapBlockSymbolenAnzeigen.init()
            pMsgLastIndex = MessagesLastID()
            pMsgType = MsgTypes.Info
            If lStartupOK = False Then
                pMsgType = MsgTypes.Err
                pMsg.AppendLine("ERR:Initialisierung der Symbole für Vorab-Symbole auswählen fehlerhaft")
            End If

            If pMsgLastIndex > pMsgIndex Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAddMsgList(pMsgType, pMsg)
                MessagesShowNext(pMsgIndex)
            End If

            ' A fresh builder and start ID keep the second init's summary from repeating the first
            ' one's lines.
            pMsg = New StringBuilder()
            pMsgIndex = MessagesLastID
            lStartupOK = lStartupOK And HMapSymbols.InitSymbols()
            Dim LastSelectedGroupName As String = ""
            Dim n As Integer = 0
            Try
                ' If the setting is missing or cannot be read, the name stays empty and no group
                ' is preselected.
                LastSelectedGroupName = My.Settings.LastSelected_COMB_AcadBlockCodeGroups
            Catch ex As Exception
            End Try

            ' No groups are set when no loaded block has properties.
            If HMapBlockGroups IsNot Nothing Then
                For Each HMapBlockGroup As Type2BlockGroups In HMapBlockGroups
                    Dim IDX As Integer = COMB_AcadBlockCodeGroups.Items.Add(HMapBlockGroup.GroupName)
                    If HMapBlockGroup.GroupName = LastSelectedGroupName Then
                        ' Items(n) is the group just added only if the combo started empty,
                        ' because n counts the groups from this loop.
                        COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items(n)
                    End If
                    n = n + 1
                Next
            End If

            ' Falls back to the first group when the stored name matched none, so the block-code
            ' list gets filled whenever groups exist.
            If COMB_AcadBlockCodeGroups.SelectedItem Is Nothing AndAlso COMB_AcadBlockCodeGroups.Items.Count > 0 Then
                COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items.Item(0)
            End If
            pMsgType = MsgTypes.Info
            pMsgLastIndex = MessagesLastID
            If lStartupOK = False Then
                pMsgType = MsgTypes.Err
                pMsg.AppendLine("ERR:Initialisierung der HMap-Symbole in älterer Form fehlerhaft")
                pMsgLastIndex = MessagesLastID
            End If
            If pMsgLastIndex > pMsgIndex Then
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAddMsgList(pMsgType, pMsg)
                MessagesShowNext(pMsgIndex)
            End If
        Catch ex As Exception
        End Try


        If lStartupOK Then
            ' Preselects the barrier dimension style from settings. The match is case-insensitive
            ' on the end of the item text, so a setting of "Sperrmass" selects an item such as
            ' "XY_SPERRMASS"; with no match, the first item is used.
            If My.Settings.HMapDim_StyleNameSperrmass IsNot Nothing AndAlso
                My.Settings.HMapDim_StyleNameSperrmass.Length > 0 Then
                Dim HMapSperrMassStilName As String = My.Settings.HMapDim_StyleNameSperrmass.ToUpper()
                Dim HMapSperrmassStilGefunden As Boolean = False
                Dim n As Integer
                For n = 0 To COMB_AcadBemStil.Items.Count - 1
                    If COMB_AcadBemStil.Items.Item(n).ToString().ToUpper.EndsWith(HMapSperrMassStilName) Then
                        COMB_AcadBemStil.SelectedIndex = n
                        HMapSperrmassStilGefunden = True
                        Exit For
                    End If
                Next n
                If Not (HMapSperrmassStilGefunden) Then
                    COMB_AcadBemStil.SelectedIndex = 0
                End If
            End If
        End If


        ' Fills the surface, line and parking-line road-marking type combos from the type
        ' configuration; a False result stops the remaining gated steps.
        If lStartupOK Then
            'Typ-Config
            lStartupOK = lStartupOK And HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData(COMB_Verkehr_BodenMarkierungen_Flaechen_Typ,
                                                        COMB_Verkehr_BodenMarkierungen_Linien_Typ,
                                                        COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ)
        End If

        'Symbolauswahl


        'Verkehrs-Datenbank aktualisieren
        If lStartupOK And ModuleEnabled_VerkehrDB Then
            Try
                ' An exception here disables only the SKAT database panel and leaves lStartupOK at
                ' its previous value, because the assignment never completes.
                lStartupOK = lStartupOK And HMapVerkDB.HMapVerkDBMain.InititalizeValues(My.Settings.TORTERIOAcadAppsPath, My.Settings.HMapSymbolDir, My.Settings.HMapVerk_BoundarySegDist)
            Catch ex As Exception
                PAN_HMapSkatDB.Enabled = False
            End Try
        End If

        If lStartupOK And ModuleEnabled_SurveyCoding Then
            Try
                COMB_SurveyCodingFileName.Items.Clear()
                ' The returned Collection is 1-based, which is why the loop runs from 1 to Count.
                Dim FileList As Collection = HMapSurveyCoding.getConfigFiles()
                If FileList IsNot Nothing AndAlso FileList.Count > 0 Then
                    Dim i As Integer
                    Dim NoteType As String
                    Dim n As Integer = 0
                    For i = 1 To FileList.Count
                        NoteType = CStr(FileList.Item(i))
                        COMB_SurveyCodingFileName.Items.Add(NoteType)
                        ' The last file equal to the stored config wins; if none matches, n stays
                        ' 0 and the first file is selected.
                        If NoteType = My.Settings.HMapSurveyCoding_LastConfig Then
                            n = COMB_SurveyCodingFileName.Items.Count - 1
                        End If
                    Next i
                    COMB_SurveyCodingFileName.SelectedIndex = n
                End If
            Catch ex As Exception
                COMB_SurveyCodingFileName.Items.Clear()
            Finally
                ' Runs after success and after an exception alike, so an empty list, whether from
                ' no files or from the cleared catch path, always disables the survey coding panel
                ' and its label.
                If COMB_SurveyCodingFileName.Items.Count = 0 Then
                    PAN_SurveyCoding.Enabled = False
                    L_SurveyCoding.Enabled = False
                End If
            End Try
        End If

        If lStartupOK Then
            If My.Settings.AppForm_PanDGM_visible = False Then
                ' Calls the toggle handler directly with the DGM checkbox as sender. It flips the
                ' DGM panel between its header and Tag heights once and rewrites the stored
                ' visibility setting to match the result.
                CHK_PanVisible_DrawEdit_CheckedChanged(CHK_PanVisible_DGM, Nothing)
            End If
        End If

        '8.1.2020
        If (lStartupOK) Then
            Try
                ' Any exception from this init is ignored and does not affect startup.
                TORTERIO.TORTERIODkmTools.DkmTools.HMapDummyInit()
            Catch ex As Exception
            End Try
        End If

    End Sub

    Public Sub setOwnCombos(ByRef PalSet As PaletteSet)

    End Sub

    Private Sub UC_Resize(sender As Object, e As System.EventArgs) _
        Handles Me.Resize
        ' pPrevSize holds the last size seen, so the control repaints only when its size actually
        ' changes and not on every Resize event.
        If Me.Size <> pPrevSize Then
            Me.Update()
            pPrevSize = Me.Size
        End If
    End Sub

    Public Sub myFinalize()
        ' Releases the control through the base Dispose; the instance must not be used afterwards.
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Reloads the symbols and adds their groups to the group combo. It returns False, leaving the
    ''' combo untouched, only when InitSymbols finds nothing.
    ''' </summary>
    Friend Function reInitSymbols() As Boolean
        Dim pReinitSuccessfull As Boolean = True
        If Not (HMapSymbols.InitSymbols()) Then
            MessageAdd("Keine Symbole gefunden, Symbolpfad in Einstellungen auf das entsprechende Verzeichnis der Symbole einstellen", "TORTERIO.UC_HMapMainUI.Load")
            pReinitSuccessfull = False
        Else
            Dim LastSelectedGroupName As String = ""
            Dim n As Integer = 0
            Try
                LastSelectedGroupName = My.Settings.LastSelected_COMB_AcadBlockCodeGroups
            Catch ex As Exception
            End Try
            If HMapBlockGroups IsNot Nothing Then
                For Each HMapBlockGroup As Type2BlockGroups In HMapBlockGroups
                    ' Group names already in the combo are skipped, so repeated calls do not
                    ' duplicate entries. Unlike Load, the selection uses the IDX returned by Add,
                    ' which stays correct in a non-empty combo.
                    If Not (COMB_AcadBlockCodeGroups.Items.Contains(HMapBlockGroup.GroupName)) Then
                        Dim IDX As Integer = COMB_AcadBlockCodeGroups.Items.Add(HMapBlockGroup.GroupName)
                        If HMapBlockGroup.GroupName = LastSelectedGroupName Then
                            COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items(IDX)
                        End If
                        n = n + 1
                    End If
                Next
            End If
            If COMB_AcadBlockCodeGroups.SelectedItem Is Nothing AndAlso COMB_AcadBlockCodeGroups.Items.Count > 0 Then
                COMB_AcadBlockCodeGroups.SelectedItem = COMB_AcadBlockCodeGroups.Items.Item(0)
            End If
        End If
        Return pReinitSuccessfull
    End Function


    Private Sub PIC_DWGThumbNail_FileName_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) _
        Handles PIC_DWGThumbNail_FileName.MouseMove
        ' A drag starts only while the left button is held over the thumbnail. It carries the
        ' block that matches the current code text.
        If e.Button = MouseButtons.Left Then
            Try
                Dim DropBlock As Type2Block
                ' Block infos are keyed as "TORTERIOKey_" plus the upper-cased block code.
                DropBlock = HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & COMB_AcadBlockCodes.Text.ToUpper())
                ' The data format is the Type2Block type's full name, so the drop target must ask
                ' for that same string to get the block back.
                Dim DragDropData As New DataObject(GetType(Type2Block).ToString(), DropBlock)
                Dim MyHMapBlockDropTarget As New HMapBlockDropTarget
                ' The drag runs through the BricsCAD application with Copy semantics, and
                ' HMapBlockDropTarget handles the drop into the drawing.
                Bricscad.ApplicationServices.Application.DoDragDrop(PIC_DWGThumbNail_FileName, DragDropData, DragDropEffects.Copy, MyHMapBlockDropTarget)
            Catch ex As Exception
                ' Failures, including a code with no entry in HMapBlockInfos, are reported as a
                ' message instead of being raised.
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Block einfügen (DragDrop-Definition)", "TORTERIO.UC_HMapMainUI.PIC_DWGThumbNail_FileName_MouseMove", eException:=ex)
            End Try
        End If
    End Sub

    Private Sub CHK_PanVisible_DrawEdit_CheckedChanged(sender As Object, e As System.EventArgs) _
        Handles CHK_PanVisible_DrawEdit.CheckedChanged, CHK_PanVisible_Verkehr.CheckedChanged, CHK_PanVisible_DGM.CheckedChanged,
        CHK_PanVisible_VerkehrDB.CheckedChanged
        Dim pPan As System.Windows.Forms.Panel = Nothing
        ' Maps the sender to its panel by control name. An unknown sender leaves pPan Nothing, and
        ' only the focus change below happens.
        Select Case DirectCast(sender, CheckBox).Name
            Case CHK_PanVisible_DrawEdit.Name
                pPan = PAN_HMapMain_DrawEdit
            Case CHK_PanVisible_DGM.Name
                pPan = PAN_HMapMain_DGM
            Case CHK_PanVisible_Verkehr.Name
                pPan = PAN_HMapMain_Verkehr
            Case CHK_PanVisible_VerkehrDB.Name
                pPan = PAN_HMapMain_VerkehrDB
            Case CHK_PanVisible_Properties.Name
                pPan = PAN_HMapMain_Properties
        End Select
        If Not (pPan Is Nothing) Then
            'Ursprüngliche Höhe in ThemenPane -> Tag abspeichern, diese gibt die max. Höhe an
            If pPan.Height > L_HMapMain_DrawEdit.Height Then
                pPan.Tag = pPan.Height
                pPan.Height = L_HMapMain_DrawEdit.Height
            Else
                pPan.Height = CInt(pPan.Tag)
            End If
            If pPan.Name = PAN_HMapMain_DGM.Name Then
                ' Only the DGM panel's state is saved, as expanded or not, and Load reads it on
                ' the next start.
                My.Settings.AppForm_PanDGM_visible = (pPan.Height > L_HMapMain_DrawEdit.Height)
                My.Settings.Save()
            End If
        End If
        ' Moves the focus off the clicked checkbox onto a dummy label.
        L_Dummy.Focus()
    End Sub

    Private Sub COMB_AcadBlockCodeGroups_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
        Handles COMB_AcadBlockCodeGroups.SelectedIndexChanged
        ' Stores the chosen group so that Load and reInitSymbols can reselect it next time.
        My.Settings.LastSelected_COMB_AcadBlockCodeGroups = COMB_AcadBlockCodeGroups.Text
        COMB_AcadBlockCodes.Items.Clear()
        For Each HMapBlockGroup As Type2BlockGroups In HMapBlockGroups
            ' Groups are matched by their display text. The first match fills the code list, and
            ' Exit For stops the search.
            If DirectCast(sender, ComboBox).Text = HMapBlockGroup.GroupName Then
                For Each BlockName As String In HMapBlockGroup.BlockNameList
                    COMB_AcadBlockCodes.Items.Add(BlockName)
                Next
                If COMB_AcadBlockCodes.Items.Count > 0 Then
                    ' Selecting the first code raises COMB_AcadBlockCodes_SelectedIndexChanged,
                    ' which refreshes the preview.
                    COMB_AcadBlockCodes.SelectedItem = COMB_AcadBlockCodes.Items.Item(0)
                End If
                Exit For
            End If
        Next
    End Sub

    Private Sub COMB_AcadBlockCodes_SelectedIndexChanged(sender As Object, e As System.EventArgs) _
        Handles COMB_AcadBlockCodes.SelectedIndexChanged
        ShowPreviewImage()
    End Sub

    Public Sub ShowPreviewImage()
        Try
            If COMB_AcadBlockCodes.Text IsNot Nothing AndAlso COMB_AcadBlockCodes.Text.Length > 0 Then
                ' Blanks the picture box surface first so a stale image is not left behind if the
                ' thumbnail lookup below fails.
                Dim g As Graphics = PIC_DWGThumbNail_FileName.CreateGraphics
                g.Clear(Color.White)
                g.Dispose()

                Dim DropBlock As Type2Block

                DropBlock = HMapSymbols.HMapBlockInfos.Item("TORTERIOKey_" & COMB_AcadBlockCodes.Text)
                ' The thumbnail is read from the block's DWG file by its full name and drawn for
                ' the picture box handle. Any exception is swallowed and leaves the preview blank.
                PIC_DWGThumbNail_FileName.Image = TORTERIOAcadConn.TORTERIOAcadDwgThumbNail.getThumbNail(DropBlock.BlockFullName,
                    PIC_DWGThumbNail_FileName.Handle, 0)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub COMB_DWGProperties_MassStab_TextChanged(sender As Object, e As EventArgs) Handles COMB_DWGProperties_MassStab.TextChanged
        ' Skips rescaling while setScaleComboContent is rebuilding the list, because clearing and
        ' refilling the items fires this event repeatedly.
        If (pComboListIsCurrentlyFilling = False) Then
            Dim lastIndex As Long = MessagesLastID(MsgTypes.Init)
            ' Val parses only a period as the decimal separator, so "2,5" is first turned into
            ' "2.5"; text such as "abc" yields 0.
            setDwgScale(Val(Replace(COMB_DWGProperties_MassStab.Text, ",", ".")))
            If (MessagesLastID(MsgTypes.Init) > lastIndex) Then
                MessagesShow(lastIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a scale combo and tries to keep the user's current text. It returns True when the
    ''' final text differs from the text before the rebuild.
    ''' </summary>
    Friend Shared Function setScaleComboContent(ByRef CombCont As ComboBox) As Boolean

        setScaleComboContent = False
        ' Shared flag read by COMB_DWGProperties_MassStab_TextChanged; it must be reset at the
        ' end, or scale edits would stay ignored.
        pComboListIsCurrentlyFilling = True
        Dim motherControl As Control
        Dim cn As Control
        Dim ControlStr As String = CombCont.Text

        Dim DefaultScales As String()
        Dim i As Integer
        CombCont.SuspendLayout()
        DefaultScales = New String() {}
        If (F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True) Then
            DefaultScales = F_HMapScaleListEdit.HMapAnnoScaleNamesActive()
        Else
            ' Without active annotation scaling, a fixed list of scale denominators is offered.
            DefaultScales = New String() {"10", "20", "25", "50", "100", "200", "250", "500", "1000", "2000", "2500", "5000", "10000"}
        End If
        CombCont.Items.Clear()
        For i = DefaultScales.GetLowerBound(0) To DefaultScales.GetUpperBound(0)
            Dim Text As String = DefaultScales(i)
            ' Annotation scale names such as "1:500" are stored as "500", so every entry is a bare
            ' denominator.
            If (Text.StartsWith("1:")) Then
                Text = Mid(Text, 3)
            End If
            CombCont.Items.Add(Text)
            ' Clear left SelectedIndex at -1, so the first case-insensitive match to the old text
            ' is selected; i equals the item index because the list was just emptied.
            If (CombCont.SelectedIndex < 0 AndAlso Text.ToUpper() = ControlStr.ToUpper()) Then
                CombCont.SelectedIndex = i
            End If
        Next i
        ' If nothing matched, active annotation scaling forces the first entry; otherwise the old
        ' free text is put back.
        If (CombCont.SelectedIndex < 0) Then
            If (F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = True) Then
                CombCont.SelectedIndex = 0
            Else
                CombCont.Text = ControlStr 'Wieder zuweisen, alter Wert
            End If
        End If
        CombCont.ResumeLayout()
        pComboListIsCurrentlyFilling = False
        ' For example, old text "75" with annotation scaling on and no "75" entry ends on the
        ' first scale, so the function returns True.
        If (CombCont.Text <> ControlStr) Then
            setScaleComboContent = True
        End If
    End Function

    Public Sub setScaleComboActiveItem(AnnoScaleStr As String, EnableEvents As Boolean)
        ' The code is trimmed and upper-cased. A name containing a colon is cut with
        ' TORTERIO_StringPart at index -1 so it can match the prefix-free entries that
        ' setScaleComboContent stores.
        Dim thisCode As String = AnnoScaleStr.Trim().ToUpper
        If (thisCode.Contains(":")) Then
            thisCode = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(thisCode, -1, ":")
        End If
        Dim comb As ComboBox = COMB_DWGProperties_MassStab

        Dim preserveIndex As Integer = comb.SelectedIndex
        Dim thisIndex As Integer = -1
        For n As Integer = 0 To comb.Items.Count - 1
            ' The comparison is case-insensitive and exact, so "500" does not match "5000".
            If (comb.Items(n).ToString().ToUpper() = thisCode) Then
                thisIndex = n
                Exit For
            End If
        Next
        If (thisIndex <> -1) Then
            comb.SelectedIndex = thisIndex
        Else
            ' An unknown scale only adds a message; the current selection stays as it is.
            MessageAdd("Annotationscale gewählt, der in HMap nicht aktiviert wurde", "TORTERIO.HMap.UC_HMapMainUI.setScaleComboActiveItem")
        End If
    End Sub

    Private Sub COMB_HMapProperties_SelectedObjects_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_HMapProperties_SelectedObjects.SelectedIndexChanged
        ' Shows only the init messages this call added, by comparing the last message ID before
        ' and after it.
        Dim lastIndex As Long = MessagesLastID(MsgTypes.Init)
        getAcadSelectionPropertiesByType(COMB_HMapProperties_SelectedObjects.Text)
        If (MessagesLastID(MsgTypes.Init) > lastIndex) Then
            MessagesShow(lastIndex)
        End If
    End Sub

    Private Sub CMD_SavePropertiesAsDefaults_Click(sender As Object, e As EventArgs) Handles CMD_SavePropertiesAsDefaults.Click
        Dim lastIndex As Long = MessagesLastID(MsgTypes.Init)
        saveHMapObjPropsAsDefaults(COMB_HMapProperties_SelectedObjects.Text)
        If (MessagesLastID(MsgTypes.Init) > lastIndex) Then
            MessagesShow(lastIndex)
        End If
    End Sub

    Private Sub PG_HMapMain_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PG_HMapMain.PropertyValueChanged
        ' Forwards each property grid edit to HMapSelection, which reads the changed values from
        ' the grid.
        Call HMapSelection.PGPropertyValueChanged(PG_HMapMain)
    End Sub

    Private Sub CMD_DWGProperties_UpdateMassstab_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_UpdateMassstab.Click
        ' Each of these buttons starts a named HMap command through HMapCommandStartFromInternal
        ' instead of calling the routine directly.
        HMapCommandStartFromInternal("rescalePointsAndDiv")
    End Sub
    Private Sub CMD_DWGProperties_UpdateSignaturen_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_UpdateSignaturen.Click
        HMapCommandStartFromInternal("updateSig2")
    End Sub
    Private Sub CMD_DWGProperties_TemplateReimport_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_TemplateReimport.Click
        HMapCommandStartFromInternal("insertTemplate")
    End Sub

    Private Sub CMD_DWGProperties_GeomRaster_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_GeomRaster.Click
        HMapCommandStartFromInternal("rasterGeom")
    End Sub

    Private Sub CMD_AcadCreatePoints_Click(sender As Object, e As EventArgs) Handles CMD_AcadCreatePoints.Click
        HMapCommandStartFromInternal("createPointsFromHMapSymbols")
    End Sub
    Private Sub CMD_AcadDrawOrder_Click(sender As Object, e As EventArgs) Handles CMD_AcadDrawOrder.Click
        HMapCommandStartFromInternal("setHMapSymbDrawOrder")
    End Sub

    Private Sub CMD_Point_Textlesbar_Click(sender As Object, e As EventArgs) Handles CMD_Point_Textlesbar.Click
        HMapCommandStartFromInternal("setTextLesbar")
    End Sub

    Private Sub CMD_AcadRenumberPoints_Click(sender As Object, e As EventArgs) Handles CMD_AcadRenumberPoints.Click
        HMapCommandStartFromInternal("renumPoints")
    End Sub

    Private Sub CMD_AcadPointsZtoHeight_Click(sender As Object, e As EventArgs) Handles CMD_AcadPointsZtoHeight.Click
        HMapCommandStartFromInternal("setPointsZtoHeight")
    End Sub

    Private Sub CMD_Point_InterpolateHeight_Click(sender As Object, e As EventArgs) Handles CMD_Point_InterpolateHeight.Click
        HMapCommandStartFromInternal("interpolatePoints")
    End Sub

    Private Sub CMD_Point_HeightZeroOff_Click(sender As Object, e As EventArgs) Handles CMD_Point_HeightZeroOff.Click
        HMapCommandStartFromInternal("setPointsHeightZeroInvisible")
    End Sub

    Private Sub CMD_Point_HeightZeroOn_Click(sender As Object, e As EventArgs) Handles CMD_Point_HeightZeroOn.Click
        HMapCommandStartFromInternal("setPointsHeightZeroVisible")
    End Sub

    Private Sub CMD_AcadDraw_PlinePointToPoint_Click(sender As Object, e As EventArgs) Handles CMD_AcadDraw_PlinePointToPoint1.Click, CMD_AcadDraw_PlinePointToPoint0.Click
        ' The button named like CMD_AcadDraw_PlinePointToPoint0 draws the 2D polyline; the other
        ' button draws the 3D one.
        If DirectCast(sender, System.Windows.Forms.Button).Name = CMD_AcadDraw_PlinePointToPoint0.Name Then
            HMapCommandStartFromInternal("drawPlineByPNr2D")
        Else
            HMapCommandStartFromInternal("drawPlineByPNr3D")
        End If
    End Sub

    Private Sub CMD_AcadSig_Boeschung_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Boeschung.Click
        ' These routines run only when HMapCommandCanStart allows it; otherwise the click does
        ' nothing.
        If HMapCommandCanStart() Then
            createSigBoesch()
        End If
    End Sub

    Private Sub CMD_AcadSig_Mauer0_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Mauer0.Click
        If HMapCommandCanStart() Then
            createSigMauer2K()
        End If
    End Sub

    Private Sub CMD_AcadSig_Mauer1_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Mauer1.Click
        If HMapCommandCanStart() Then
            createSigMauer1K()
        End If
    End Sub

    Private Sub CMD_AcadSig_Zaun0_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Zaun0.Click
        If HMapCommandCanStart() Then
            createSigZaun2()
        End If
    End Sub

    Private Sub CMD_AcadSig_Zaun1_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Zaun1.Click
        If HMapCommandCanStart() Then
            createSigZaun1()
        End If
    End Sub

    Private Sub CMD_AcadSig_Treppe_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Treppe.Click
        If HMapCommandCanStart() Then
            createSigTreppe()
        End If
    End Sub

    Private Sub CMD_AcadSig_Update_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Update.Click
        If HMapCommandCanStart() Then
            updateSig1()
        End If
    End Sub

    Private Sub CMD_AcadSig_Explode0_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Explode0.Click
        If HMapCommandCanStart() Then
            explodeSig1()
        End If
    End Sub

    Private Sub CMD_AcadSig_Explode1_Click(sender As Object, e As EventArgs) Handles CMD_AcadSig_Explode1.Click
        If HMapCommandCanStart() Then
            explodeSig2()
        End If
    End Sub

    Private Sub CMD_AcadBem_Sperrmass_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_Sperrmass.Click
        If HMapCommandCanStart() Then
            createBemSperrmass()
        End If
    End Sub

    Private Sub CMD_AcadBem_Polylinie_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_Polylinie.Click
        If HMapCommandCanStart() Then
            createBemSperrmassOnCurve()
        End If
    End Sub

End Class
