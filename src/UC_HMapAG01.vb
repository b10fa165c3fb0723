' Builds a two-level command menu. Enabled main-toolbar buttons pick a command group, and the sub
' toolbar then shows only the enabled buttons tagged with that group. Choosing a sub button
' constructs the matching HMapClassesAG settings object, which fills PG_CommandSettings and
' TXT_CommandName. When the grid's selected object changes, its type is mapped back to a sub
' button, so the menu follows the grid. The start buttons raise CommandStarted with the group and
' command parsed from the item Tags, then call startCommandGlobal. Menu side, text-or-image
' display and click-or-hover mode are read from and saved to My.Settings.
Imports System.ComponentModel
Public Class UC_HMapAG01

    ''' <summary>
    ''' Written only by the MenuUseWithClick setter, as the negation of its value; the click
    ''' handlers do not consult it, so a click activates an item in either mode.
    ''' </summary>
    Private pReactWithMouseHover As Boolean = True ' (Umkehr-Logik) -wenn false -> reagiert erst, wenn Item angeklickt wurde

    Private Const reactWithMouseClick As Boolean = True


    ''' <summary>
    ''' Placeholder shown in TXT_CommandName whenever the grid's selection changes, until a matching
    ''' command overwrites it.
    ''' </summary>
    Public Const CommandNameNull As String = "---"

    ''' <summary>
    ''' CommandProperties is ByRef, so a handler can replace the object that is later handed to
    ''' startCommandGlobal (see CMD_CommandStartTop_Click).
    ''' </summary>
    Public Event CommandStarted(CommandGroup As String, CommandName As String, ByRef CommandProperties As Object)

    ''' <summary>
    ''' True until the end of the Load handler; while it is set, the three CheckedChanged handlers
    ''' do not push checkbox values into the properties, so loading settings does not write them
    ''' straight back.
    ''' </summary>
    Private pIsLoading As Boolean = True
    Private pMenuSide As Integer = 0 '0: links, 1: rechts

    ''' <summary>
    ''' Wires the toolbar buttons, applies the stored settings, then opens the TB_Drawing group.
    ''' That last step comes after pIsLoading is cleared and shows only that group's sub buttons; no
    ''' sub command is selected yet.
    ''' </summary>
    Private Sub UC_HMapAG01_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        For Each TBItem As ToolStripItem In TS_Main.Items
            Select Case True
                Case TypeOf TBItem Is ToolStripButton
                    Dim TB As ToolStripButton = TBItem
                    ' A disabled main button is hidden and gets no handlers, so it can never
                    ' select its group.
                    If TBItem.Enabled Then
                        AddHandler TB.MouseEnter, AddressOf TBMain_ItemActivate_MouseHover
                        AddHandler TB.Click, AddressOf TBMain_ItemActivate_MouseClick
                    Else
                        TBItem.Visible = False
                    End If


                Case Else

            End Select
        Next

        ' Sub buttons are hooked whether enabled or not; updateMenuSUB keeps the disabled ones
        ' hidden, so they cannot be hovered or clicked.
        For Each TBItem As ToolStripItem In TS_Sub.Items
            Select Case True
                Case TypeOf TBItem Is ToolStripButton
                    Dim TB As ToolStripButton = TBItem
                    AddHandler TB.MouseEnter, AddressOf TBSub_ItemActivate_MouseHover
                    AddHandler TB.Click, AddressOf TBSub_ItemActivate_MouseClick

                Case Else

            End Select
        Next

        ' DOC-Links
        CHK_MenuSideLeft.Checked = My.Settings.HMapAG_UC_MenuSideLeft
        ' The setter is called directly because the checkbox change above was ignored while
        ' pIsLoading is True. The setter only acts when the dock side actually changes.
        MenuSideLeft = My.Settings.HMapAG_UC_MenuSideLeft
        ' DOC-As-Letter
        CHK_MenuMainAsLetter.Checked = My.Settings.HMapAG_UC_MenuMainAsLetter
        MenuMainAsLetter = My.Settings.HMapAG_UC_MenuMainAsLetter

        ' No checkbox line is needed here, since the MenuUseWithClick setter sets
        ' CHK_MenuUseWithClick itself.
        MenuUseWithClick = My.Settings.HMapAG_UC_MenuUseWithClick

        pIsLoading = False

        TBMain_ItemActivate(TB_Drawing, Nothing)


    End Sub

    ''' <summary>
    ''' Reads the side from TS_Main's dock rather than from the setting. The setter moves TS_Main,
    ''' PAN_MenDist1 and TS_Sub together and saves the setting only when the side really changes.
    ''' </summary>
    Public Property MenuSideLeft() As Boolean
        Get
            Return (TS_Main.Dock = DockStyle.Left)
        End Get
        Set(ByVal value As Boolean)
            ' If TS_Main is docked neither Left nor Right, neither branch matches, and nothing
            ' changes or is saved.
            If TS_Main.Dock = DockStyle.Left AndAlso Not value Then
                TS_Main.Dock = DockStyle.Right
                PAN_MenDist1.Dock = DockStyle.Right
                TS_Sub.Dock = DockStyle.Right
                My.Settings.HMapAG_UC_MenuSideLeft = value
                My.Settings.Save()
            ElseIf TS_Main.Dock = DockStyle.Right AndAlso value Then
                TS_Main.Dock = DockStyle.Left
                PAN_MenDist1.Dock = DockStyle.Left
                TS_Sub.Dock = DockStyle.Left
                My.Settings.HMapAG_UC_MenuSideLeft = value
                My.Settings.Save()
            End If

        End Set
    End Property

    Private Sub CHK_MenuSideLeft_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_MenuSideLeft.CheckedChanged
        If Not pIsLoading Then MenuSideLeft = CHK_MenuSideLeft.Checked
    End Sub

    ''' <summary>
    ''' The getter returns the checkbox, not the buttons' actual DisplayStyle. The setter switches
    ''' every main ToolStripButton to text only (True) or image only (False); other item types are
    ''' left alone.
    ''' </summary>
    Public Property MenuMainAsLetter() As Boolean
        Get
            Return CHK_MenuMainAsLetter.Checked
        End Get
        Set(ByVal value As Boolean)
            If value Then
                For Each TBItem As ToolStripItem In TS_Main.Items
                    Select Case True
                        Case TypeOf TBItem Is ToolStripButton
                            Dim TB As ToolStripButton = TBItem
                            TB.DisplayStyle = ToolStripItemDisplayStyle.Text

                        Case Else

                    End Select
                Next
            Else

                For Each TBItem As ToolStripItem In TS_Main.Items
                    Select Case True
                        Case TypeOf TBItem Is ToolStripButton
                            Dim TB As ToolStripButton = TBItem
                            TB.DisplayStyle = ToolStripItemDisplayStyle.Image

                        Case Else

                    End Select
                Next

            End If
            ' Unlike MenuSideLeft, this saves on every assignment, even when the value is
            ' unchanged.
            My.Settings.HMapAG_UC_MenuMainAsLetter = value
            My.Settings.Save()
        End Set
    End Property

    Private Sub CHK_MenuMainAsLetter_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_MenuMainAsLetter.CheckedChanged
        If Not pIsLoading Then MenuMainAsLetter = CHK_MenuMainAsLetter.Checked
    End Sub


    Public Property MenuUseWithClick() As Boolean
        Get
            Return CHK_MenuUseWithClick.Checked
        End Get
        Set(ByVal value As Boolean)
            pReactWithMouseHover = Not value
            CHK_MenuUseWithClick.Checked = value
            My.Settings.HMapAG_UC_MenuUseWithClick = value
            My.Settings.Save()
        End Set
    End Property

    Private Sub CHK_UseClickForMenu_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_MenuUseWithClick.CheckedChanged
        If Not pIsLoading Then MenuUseWithClick = CHK_MenuUseWithClick.Checked
    End Sub


    ''' <summary>
    ''' Only FixedSingle counts as shown; any other border style reads as False.
    ''' </summary>
    <DisplayName("Border show")> _
    <Description("Outer border set to visible/invisible")> _
    Public Property showBorder() As Boolean
        Get
            Return PAN_OuterBorder.BorderStyle = BorderStyle.FixedSingle
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If PAN_OuterBorder.BorderStyle <> BorderStyle.FixedSingle Then
                    PAN_OuterBorder.BorderStyle = BorderStyle.FixedSingle
                End If
            Else
                If PAN_OuterBorder.BorderStyle <> BorderStyle.None Then
                    PAN_OuterBorder.BorderStyle = BorderStyle.None
                End If
            End If
        End Set
    End Property

#Region "Menu Actions"

    ''' <summary>
    ''' The last main and sub items activated. CMD_CommandStartTop_Click turns them into the group
    ''' and command names of CommandStarted.
    ''' </summary>
    Private pMenMainSelected As ToolStripItem = Nothing
    Private pMenSubSelected As ToolStripItem = Nothing

    ''' <summary>
    ''' Hover activation takes effect only when click mode is off; the click handler below always
    ''' activates.
    ''' </summary>
    Private Sub TBMain_ItemActivate_MouseHover(sender As Object, e As EventArgs)

        If pReactWithMouseHover Then
            TBMain_ItemActivate(sender, e)
        End If

    End Sub
    Private Sub TBMain_ItemActivate_MouseClick(sender As Object, e As EventArgs)

        TBMain_ItemActivate(sender, e)

    End Sub

    ''' <summary>
    ''' Any ToolStripItem sender becomes the selected main item, and its group's sub buttons are
    ''' shown. Any other sender, including Nothing, clears both selections. Switching groups here
    ''' does not reset pMenSubSelected.
    ''' </summary>
    Private Sub TBMain_ItemActivate(sender As Object, e As EventArgs)

        Dim TB As ToolStripItem = TryCast(sender, ToolStripItem)

        If TB IsNot Nothing Then

            pMenMainSelected = TB

            updateMenuSUB(TB)

        Else

            pMenMainSelected = Nothing
            pMenSubSelected = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Shows a sub item only if its Tag group equals MainItem's group and it is enabled. Layout is
    ''' suspended so the toolbar is rearranged once instead of once per item.
    ''' </summary>
    Private Sub updateMenuSUB(ByRef MainItem As ToolStripItem)

        TS_Sub.SuspendLayout()

        For Each SubItem As ToolStripItem In TS_Sub.Items

            If matchesSubToMain(SubItem, MainItem) Then
                If SubItem.Enabled Then
                    SubItem.Visible = True
                Else
                    SubItem.Visible = False
                End If
            Else
                SubItem.Visible = False
            End If
        Next

        TS_Sub.ResumeLayout()

    End Sub

    Private Sub TBSub_ItemActivate_MouseHover(sender As Object, e As EventArgs)

        If pReactWithMouseHover Then
            TBSub_ItemActivate(sender, e)
        End If

    End Sub


    Private Sub TBSub_ItemActivate_MouseClick(sender As Object, e As EventArgs)

        TBSub_ItemActivate(sender, e)

    End Sub

    ''' <summary>
    ''' Re-entrancy guard for the sub-activation overload below. A nested call made while a command
    ''' object is being built, for example through PG_CommandSettings_SelectedObjectsChanged, which
    ''' calls back into that overload, returns without doing anything.
    ''' </summary>
    Private pTBItemActiveACTIVE As Boolean = False
    ''' <summary>
    ''' The sender is passed as the ToolStripItem argument; the activation counts as a menu choice
    ''' that updates more than the command name.
    ''' </summary>
    Private Sub TBSub_ItemActivate(sender As Object, e As EventArgs)

        TBSub_ItemActivate(sender, False, HMapClassesAG.ValueSource.FromMenu)

    End Sub

    Private Sub TBSub_ItemActivate(TBItem As ToolStripItem, updateCommandNameOnly As Boolean, changeSource As HMapClassesAG.ValueSource)

        If Not pTBItemActiveACTIVE Then

            pTBItemActiveACTIVE = True

            pMenSubSelected = TBItem
            ' Commands are dispatched on the sub button's Name, compared against the designer
            ' controls' names. Each constructed object receives the grid, the name text box and
            ' the change source, and setPropertyGridContent does the filling.
            Select Case pMenSubSelected.Name
                Case TB_Drawing_SUB01_DrawingInitialize.Name
                    Dim AG As New HMapClassesAG.AGInitDwg(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB01_Info.Name
                    Dim AG As New HMapClassesAG.AGAbout(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)

                Case TB_Drawing_SUB02_PointFilter.Name
                    Dim AG As New HMapClassesAG.AGPunktFilter(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointImport.Name
                    Dim AG As New HMapClassesAG.AGPunktImport(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointExport.Name
                    Dim AG As New HMapClassesAG.AGPunktExport(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointManipulate.Name
                    Dim AG As New HMapClassesAG.AGBlockManip(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointCheck.Name
                    Dim AG As New HMapClassesAG.AGPunktCheck(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointList.Name
                    Dim AG As New HMapClassesAG.AGPunktListe(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointZoom.Name
                    Dim AG As New HMapClassesAG.AGPunktZoom(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB02_PointUseForCoordinateInput.Name
                    Dim AG As New HMapClassesAG.AGPunktUseForCoordinateInput(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)

                Case TB_Drawing_SUB04_BlockInsert.Name
                    Dim AG As New HMapClassesAG.AGPunkt(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB04_BlockRotate.Name
                    Dim AG As New HMapClassesAG.AGBlockRotate(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB04_BlockScale.Name
                    Dim AG As New HMapClassesAG.AGBlockScale(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB04_BlockInsertOnPolyline.Name
                    Dim AG As New HMapClassesAG.AGBlockAlongCurve(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB04_BlockZtoH.Name
                    Dim AG As New HMapClassesAG.AGPunktZtoH(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly)
                Case TB_Drawing_SUB04_BlockInterpolate.Name
                    Dim AG As New HMapClassesAG.AGPunktInterpolate(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB04_DrawOrder.Name
                    Dim AG As New HMapClassesAG.AGPunktDrawOrder(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")

                Case TB_Drawing_SUB05_DrawBoeschung.Name
                    Dim AG As New HMapClassesAG.AGBoesch(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB05_DrawMauer.Name
                    Dim AG As New HMapClassesAG.AGMauer(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB05_DrawTreppe.Name
                    Dim AG As New HMapClassesAG.AGTreppe(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB05_DrawZaun.Name
                    Dim AG As New HMapClassesAG.AGZaun(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB05_Draw3DPolyFrom2D.Name
                    Dim AG As New HMapClassesAG.AGDraw3Dfrom2D(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB05_DrawDimensionByPoint.Name
                    Dim AG As New HMapClassesAG.AGDimCreate01(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB05_DrawDimensionByPolyline.Name
                    Dim AG As New HMapClassesAG.AGDimCreate02(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")

                Case TB_Drawing_SUB06_CalcKleinpunkt.Name
                    Dim AG As New HMapClassesAG.AGPunktKlein(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")

                Case TB_Drawing_SUB07_ToolsTextScale.Name
                    Dim AG As New HMapClassesAG.AGTextScale(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB07_ToolsTextUnderline.Name
                    Dim AG As New HMapClassesAG.AGTextUnderline(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB07_ToolsTextLesbar.Name
                    Dim AG As New HMapClassesAG.AGTextLesbar(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")

                Case TB_Drawing_SUB09_DgmCreate01.Name
                    Dim AG As New HMapClassesAG.AGDgmCreate01(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB09_DgmBreaklineUpdate.Name
                    Dim AG As New HMapClassesAG.AGDgmBreaklineUpdate(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB09_ProfileCreate.Name
                    Dim AG As New HMapClassesAG.AGProfileCreate(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB09_ProfileMove.Name
                    Dim AG As New HMapClassesAG.AGProfileMove(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")
                Case TB_Drawing_SUB09_ProfileUpdate.Name
                    Dim AG As New HMapClassesAG.AGProfileUpdate(PG_CommandSettings, TXT_CommandName, changeSource)
                    AG.setPropertyGridContent(updateCommandNameOnly, "")

                ' A sub item with no matching case empties the grid and its Tag.
                Case Else
                    PG_CommandSettings.SelectedObject = Nothing
                    PG_CommandSettings.Tag = Nothing
            End Select

            ' Reset only on the normal path through the Select above.
            pTBItemActiveACTIVE = False
        End If

    End Sub

    ''' <summary>
    ''' Shared across all instances and filled on first use. If getObjectCommandNames returns
    ''' Nothing, it is asked again on the next selection change.
    ''' </summary>
    Private Shared pObjectToCommandList As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Keeps the menu in step with the grid. It maps the first selected object's type to a command,
    ''' finds the sub button carrying that command and the first main item of its group, shows that
    ''' group, and activates the sub button in name-only mode.
    ''' </summary>
    Private Sub PG_CommandSettings_SelectedObjectsChanged(sender As Object, e As EventArgs) Handles PG_CommandSettings.SelectedObjectsChanged
        TXT_CommandName.Text = CommandNameNull

        If PG_CommandSettings.SelectedObjects Is Nothing OrElse PG_CommandSettings.SelectedObjects.Length <= 0 Then


        Else
            If pObjectToCommandList Is Nothing Then
                pObjectToCommandList = HMapClassesAG.getObjectCommandNames()
            End If

            If pObjectToCommandList IsNot Nothing Then

                ' Only the first selected object decides the command, even when several are
                ' selected.
                Dim objectFullName = PG_CommandSettings.SelectedObjects(0).GetType.FullName

                If pObjectToCommandList.ContainsKey(objectFullName) Then
                    Dim sMatchingCommand = pObjectToCommandList(objectFullName).ToString
                    Dim bDone = False
                    For Each SubItem As ToolStripItem In TS_Sub.Items
                        ' The exact-type test skips separators and other items, and also any
                        ' subclass of ToolStripButton.
                        If SubItem.GetType.Equals(GetType(ToolStripButton)) Then
                            Dim sSubItemCommand = getCommandItemString(SubItem)
                            ' sSubItemCommand is always upper case (see getCommandItemString), so
                            ' a dictionary value containing lower-case letters never matches here.
                            If sSubItemCommand = sMatchingCommand Then
                                Dim sSubItemGroup = getCommandGroupString(SubItem)
                                For Each MainItem As ToolStripItem In TS_Main.Items
                                    If matchesSubToMain(SubItem, MainItem) Then
                                        ' Only the sub toolbar's visibility and pMenSubSelected
                                        ' change on this path; pMenMainSelected keeps the main
                                        ' item last activated by hover or click.
                                        updateMenuSUB(MainItem)
                                        TBSub_ItemActivate(SubItem, True, HMapClassesAG.ValueSource.FromSelectedObject)
                                        bDone = True
                                        ' Leaves the inner loop; bDone then ends the outer loop
                                        ' after the first match.
                                        GoTo Done
                                    End If
                                Next

                            End If
                        End If
Done:
                        If bDone Then Exit For

                    Next

                End If
            End If

            ' Runs for every non-empty selection, whether or not a matching menu command was
            ' found.
            HMapSelection.PGSelectedObjectsChanged(PG_CommandSettings)

        End If

    End Sub

    Private Sub PG_CommandSettings_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PG_CommandSettings.PropertyValueChanged
        HMapSelection.PGPropertyValueChanged(PG_CommandSettings)
    End Sub

    ''' <summary>
    ''' Both start buttons share this handler. The group and command come from the Tags of the last
    ''' selected main and sub items; either is an empty string when that item is Nothing.
    ''' </summary>
    Private Sub CMD_CommandStartTop_Click(sender As Object, e As EventArgs) Handles CMD_CommandStartTop.Click, CMD_CommandStartBottom.Click

        Debug.Print("Autograf Command Start: " & getCommandGroupString(pMenMainSelected) & " / " & getCommandItemString(pMenSubSelected))


        ' SelectedObject is a property passed to a ByRef parameter, so VB writes back whatever a
        ' handler left in CommandProperties before the next line runs.
        RaiseEvent CommandStarted(getCommandGroupString(pMenMainSelected), getCommandItemString(pMenSubSelected), PG_CommandSettings.SelectedObject)

        HMapClassesAG.HMapClassBaseAG.startCommandGlobal(PG_CommandSettings, TXT_CommandName)
    End Sub

#End Region

    ''' <summary>
    ''' Two items match when their Tag groups are equal. Items without a Tag both yield an empty
    ''' string, so they match each other.
    ''' </summary>
    Private Function matchesSubToMain(ByRef TBSubItem As ToolStripItem, ByRef TBMainItem As ToolStripItem) As Boolean


        Return getCommandGroupString(TBSubItem) = getCommandGroupString(TBMainItem)

    End Function

    ''' <summary>
    ''' Returns the upper-cased text before the first comma or semicolon in the Tag. For example,
    ''' "Drawing,PointFilter" becomes "DRAWING;POINTFILTER"; IndexOf gives 7, and Mid(…, 1, 7)
    ''' returns "DRAWING". A Tag with no separator is returned whole, and a missing item or Tag
    ''' gives "".
    ''' </summary>
    Private Function getCommandGroupString(ByRef TBItem As ToolStripItem) As String

        Dim Ret As String = ""

        If TBItem IsNot Nothing AndAlso TBItem.Tag IsNot Nothing Then

            Dim StrTemp As String = TBItem.Tag.ToString.Replace(",", ";").ToUpper

            If StrTemp.Contains(";") Then

                ' IndexOf is zero-based and Mid one-based, so using the index as the length takes
                ' exactly the characters before the separator.
                Ret = Mid(StrTemp, 1, StrTemp.IndexOf(";"))

            Else
                Ret = StrTemp.ToUpper
            End If

        End If

        Return Ret

    End Function

    ''' <summary>
    ''' Returns the upper-cased second field of the Tag. For example, "DRAWING;POINTFILTER;X" has
    ''' IndexOf 7, Mid from 9 gives "POINTFILTER;X", and the second cut leaves "POINTFILTER". A Tag
    ''' without a separator, or one that ends with its first separator (such as "A;"), gives "".
    ''' </summary>
    Private Function getCommandItemString(ByRef TBItem As ToolStripItem) As String

        Dim Ret As String = ""

        If TBItem IsNot Nothing AndAlso TBItem.Tag IsNot Nothing Then

            Dim StrTemp As String = TBItem.Tag.ToString.Replace(",", ";").ToUpper

            If StrTemp.Contains(";") Then

                ' The +2 turns the zero-based index of the separator into the one-based position
                ' just after it.
                Ret = Mid(StrTemp, StrTemp.IndexOf(";") + 2)
                If Ret.Contains(";") Then Ret = Mid(Ret, 1, Ret.IndexOf(";"))

            Else
                Ret = ""
            End If

        End If

        Return Ret

    End Function

End Class
