' Turns clicks on the main control's buttons and combo boxes into drawing commands for dimensions,
' terrain surfaces, break lines, profiles, traffic objects, the traffic database, survey coding
' and point search. Handlers start work in one of two ways: they check
' AppGlobal.HMapCommandCanStart and then call an AppGlobal method directly, or they pass a command
' name string to AppGlobal.HMapCommandStartFromInternal. Some handlers also record the newest
' message ID before the work and then show any messages that were added. The database handlers
' read My.Settings.HMapVerk_UseProgVersion to choose between two families of command names.
' Everything here is compiled only when BRX_APP is defined.
#If BRX_APP Then   '#################################################

Imports HMapVerk = HMapVerkDB2
Imports System.Windows.Forms
Imports TORTERIO.TORTERIOTools

Partial Public Class UC_HMapMainUI
    Inherits UserControl


    ' Bem ## BEGIN ################################################################
    Private Sub CMD_AcadBem_Laufmass_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_Laufmass.Click

        ' If the gate refuses, the handler returns before the message ID is recorded, so nothing
        ' is shown for a refused start.
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub

        ' The newest message ID is recorded before the command runs, so only messages it adds are
        ' shown afterwards. For example, if the ID is 40 before the command and the command adds
        ' messages 41 and 42, then 40 < 42 and MessagesShow is called with 40 as its starting
        ' point.
        Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        AppGlobal.createBemLaufmass()
        ' If the command added no message, the ID is unchanged, the comparison is false and no
        ' message window opens.
        If (lastMsg < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)) Then TORTERIOMessaging.MessagesShow(lastMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub

    ''' <summary>
    ''' Unlike the Laufmass handler above, this one records no message ID, so messages that
    ''' createBemRechtWinkelMass adds are not shown here.
    ''' </summary>
    Private Sub CMD_AcadBem_RechtWinkelMass_Click(sender As Object, e As EventArgs) Handles CMD_AcadBem_RechtWinkelMass.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.createBemRechtWinkelMass()
    End Sub


    ' Bem ## END ################################################################

    Private Sub CMD_DGMSurface_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        ' DGM starts as Nothing and is passed to createDgmByPoints. Its value is never read again
        ' in this handler.
        Dim DGM As HMapObjects.HMapDGM = Nothing
        AppGlobal.createDgmByPoints(DGM)
    End Sub

    Private Sub CMD_DGMSurface0A_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0A.Click
        ' Here the snapshot comes before the gate, and the message check runs even when the gate
        ' refuses. Any message added between the snapshot and the check is therefore shown,
        ' whether or not createDgmByPoints3 ran.
        Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        If AppGlobal.HMapCommandCanStart() Then AppGlobal.createDgmByPoints3(False)
        If lastMsg < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOMessaging.MessagesShow(lastMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub
    Private Sub CMD_DGMSurface0Adelete_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0Adelete.Click
        Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        ' This uses the same snapshot, gate and show pattern as the handler above, this time for
        ' erasing.
        If AppGlobal.HMapCommandCanStart() Then AppGlobal.eraseDgmByPoints3()
        If lastMsg < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOMessaging.MessagesShow(lastMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub
    Private Sub CMD_DGMSurface0B_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface0B.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.createDgmByPoints2()
    End Sub
    Private Sub CMD_DGMSurfaceCreateIslands_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface_CreateIslands.Click
        ' No HMapCommandCanStart check is made in string-started handlers; the command is passed
        ' by name only. The compiler does not catch a misspelt name in the string.
        AppGlobal.HMapCommandStartFromInternal("createDGMIslands")
    End Sub
    Private Sub CMD_DGMSurfaceCreateIslandsOfIslands_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface_CreateIslandsOfIslands.Click
        AppGlobal.HMapCommandStartFromInternal("createDGMIslandsOfIslands")
    End Sub

    Private Sub CMD_DGMSurface6_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface6.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.setDGMBreakLines()
    End Sub
    Private Sub CMD_DGMSurface8_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface8.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.setDGMBorder()
    End Sub
    Private Sub CMD_DGMSurface1_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface1.Click
        ' CMD_DGMSurface1 and CMD_DGMSurface7 start the contour text and contour break commands by
        ' name rather than calling an AppGlobal method directly.
        AppGlobal.HMapCommandStartFromInternal("setDGMContourText")
    End Sub
    Private Sub CMD_DGMSurface7_Click(sender As Object, e As EventArgs) Handles CMD_DGMSurface7.Click
        AppGlobal.HMapCommandStartFromInternal("setDGMContourBreaks")
    End Sub

    ''' <summary>
    ''' This one handler serves all three break line buttons. The clicked button is identified by
    ''' comparing its Name with each control's Name.
    ''' </summary>
    Private Sub CMD_DGMBruchkanteDraw_2D_Click(sender As Object, e As EventArgs) Handles CMD_DGMBruchkanteDraw_3D.Click, CMD_DGMBruchkanteDraw_3DHLKnick.Click, CMD_DGMBruchkanteDraw_2D.Click
        ' This assignment converts Object to Button implicitly, which compiles only with Option
        ' Strict Off. A sender that is not a Button throws InvalidCastException.
        Dim LT As Button = sender
        ' If the name matches none of the three cases, BreakLineTypeStr keeps whatever value it
        ' already had.
        Select Case LT.Name
            Case CMD_DGMBruchkanteDraw_2D.Name : BreakLineTypeStr = "2D"
            Case CMD_DGMBruchkanteDraw_3D.Name : BreakLineTypeStr = "3D"
            Case CMD_DGMBruchkanteDraw_3DHLKnick.Name : BreakLineTypeStr = "3DHL"
        End Select
        ' BreakLineTypeStr is set before createBreakLines is called, so the type chosen by this
        ' click is already in place. No HMapCommandCanStart gate is applied here.
        AppGlobal.createBreakLines()
    End Sub

    Private Sub CMD_AcadProfil_CreationTools1_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools1.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        ' The profile buttons 1, 1A, 2, 3, 6, 8, 9, A01 and SetMultipleStations all use the gate
        ' and then a direct call, without message reporting.
        AppGlobal.createHMapProfile()
    End Sub
    Private Sub CMD_AcadProfil_CreationTools1A_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools1A.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.createHMapProfileSecondary()

    End Sub

    Private Sub CMD_AcadProfil_CreationTools3_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools3.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.setProfileBaseStationOffset()
    End Sub

    Private Sub CMD_AcadProfil_CreationTools_SetMultipleStations_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools_SetMultipleStations.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.setProfileMultipleStations()
    End Sub
    Private Sub CMD_AcadProfil_CreationTools2_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools2.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.reselectProfileBaseBlocks()

    End Sub

    Private Sub CMD_AcadProfil_CreationTools6_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools6.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.transferProfileStyle()
    End Sub

    Private Sub CMD_AcadProfil_CreationTools0_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools0.Click
        ' Updating a profile uses the snapshot-before-gate pattern, so any message added after the
        ' snapshot is shown, even when the gate refuses.
        Dim lastMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        If AppGlobal.HMapCommandCanStart() Then AppGlobal.updateProfile()
        If lastMsg < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOMessaging.MessagesShow(lastMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub

    Private Sub CMD_AcadProfil_CreationTools8_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools8.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.disableProfile()
    End Sub

    Private Sub CMD_AcadProfil_CreationToolsA01_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationToolsA01.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.moveProfile()

    End Sub

    Private Sub CMD_AcadProfil_CreationTools9_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools9.Click
        If Not AppGlobal.HMapCommandCanStart() Then Exit Sub
        AppGlobal.exportProfileToAscii()
    End Sub


    Private Sub CMD_AcadProfil_CreationTools4_Click(sender As Object, e As EventArgs) Handles CMD_AcadProfil_CreationTools4.Click
        ' Adding manual profile points is started by name rather than through a direct AppGlobal
        ' call.
        AppGlobal.HMapCommandStartFromInternal("addManualProfilePoints")
    End Sub

    Private Sub CMD_Verkehr_LinienTest_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_LinienTest.Click
        ' Each traffic (Verkehr) button maps to exactly one command name. Whatever button names
        ' such as LinienTest or FlaechenTest1 suggest, the string alone decides which command
        ' runs.
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_Linie")
    End Sub

    Private Sub CMD_Verkehr_FlaechenTest1_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_FlaechenTest1.Click
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_Flaeche")
    End Sub

    Private Sub CMD_Verkehr_InsertBefestigung_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_InsertBefestigung.Click
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_Befestigung")
    End Sub
    Private Sub CMD_Verkehr_InsertBetrachtung_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_InsertBetrachtung.Click
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_Betrachtung")
    End Sub
    Private Sub CMD_Verkehr_InsertBodenText_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_InsertBodenText.Click
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_BodenText")
    End Sub
    Private Sub CMD_Verkehr_FlaechenTest0_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_FlaechenTest0.Click
        ' Although this button is named FlaechenTest0, it starts the Richtungspfeil command.
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_Richtungspfeil")
    End Sub
    Private Sub CMD_Verkehr_BasisPunkt_Zuweisungen_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_BasisPunkt_Zuweisungen.Click
        AppGlobal.HMapCommandStartFromInternal("zuweisenVerkehr_VZMastBetrachtung")
    End Sub
    Private Sub CMD_Verkehr_VerweisLinieDraw_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_VerweisLinieDraw.Click
        AppGlobal.HMapCommandStartFromInternal("zuweisenVerkehr_VerweisLinieDraw")
    End Sub


    Private Sub CMD_DrawVzBackgroundBlock_Click(sender As Object, e As EventArgs) Handles CMD_DrawVzBackgroundBlock.Click
        ' The three Vz block buttons differ only in the command name passed.
        AppGlobal.HMapCommandStartFromInternal("drawVzBackgroundBlock")
    End Sub

    Private Sub CMD_DrawVzGroupBlock_Click(sender As Object, e As EventArgs) Handles CMD_DrawVzGroupBlock.Click
        AppGlobal.HMapCommandStartFromInternal("drawVzGroupBlock")
    End Sub

    Private Sub CMD_DrawVzGroupEndBlock_Click(sender As Object, e As EventArgs) Handles CMD_DrawVzGroupEndBlock.Click
        AppGlobal.HMapCommandStartFromInternal("drawVzGroupEndBlock")
    End Sub

    Private Sub CMD_AcadBM_Explode1_Click(sender As Object, e As EventArgs) Handles CMD_AcadBM_Explode1.Click
        AppGlobal.HMapCommandStartFromInternal("explodeBM1")
    End Sub
    Private Sub CMD_Verkehr_ConvertBMtoBLOCK_Click(sender As Object, e As EventArgs) Handles CMD_Verkehr_ConvertBMtoBLOCK.Click
        ' Converting BM objects to blocks is started from the traffic tab through the same by-name
        ' path as explodeBM1.
        AppGlobal.HMapCommandStartFromInternal("convertBM2BLOCK")
    End Sub

    Private Sub CMD_AcadPF_Create_Click(sender As Object, e As EventArgs) Handles CMD_AcadPF_Create.Click
        AppGlobal.HMapCommandStartFromInternal("addVerkehrObj_ParkplatzFlaeche")
    End Sub

    Private Sub CMD_AcadPF_Explode_Click(sender As Object, e As EventArgs) Handles CMD_AcadPF_Explode.Click
        AppGlobal.HMapCommandStartFromInternal("explodeParkplatzFlaeche")
    End Sub


    Private Sub CMD_SkatInt_DBConnect0_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_DBConnect0.Click
        ' A HMapVerk_UseProgVersion value of 1 selects the HMapVerkDB_ command names and 2 selects
        ' HMapVerkDB2_. Any other value makes the click do nothing, with no message.
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_Login")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB2_Login")
        End If
    End Sub

    Private Sub CMD_SkatInt_DBConnect1_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_DBConnect1.Click
        ' Logout follows the same version switch as login, so login and logout go to the same
        ' command family as long as the setting stays unchanged.
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_Logout")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB2_Logout")
        End If
    End Sub

    Private Sub CMD_SkatInt_DBgetVZ_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_DBgetVZ.Click
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            ' With version 1, the date filter checkbox and date text are copied into
            ' HMapVerkDB.HMapVerkConfig before the query command starts, so the query sees the
            ' current UI values. The version 2 branch copies neither value.
            HMapVerkDB.HMapVerkConfig.QueryByDate = Me.CHK_SkatInt_DBgetVZ_DateCheck.Checked
            HMapVerkDB.HMapVerkConfig.QueryDateStr = Me.TXT_SkatInt_DBgetVZ_Date.Text
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_VZQueryFromDB")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB2_VZQueryFromDB")
        End If
    End Sub

    Private Sub CMD_SkatInt_VzSave_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_VzSave.Click
        ' Saving a VZ uses the same version switch as login, logout and query.
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_VZSave")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB2_VZSave")
        End If
    End Sub

    Private Sub CMD_SkatInt_VzDelete_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_VzDelete.Click
        ' Deleting a VZ follows the same version switch.
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_VZDelete")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            AppGlobal.HMapCommandStartFromInternal("HMapVerkDB2_VZDelete")
        End If
    End Sub

    Private Sub CMD_SkatInt_BmSave_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_BmSave.Click
        ' BM save has no version switch: it starts the HMapVerkDB_ name whatever the setting is.
        ' BM delete, element selection and the message display below do the same.
        AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_BmSave")
    End Sub

    Private Sub CMD_SkatInt_BmDelete_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_BmDelete.Click
        AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_BmDelete")
    End Sub

    Private Sub CMD_SkatInt_VZSelect_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_VZSelect.Click
        AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_selectSkatElements")
    End Sub

    Private Sub CMD_SkatInt_MsgShow_Click(sender As Object, e As EventArgs) Handles CMD_SkatInt_MsgShow.Click
        AppGlobal.HMapCommandStartFromInternal("HMapVerkDB_showMessagesSkatInt")
    End Sub

    Private Sub CMD_convertToColor_Click(sender As Object, e As EventArgs) Handles CMD_convertToColor.Click
        ' The grey-to-colour and colour-to-grey commands are started by name with no version
        ' switch.
        AppGlobal.HMapCommandStartFromInternal("HMapVerkehr_GreyToColor")
    End Sub

    Private Sub CMD_convertToGrey_Click(sender As Object, e As EventArgs) Handles CMD_convertToGrey.Click
        AppGlobal.HMapCommandStartFromInternal("HMapVerkehr_ColorToGrey")
    End Sub

    Private Sub CMD_VZNotLayerMatching_Click(sender As Object, e As EventArgs) Handles CMD_VZNotLayerMatching.Click
        ' This always starts the HMapVerkDB2_ command, whatever HMapVerk_UseProgVersion is set to.
        AppGlobal.HMapCommandStartFromInternal("HMapVerkDB2_getObjsWithWrongLayerFilters")
    End Sub

    Private Sub CMD_ProjectPoly_Click(sender As Object, e As EventArgs) Handles CMD_ProjectPoly.Click
        ' Version 1 starts ProjectPolyTo3D by name. Version 2 instead checks the gate and calls
        ' AppGlobal.projectPolyTo3D directly. Any other value does nothing.
        If My.Settings.HMapVerk_UseProgVersion = 1 Then
            AppGlobal.HMapCommandStartFromInternal("ProjectPolyTo3D")
        ElseIf My.Settings.HMapVerk_UseProgVersion = 2 Then
            If AppGlobal.HMapCommandCanStart() Then
                AppGlobal.projectPolyTo3D()
            End If
        End If
    End Sub

    Private Sub CMD_DGMVerschneidung_Click(sender As Object, e As EventArgs) Handles CMD_DGMVerschneidung.Click
        ' The DGM intersection button starts createDtmCutObject by name.
        AppGlobal.HMapCommandStartFromInternal("createDtmCutObject")
    End Sub

    Private Sub CMD_PointSearch_Click(sender As Object, e As EventArgs) Handles CMD_PointSearch.Click
        ' The point number is trimmed before the length test, so an empty or whitespace-only entry
        ' takes the no-number path. For example, "   " trims to "", length 0, so zoomToPoint_NoPNR
        ' is called; " 123 " trims to "123", which is passed to zoomToPoint.
        If TXT_Point_VorgabePNr.Text.Trim.Length <= 0 Then
            AppGlobal.zoomToPoint_NoPNR()
        Else
            AppGlobal.zoomToPoint(TXT_Point_VorgabePNr.Text.Trim, False, 1.0)
        End If
    End Sub

    Private Sub CMD_DKMAttsVisible_Click(sender As Object, e As EventArgs) Handles CMD_DKMAttsVisible.Click
        ' Showing DKM attributes is started by name with no gate in this handler.
        AppGlobal.HMapCommandStartFromInternal("HMapDkmAttVisible")
    End Sub


    Private Sub COMB_SurveyCodingFileName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_SurveyCodingFileName.SelectedIndexChanged
        ' The combo box's current text is written to the setting on every index change. In
        ' WinForms this includes changes made from code, not only user picks.
        My.Settings.HMapSurveyCoding_LastConfig = COMB_SurveyCodingFileName.Text
    End Sub

    Private Sub CMD_SurveyCodingDraw_Point_Click(sender As Object, e As EventArgs) Handles CMD_SurveyCodingDraw_Point.Click
        ' The three survey coding buttons differ only in the command name: points, lines, or both.
        AppGlobal.HMapCommandStartFromInternal("drawPointsSurveyCoded")
    End Sub
    Private Sub CMD_SurveyCodingDraw_Line_Click(sender As Object, e As EventArgs) Handles CMD_SurveyCodingDraw_Line.Click
        AppGlobal.HMapCommandStartFromInternal("drawLinesSurveyCoded")
    End Sub

    Private Sub CMD_SurveyCodingDraw_PointAndLine_Click(sender As Object, e As EventArgs) Handles CMD_SurveyCodingDraw_PointAndLine.Click
        AppGlobal.HMapCommandStartFromInternal("drawPointsAndLinesSurveyCoded")
    End Sub


    Private Sub COMB_AcadBemStil_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_AcadBemStil.SelectedIndexChanged
        Dim dimStyleCombStr As String = COMB_AcadBemStil.Text
        ' The selected entry's text is split on "." by TORTERIO_StringPart with index -1. That
        ' part is trimmed and stored as the Sperrmass dimension style name.
        Dim dimStyleName As String = TORTERIOString.TORTERIO_StringPart(dimStyleCombStr, -1, ".").Trim
        My.Settings.HMapDim_StyleNameSperrmass = dimStyleName
    End Sub

    Private Sub CMD_DWGProperties_ScaleListEdit_Click(sender As Object, e As EventArgs) Handles CMD_DWGProperties_ScaleListEdit.Click
        ' The scale list editor is opened through F_HMapScaleListEdit.showFormObj, with True
        ' passed as its argument.
        F_HMapScaleListEdit.showFormObj(True)
    End Sub

    Private Sub PG_HMapMain_SelectedObjectsChanged(sender As Object, e As EventArgs) Handles PG_HMapMain.SelectedObjectsChanged
        ' Whenever the property grid's selected objects change, the grid itself is handed to
        ' HMapSelection.PGSelectedObjectsChanged.
        HMapSelection.PGSelectedObjectsChanged(PG_HMapMain)
    End Sub

End Class

#End If
