' Drives a user control that lets the user pick a database version, reload its table list, run
' geometry queries into the current drawing and choose templates, and it saves most choices to
' My.Settings as soon as they change. Load restores the saved UI state, publishes the instance
' through the shared property and then fills the database combo. Selecting an entry there saves
' its bracketed ID and calls DbTreeRefresh, which loads the table names into the filter combo and
' saves info to the current ValisDoc. The query buttons pass the chosen mode flags and filter
' values to ValisDoc.queryItemsFromDB. Most handlers note the last message ID before they start
' and afterwards show only the messages added since then.
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports Bricscad.ApplicationServices.Application
Imports System.Windows.Forms
Imports Teigha
Imports Teigha.DatabaseServices
Imports HMapHelper
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOTools.DebugHMap
Imports TORTERIO.HMap.HMapValis2_AdminTables
Imports TORTERIO.HMap.DwgConnect
Imports TORTERIO.HMap.DatacontainerValis
Imports HMapValis2
Imports System.ComponentModel
Imports AsciiDb
Imports System.IO
Imports Acad = BricscadApp.AcadApplication
Imports BricscadApp
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports BricscadDb
Imports TORTERIO.HMap.TORTERIONonGridLib

Partial Public Class UC_ValisMain
    Inherits UserControl

    ''' <summary>
    ''' Restores panel, toolbar and combo state from settings, then sets pSharedInstance and fills
    ''' the database list. Setting controls here raises their change handlers, which save the same
    ''' values back. pSharedInstance is set before the refresh so that shared members such as
    ''' setMassstabText and the table-name properties work from then on. pIsInitializing is cleared
    ''' only at the end, so the refresh does not show its messages while loading.
    ''' </summary>
    Private Sub UC_ValisMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CHK_01_PanVisible_DbSelect.Checked = My.Settings.VALIS_UI_DbSelect_PanelMinimized
        CHK_03_PanVisible_DbConnectionDetails.Checked = My.Settings.VALIS_UI_DbConnectionDetails_PanelMinimized
        CHK_04_PanVisible_AsciiConfigDetails.Checked = My.Settings.VALIS_UI_AsciiConfigDetails_PanelMinimized
        CHK_04_PanVisible_PlotFunctions.Checked = My.Settings.VALIS_UI_PlotFunctions_PanelMinimized

        ' Values 0, 1 and 2 select the images of TS01_MSy_PSn, TS01_MSn_PSy and TS01_MSy_PSy,
        ' which are the same values TS01_MSy_PSn_Click stores. Any other value leaves the designer
        ' image in place.
        Select Case My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace
            Case 0
                TS01_ModelSpacePaperSpace.Image = TS01_MSy_PSn.Image
            Case 1
                TS01_ModelSpacePaperSpace.Image = TS01_MSn_PSy.Image
            Case 2
                TS01_ModelSpacePaperSpace.Image = TS01_MSy_PSy.Image
        End Select
        ' Value 0 is the GIS-only choice that drawGisOnly tests for; value 1 uses the image of
        ' TS01_GISy_CADy.
        Select Case My.Settings.VALIS_QRY_Geom_GIS_CAD
            Case 0
                TS01_GIS_CAD.Image = TS01_GISy_CADn.Image
            Case 1
                TS01_GIS_CAD.Image = TS01_GISy_CADy.Image
        End Select
        ' The setting is a comma-separated list of paths, and paths whose file no longer exists
        ' are dropped. For example, "a.dwt,b.dwt" with b.dwt missing adds only a.dwt.
        If Not (String.IsNullOrEmpty(My.Settings.VALIS_PlotTemplatesPrevious)) Then
            Dim PlotTemplatesTemp As New List(Of String)
            For Each TemplateFile As String In My.Settings.VALIS_PlotTemplatesPrevious.Split(","c)
                If My.Computer.FileSystem.FileExists(TemplateFile) Then
                    PlotTemplatesTemp.Add(TemplateFile)
                End If
            Next
            If PlotTemplatesTemp.Count > 0 Then
                COMB04_PlotTemplate.Items.AddRange(PlotTemplatesTemp.ToArray)
            End If
        End If
        ' The previously chosen template is restored by value, so it must match a list entry
        ' exactly.
        If Not (String.IsNullOrEmpty(My.Settings.VALIS_PlotTemplateSelected)) Then
            COMB04_PlotTemplate.SelectedItem = My.Settings.VALIS_PlotTemplateSelected
        End If

        '*** Load possible Tempaltes for user to select and use for creation a new DWG based on Template
        Dim listTemplates As List(Of String) = getTemplates()
        ' Templates are listed by file name only. The last used name is matched without regard to
        ' case, so "Plan.DWG" matches a setting of "plan.dwg"; if nothing matches, index 0 is
        ' used. Setting SelectedIndex raises the change handler, which saves the selected name
        ' back.
        If listTemplates IsNot Nothing AndAlso listTemplates.Count > 0 Then
            Dim indexActiveItem As Integer = 0
            For Each TemplateFile As String In listTemplates
                Dim Name_Template As String = My.Computer.FileSystem.GetFileInfo(TemplateFile).Name
                COMB_02_NewTemplateFile.Items.Add(Name_Template)
                If Name_Template.ToUpper = My.Settings.VALIS_TemplateFileLast.ToUpper Then
                    indexActiveItem = COMB_02_NewTemplateFile.Items.Count - 1
                End If
            Next
            COMB_02_NewTemplateFile.SelectedIndex = indexActiveItem
        End If

        Dim IndexQueryFunction As Integer = 0
        ' Query functions are added in pQryFunctions order. CMD_02_QueryFunction_Execute_Click
        ' picks its action by selected index, so this order decides which query runs. The last
        ' used entry is matched exactly.
        For Each QryFunctionString As String In pQryFunctions
            COMB_02_QueryFunction.Items.Add(QryFunctionString)
            If QryFunctionString = My.Settings.VALIS_QRY_FunctionLast Then
                IndexQueryFunction = COMB_02_QueryFunction.Items.Count - 1
            End If
        Next
        If COMB_02_QueryFunction.Items.Count > 0 Then
            COMB_02_QueryFunction.SelectedIndex = IndexQueryFunction
        End If

        If Not (String.IsNullOrWhiteSpace(My.Settings.VALIS_QRY_FilterValue)) Then
            TXT_02_QueryFilter_Value.Text = My.Settings.VALIS_QRY_FilterValue
        End If

        ' Fills the scale combo through the main UI helper and copies the main UI's current index.
        ' The TextChanged handler then writes the text back to the main UI combo.
        Call UC_HMapMainUI.setScaleComboContent(COMB_ValisMassStab)
        COMB_ValisMassStab.SelectedIndex = HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab.SelectedIndex

        pSharedInstance = Me

        ' Filling the database list selects an entry, which loads the table list through the
        ' SelectedIndexChanged handler of COMB_01_DbSelect.
        Call CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)

        pIsInitializing = False



    End Sub

    ''' <summary>
    ''' Collects *.dwg and *.dwt files lying directly in the template folder resolved by
    ''' AppGlobal.HMapDirName; subfolders are not searched. A missing or empty folder adds an error
    ''' message and returns an empty list, not Nothing.
    ''' </summary>
    Private Function getTemplates() As List(Of String)
        Dim listResults As New List(Of String)
        Dim HMapTemplateFolder_Verbau As String = AppGlobal.HMapDirName(My.Settings.VALIS_TemplateFolder)
        If My.Computer.FileSystem.DirectoryExists(HMapTemplateFolder_Verbau) Then
            Dim listVerbauTemplates As ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(HMapTemplateFolder_Verbau, FileIO.SearchOption.SearchTopLevelOnly, {"*.dwg", "*.dwt"})
            If listVerbauTemplates IsNot Nothing AndAlso listVerbauTemplates.Count > 0 Then
                listResults = listVerbauTemplates.ToList
            Else
                TORTERIOMessaging.MessageAdd2("Fehler: Verzeichnis für Vorlagen enthält keine Vorlagedateien")
            End If
        Else
            TORTERIOMessaging.MessageAdd2("Fehler: kein Verzeichnis für Vorlagen definiert")
        End If
        Return listResults
    End Function

    ''' <summary>
    ''' This handler and the three below save each change to settings at once, including changes
    ''' made in code during Load and DbTreeRefresh.
    ''' </summary>
    Private Sub COMB_02_QueryFunction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_QueryFunction.SelectedIndexChanged
        My.Settings.VALIS_QRY_FunctionLast = COMB_02_QueryFunction.Text
        My.Settings.Save()
    End Sub

    Private Sub COMB_02_NewTemplateFile_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_NewTemplateFile.SelectedIndexChanged
        My.Settings.VALIS_TemplateFileLast = COMB_02_NewTemplateFile.Text
        My.Settings.Save()
    End Sub

    Private Sub COMB_02_QryFilterTablename_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_02_QryFilterTablename.SelectedIndexChanged
        My.Settings.VALIS_QRY_FilterTableName = COMB_02_QryFilterTablename.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Saves on every keystroke.
    ''' </summary>
    Private Sub TXT_02_QueryFilter_TextChanged(sender As Object, e As EventArgs) Handles TXT_02_QueryFilter_Value.TextChanged
        My.Settings.VALIS_QRY_FilterValue = TXT_02_QueryFilter_Value.Text
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Lets other code set the scale text on the open control, and it needs Load to have set
    ''' pSharedInstance first. The text is assigned only when it differs, so TextChanged, which
    ''' pushes the value to the scale combo of HMapMainUI, does not fire when nothing changed.
    ''' </summary>
    Friend Shared Sub setMassstabText(ByVal NewText As String)
        If pSharedInstance.COMB_ValisMassStab.Text <> NewText Then
            pSharedInstance.COMB_ValisMassStab.Text = NewText
        End If
    End Sub
    Private Sub COMB_ValisMassStab_TextChanged(sender As Object, e As EventArgs) Handles COMB_ValisMassStab.TextChanged
        HMapLoad.HMapMainUI.COMB_DWGProperties_MassStab.Text = COMB_ValisMassStab.Text
    End Sub


    Public Shared ReadOnly Property SharedInstance As UC_ValisMain
        Get
            Return pSharedInstance
        End Get
    End Property

    Public Shared Property SharedValisDocCurrent As ValisDoc
        Get
            Return pSharedValisDocCurrent
        End Get
        Set(value As ValisDoc)
            pSharedValisDocCurrent = value
        End Set
    End Property

    Public Shared ReadOnly Property ValisIsInitializing As Boolean
        Get
            Return pIsInitializing
        End Get
    End Property

    ''' <summary>
    ''' Both table-name lists are read from the shared instance rather than from Me, so every
    ''' instance returns the lists of the instance set in Load.
    ''' </summary>
    Public ReadOnly Property TableNames_Objects As List(Of String)
        Get
            Return SharedInstance.pTableNames_Objects
        End Get
    End Property
    Public ReadOnly Property TableNames_Gis As List(Of String)
        Get
            Return SharedInstance.pTableNames_Gis
        End Get
    End Property

    ''' <summary>
    ''' Also runs for the toolbar refresh button. An entry like "Proj [12]" is split at "[" and the
    ''' "]" is removed, giving 12. Only positive IDs are saved as the last selected database; Val
    ''' returns 0 for text it cannot parse, and 0 is not saved. The table list is then reloaded
    ''' without resetting the connection.
    ''' </summary>
    Private Sub COMB_01_PlotViewSelect_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB_01_DbSelect.SelectedIndexChanged, TS01_CMD_Refresh.Click
        Dim LastErrorMessageID As Long = MessagesLastID()
        Dim Select_VersionNumber As Integer = -1
        If COMB_01_DbSelect.Text.Contains("[") Then
            Select_VersionNumber = CInt(Val(COMB_01_DbSelect.Text.Split("["c)(1).Replace("]", "")))
            If Select_VersionNumber > 0 Then
                My.Settings.VALIS_SQL_DbLastSelectedID = Select_VersionNumber
                My.Settings.Save()
            End If
        End If

        Call DbTreeRefresh(False, False, True)

        ' Messages are shown only when the handler was raised with a sender and new messages were
        ' added since it started.
        If Not sender Is Nothing AndAlso LastErrorMessageID < MessagesLastID() Then
            TORTERIOMessaging.MessagesShow(LastErrorMessageID, , , False, False)
        End If


    End Sub
    ''' <summary>
    ''' Reloads the table names of the selected database version into the filter combo and saves
    ''' info to the current ValisDoc. The combo text must contain "["; otherwise only an error
    ''' message is added. With resetConnection, the admin data is reset first. On failure,
    ''' outputMsgBox adds a message box, and outputErrMsg chooses between a normal message and a
    ''' Dev-type one. An exception becomes a message instead of being thrown.
    ''' </summary>
    Friend Sub DbTreeRefresh(ByVal resetConnection As Boolean, ByVal outputMsgBox As Boolean, ByVal outputErrMsg As Boolean)
        Try
            If String.IsNullOrWhiteSpace(COMB_01_DbSelect.Text) = False AndAlso COMB_01_DbSelect.Text.Contains("[") Then

                If (resetConnection) Then
                    ' connect to DB und display tables
                    resetValisAdminALL()
                End If

                ' display all tables and set Current Db
                Dim NoError As Boolean = True

                If NoError Then
                    ' read Admin-Tabelle
                    Dim dictTables As Dictionary(Of String, ValisAdmin_TableNameItem) = ValisAdmin_TableNameItem.getTables(getVID, resetConnection, outputMsgBox, outputErrMsg)
                    If (dictTables IsNot Nothing) Then
                        ' update Combobox list
                        If dictTables.Count > 0 Then
                            ' The last used table name is reselected if it is still in the list,
                            ' otherwise the first entry is; either assignment saves the name to
                            ' settings.
                            COMB_02_QryFilterTablename.Items.Clear()
                            COMB_02_QryFilterTablename.Items.AddRange(dictTables.Keys.ToArray)
                            ' set filter string to last selected
                            If (COMB_02_QryFilterTablename.Items.Contains(My.Settings.VALIS_QRY_FilterTableName)) Then
                                COMB_02_QryFilterTablename.SelectedIndex = COMB_02_QryFilterTablename.Items.IndexOf(My.Settings.VALIS_QRY_FilterTableName)
                            Else
                                COMB_02_QryFilterTablename.SelectedIndex = 0
                            End If
                            COMB_02_QryFilterTablename.ResumeLayout()
                        End If
                        NoError = True
                    Else
                        NoError = False
                        If outputMsgBox Then
                            MsgBox("Fehler beim Einlesen der Datentabellen")
                        End If
                        If outputErrMsg Then
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Datentabellen")
                        Else
                            TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der Datentabellen", Nothing, MsgTypes.Dev)
                        End If
                    End If
                End If
                ' Valis Doc saven
                If NoError Then
                    ' Saves the info through saveValisInfoToEED only after the table read
                    ' succeeded.
                    Dim ValisDocCurrent As ValisDoc = ValisApp.getValisDocCurrent(outputErrMsg)
                    ValisDocCurrent.saveValisInfoToEED(True)
                End If


                If NoError Then
                End If

            Else
                TORTERIOMessaging.MessageAdd2("Error getting DB-Tables to TreeView ... not PlotView/Db-Version selected (or loaded)")
            End If

        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error getting PlotViewTables to CheckedListBox", ex)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Maps the selected index to queryItemsFromDB flags. The first flag is True for 1 and 2, the
    ''' second for 3 and 4, and the third only for 0. Indexes 0, 2 and 4 pass the filter table and
    ''' value, while 1 and 3 pass Nothing. Index 5 runs the direct draw routine. Any other index,
    ''' including -1 when nothing is selected, does nothing.
    ''' </summary>
    Private Sub CMD_02_QueryFunction_Execute_Click(sender As Object, e As EventArgs) Handles CMD_02_QueryFunction_Execute.Click
        Dim ValisDocCurrent As ValisDoc = ValisApp.getValisDocCurrent(True)
        Select Case COMB_02_QueryFunction.SelectedIndex
            Case 0 'Query CAD and DB all Items
                ValisDocCurrent.queryItemsFromDB(False, False, True, True, COMB_02_QryFilterTablename.Text, TXT_02_QueryFilter_Value.Text)
            Case 1 'Query CAD and DB in Window
                ValisDocCurrent.queryItemsFromDB(True, False, False, False, Nothing, Nothing)
            Case 2 'Query CAD and DB with Filter in Window
                ValisDocCurrent.queryItemsFromDB(True, False, False, True, COMB_02_QryFilterTablename.Text, TXT_02_QueryFilter_Value.Text)
            Case 3 'Query CAD only all Items
                ValisDocCurrent.queryItemsFromDB(False, True, False, False, Nothing, Nothing)
            Case 4 'Query CAD only all Items with Filter
                ValisDocCurrent.queryItemsFromDB(False, True, False, True, COMB_02_QryFilterTablename.Text, TXT_02_QueryFilter_Value.Text)
            Case 5 'DEV Query CAD and DB all Items
                TS01_CMD_QueryFromDB_Click(Nothing, Nothing)
        End Select
    End Sub
    ''' <summary>
    ''' This button and the next run the all-items and window queries without a filter, passing
    ''' empty strings instead of Nothing.
    ''' </summary>
    Private Sub CMD_Query_FromDbALL_Click(sender As Object, e As EventArgs) Handles CMD_Query_FromDbALL.Click
        Dim ValisDocCurrent As ValisDoc = ValisApp.getValisDocCurrent(True)
        ValisDocCurrent.queryItemsFromDB(False, False, True, False, "", "")
    End Sub
    Private Sub CMD_Query_FromDbWINDOW_Click(sender As Object, e As EventArgs) Handles CMD_Query_FromDbWINDOW.Click
        Dim ValisDocCurrent As ValisDoc = ValisApp.getValisDocCurrent(True)
        ValisDocCurrent.queryItemsFromDB(True, False, False, False, "", "")
    End Sub


    ''' <summary>
    ''' Checked shrinks the panel to its header label plus one pixel. Unchecked extends it to the
    ''' bottom of its last button plus a 3-pixel margin; for example, a button at Top 120 with
    ''' Height 25 gives a height of 148. The three panels below follow the same pattern and each
    ''' saves its own state.
    ''' </summary>
    Private Sub CHK_01_PanVisible_DbSelect_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_01_PanVisible_DbSelect.CheckedChanged
        If CHK_01_PanVisible_DbSelect.Checked Then
            PAN_01_DbSelect.Height = L_01_DbSelect.Height + 1
        Else
            PAN_01_DbSelect.Height = CMD_01_DbSelect_SqlStatement.Top + CMD_01_DbSelect_SqlStatement.Height + 3
        End If

        My.Settings.VALIS_UI_DbSelect_PanelMinimized = CHK_01_PanVisible_DbSelect.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_03_PanVisible_DbConnect_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_03_PanVisible_DbConnectionDetails.CheckedChanged
        If CHK_03_PanVisible_DbConnectionDetails.Checked Then
            PAN_03_DbConnectionDetails.Height = L_03_DbConnectionDetails.Height + 1
        Else
            PAN_03_DbConnectionDetails.Height = CMD_04_ConnectionCheck.Top + CMD_04_ConnectionCheck.Height + 3
        End If

        My.Settings.VALIS_UI_DbConnectionDetails_PanelMinimized = CHK_03_PanVisible_DbConnectionDetails.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_04_PanVisible_AsciiConfigDetails_CheckChanged(sender As Object, e As EventArgs) Handles CHK_04_PanVisible_AsciiConfigDetails.CheckedChanged
        If CHK_04_PanVisible_AsciiConfigDetails.Checked Then
            PAN_04_AsciiConfigDetails.Height = L_04_AsciiConfigDetails.Height + 1
        Else
            PAN_04_AsciiConfigDetails.Height = CMD_04_ShowErrMsg.Top + CMD_04_ShowErrMsg.Height + 3
        End If

        My.Settings.VALIS_UI_AsciiConfigDetails_PanelMinimized = CHK_04_PanVisible_AsciiConfigDetails.Checked
        My.Settings.Save()
    End Sub
    Private Sub CHK_04_PanVisible_PlotFunctions_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_04_PanVisible_PlotFunctions.CheckedChanged
        If CHK_04_PanVisible_PlotFunctions.Checked Then
            PAN04_PlotFunctions.Height = L_04_PlotFunctions.Height + 1
        Else
            PAN04_PlotFunctions.Height = CMD_PlaFiles_Refresh.Top + CMD_PlaFiles_Refresh.Height + 3
        End If

        My.Settings.VALIS_UI_PlotFunctions_PanelMinimized = CHK_04_PanVisible_PlotFunctions.Checked
        My.Settings.Save()
    End Sub
    ''' <summary>
    ''' Every key release reads the database list again and applies the filter anew.
    ''' </summary>
    Private Sub TXT_01_DbSelect_Filter_KeyUp(sender As Object, e As KeyEventArgs) Handles TXT_01_DbSelect_Filter.KeyUp
        Call CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Rebuilds the database combo from ValisApp.getDbTables, using the address in TXT_IP. Each
    ''' row's FullStr is listed. The row whose DbID equals the saved last ID is selected, otherwise
    ''' the first row is, and that selection triggers the table reload. New messages are shown,
    ''' except while Load is still running.
    ''' </summary>
    Private Sub CMD_01_DbSelect_Refresh_Click(sender As Object, e As EventArgs) Handles CMD_01_DbSelect_Refresh.Click
        Dim LastErrorMessageID As Long = MessagesLastID()

        Try
            COMB_01_DbSelect.SuspendLayout()
            COMB_01_DbSelect.Items.Clear()

            Dim FilterString As String = TXT_01_DbSelect_Filter.Text.ToUpper
            Dim UseFilter As Boolean = Not (String.IsNullOrWhiteSpace(FilterString))
            ' A filter without wildcards becomes a contains match, so "abc" turns into "*ABC*".
            ' Both sides are upper-cased, so the Like match ignores case. A filter containing * or
            ' ? is used as typed.
            If UseFilter AndAlso Not (FilterString.Contains("*") OrElse FilterString.Contains("?")) Then
                FilterString = "*" & FilterString & "*"
            End If
            ' read all Versions from DB
            Dim dtDBItems As DataTable = ValisApp.getDbTables(TXT_IP.Text)
            If dtDBItems IsNot Nothing AndAlso dtDBItems.Rows.Count > 0 Then
                Dim indexActiveItem As Integer = 0
                For Each DataRowItem As DataRow In dtDBItems.Rows
                    Dim AddValue As Boolean = True
                    If UseFilter Then
                        AddValue = DataRowItem.Item("FullStr").ToString.ToUpper Like FilterString
                    End If
                    If AddValue Then
                        COMB_01_DbSelect.Items.Add(DataRowItem.Item("FullStr").ToString)
                        If My.Settings.VALIS_SQL_DbLastSelectedID = CInt(DataRowItem.Item("DbID").ToString()) Then
                            indexActiveItem = COMB_01_DbSelect.Items.Count - 1
                        End If
                    End If
                Next
                If COMB_01_DbSelect.Items.Count > 0 Then
                    COMB_01_DbSelect.SelectedIndex = indexActiveItem
                End If
            Else
                ' With no rows, the combo shows only placeholder text. That text has no "[", so a
                ' later table reload adds an error message.
                COMB_01_DbSelect.Text = "<no valid PlotViews found>"
            End If
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Error getting PlotViews to SelectionList", ex)
        Finally
            COMB_01_DbSelect.ResumeLayout()
        End Try

        If Not pIsInitializing AndAlso LastErrorMessageID < MessagesLastID() Then
            TORTERIOMessaging.MessagesShow(LastErrorMessageID, , , True, False)
        End If


    End Sub
    ''' <summary>
    ''' Opens the SQL editor with the user, default and help texts. Only a statement that is not
    ''' blank and differs from the saved one is saved, and it then triggers a new read of the
    ''' database list.
    ''' </summary>
    Private Sub CMD_01_DbSelect_SqlStatement_Click(sender As Object, e As EventArgs) Handles CMD_01_DbSelect_SqlStatement.Click
        Dim NewSqlStatement As String = getNewSqlStatement(My.Settings.VALIS_SQL_DbTablesQueryUser, My.Settings.VALIS_SQL_DbTablesQueryDefault, My.Settings.VALIS_SQL_QueryHelptext)
        If Not (String.IsNullOrWhiteSpace(NewSqlStatement)) AndAlso NewSqlStatement <> My.Settings.VALIS_SQL_DbTablesQueryUser Then
            My.Settings.VALIS_SQL_DbTablesQueryUser = NewSqlStatement
            My.Settings.Save()
            Call CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Selects the combo entry that starts with the given name followed by " [", so "Proj" matches
    ''' "Proj [7]" but not "Project [7]". The list is loaded first if it is empty. The selection
    ''' runs the usual change handler; if nothing matches, only a debug line is printed.
    ''' </summary>
    Public Sub CMD_01_SetDbFromDWG(ValisDbName As String)
        If COMB_01_DbSelect.Items Is Nothing OrElse COMB_01_DbSelect.Items.Count = 0 Then
            CMD_01_DbSelect_Refresh_Click(Nothing, Nothing)
        End If
        Dim FoundItem As Boolean = False
        If COMB_01_DbSelect.Items IsNot Nothing AndAlso COMB_01_DbSelect.Items.Count > 0 Then
            For Each ComboItemString As String In COMB_01_DbSelect.Items
                If ComboItemString.StartsWith(ValisDbName.ToString() + " [") Then
                    COMB_01_DbSelect.SelectedItem = ComboItemString
                    FoundItem = True
                    Exit For
                End If
            Next
            If FoundItem = False Then
                Debug.Print("Add Item To List od DB")
            End If
        End If

    End Sub
    ''' <summary>
    ''' The success box and the settings save happen only when the check returns True and no message
    ''' was added meanwhile; any new messages are shown.
    ''' </summary>
    Private Sub CMD_04_ConnectionCheck_Click(sender As Object, e As EventArgs) Handles CMD_04_ConnectionCheck.Click
        Dim LastErrorMessageID As Long = MessagesLastID()
        Dim Result As Boolean = ValisDbConnect.connectionCheck(TXT_UserName.Text, TXT_UserPwd.Text, TXT_IP.Text, TXT_IPPort.Text, TXT_IPSID.Text, False, True)
        If Result Then
            If (LastErrorMessageID = MessagesLastID()) Then
                MsgBox("Connection successfull")
                My.Settings.Save()
            End If
        End If
        If LastErrorMessageID < MessagesLastID() Then
            TORTERIOMessaging.MessagesShow(LastErrorMessageID, , , True, False)
        End If
    End Sub
    ''' <summary>
    ''' Passes the geometry of the selected database to drawGeom, with HMap events switched off
    ''' during the call and restored in Finally, even on error. ErrorLastID moves forward after a
    ''' successful draw, so messages are shown only when an exception was caught.
    ''' </summary>
    Private Sub TS01_CMD_QueryFromDB_Click(sender As Object, e As EventArgs)
        Dim ErrorLastID As Long = MessagesLastID()

        Dim hmapEnabledState As Boolean = ValisApp.HMapEventsEnabled
        ValisApp.HMapEventsEnabled = False
        Try
            Dim dictTables As Dictionary(Of String, ValisAdmin_TableNameItem) = ValisAdmin_TableNameItem.getTables(getVID, False, False, False)

            ' Passes the project name from the combo, the table dictionary, the scale code from
            ' settings and whether only GIS geometry is drawn.
            drawGeom(getProjName(), dictTables, ScaleCodeStr, True, "", drawGisOnly, True)
            ErrorLastID = MessagesLastID()
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Unknown Error in PlotViews-DRAW", ex)
        Finally
            ValisApp.HMapEventsEnabled = hmapEnabledState
        End Try

        If ErrorLastID < MessagesLastID() Then
            TORTERIOMessaging.MessagesShow(ErrorLastID, , , True, True)
        End If
    End Sub
    ''' <summary>
    ''' Parses the bracketed ID from the combo text, so "Proj [12]" gives 12 and getVersionPrefix
    ''' returns "V_12_". The text must contain "[".
    ''' </summary>
    Friend Function getVersionNumber() As Integer
        Return CInt(COMB_01_DbSelect.Text.Split("["c)(1).Replace("]", ""))
    End Function
    Friend Function getVersionPrefix() As String
        Return "V_" & getVersionNumber() & "_"
    End Function
    ''' <summary>
    ''' Returns the trimmed part before "[", so "Proj [12]" gives "Proj". Without "[", it returns an
    ''' empty string.
    ''' </summary>
    Friend Function getProjName() As String
        Dim resultProjName As String = ""
        If COMB_01_DbSelect.Text.Contains("[") Then
            resultProjName = COMB_01_DbSelect.Text.Split("[".ToCharArray)(0).Trim()
        End If
        Return resultProjName
    End Function
    ''' <summary>
    ''' True when the GIS/CAD toolbar choice is 0.
    ''' </summary>
    Friend Function drawGisOnly() As Boolean
        Return My.Settings.VALIS_QRY_Geom_GIS_CAD = 0
    End Function
    ''' <summary>
    ''' Same table reload as the combo handler, but it shows messages whenever new ones were added.
    ''' </summary>
    Private Sub CMD_PlotViewTablesRefresh_Click(sender As Object, e As EventArgs)
        Dim LastErrorMessageID As Long = MessagesLastID()

        Call DbTreeRefresh(False, False, True)

        If LastErrorMessageID < MessagesLastID() Then
            TORTERIOMessaging.MessagesShow(LastErrorMessageID, , , True, False)
        End If


    End Sub
    Private ReadOnly Property ScaleCodeStr As String
        Get
            Return My.Settings.VALIS_DRAW_ScaleTemp
        End Get
    End Property
    ''' <summary>
    ''' Returns the edited statement only when the dialog closes with OK; otherwise the unchanged
    ''' user statement is returned. The form is disposed in both cases.
    ''' </summary>
    Private Function getNewSqlStatement(ByVal SqlStrUser As String, ByVal SqlStrDefault As String, ByVal SqlStrHelptext As String) As String
        Dim resultSqlString As String = SqlStrUser
        Dim Form_SqlStat As New F_SqlStatement
        Form_SqlStat.SQLStatementUser = SqlStrUser
        Form_SqlStat.SQLStatementDefault = SqlStrDefault
        Form_SqlStat.SQLStatementHelpText = SqlStrHelptext

        If (Form_SqlStat.ShowDialog = Windows.Forms.DialogResult.OK) Then
            resultSqlString = Form_SqlStat.SQLStatementUser
        End If
        Form_SqlStat.Dispose()
        Form_SqlStat = Nothing

        Return resultSqlString
    End Function

    ''' <summary>
    ''' Copies a node's check state to its direct children. Children already in that state are
    ''' skipped, so their Checked is not assigned again.
    ''' </summary>
    Private Sub TREE_03_PlotViews_AfterCheck(sender As Object, e As TreeViewEventArgs)
        '    *Select* all(de*Select*) Subnodes
        If e.Node IsNot Nothing Then
            If e.Node.Nodes.Count > 0 Then
                Dim checked As Boolean = e.Node.Checked

                Dim Subnodes As TreeNodeCollection = e.Node.Nodes
                ' For every subnode in current node
                For Each subnode As TreeNode In Subnodes
                    ' set value to value of current node
                    If Not (subnode.Checked = checked) Then
                        subnode.Checked = checked
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initialises the environment again, forcing a reset when the checkbox is ticked.
    ''' </summary>
    Private Sub CMD_11_OpenConfigDialog_Click(sender As Object, e As EventArgs) Handles CMD_11_OpenConfigDialog.Click
        Dim forceReset As Boolean = CHK_11_OpenConfigDialog_ForceReset.Checked
        ValisEnvironmentContent.initEnvironment(forceReset, True, True)
    End Sub
    ''' <summary>
    ''' Passing 0 as the start ID shows every recorded message, not only the new ones.
    ''' </summary>
    Private Sub CMD_11_ShowErrMsg_Click(sender As Object, e As EventArgs) Handles CMD_04_ShowErrMsg.Click
        TORTERIOMessaging.MessagesShow(0, , , True, False)
    End Sub

    ''' <summary>
    ''' Shared handler for the three menu items. The clicked item's name picks the stored value 0, 1
    ''' or 2, and its image becomes the drop-down image, matching the restore in Load.
    ''' </summary>
    Private Sub TS01_MSy_PSn_Click(sender As Object, e As EventArgs) Handles TS01_MSy_PSn.Click, TS01_MSn_PSy.Click, TS01_MSy_PSy.Click
        Dim ClickedButonName As String = DirectCast(sender, ToolStripMenuItem).Name
        Select Case ClickedButonName
            Case TS01_MSy_PSn.Name
                My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace = 0
            Case TS01_MSn_PSy.Name
                My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace = 1
            Case TS01_MSy_PSy.Name
                My.Settings.VALIS_QRY_Geom_ModelSpacePaperSpace = 2
        End Select
        My.Settings.Save()
        TS01_ModelSpacePaperSpace.Image = DirectCast(sender, ToolStripMenuItem).Image
    End Sub

    ''' <summary>
    ''' Same pattern for the GIS/CAD choice, storing 0 or 1.
    ''' </summary>
    Private Sub TS01_GIS_CAD_Click(sender As Object, e As EventArgs) Handles TS01_GISy_CADn.Click, TS01_GISy_CADy.Click
        Dim ClickedButonName As String = DirectCast(sender, ToolStripMenuItem).Name
        Select Case ClickedButonName
            Case TS01_GISy_CADn.Name
                My.Settings.VALIS_QRY_Geom_GIS_CAD = 0
            Case TS01_GISy_CADy.Name
                My.Settings.VALIS_QRY_Geom_GIS_CAD = 1
        End Select
        My.Settings.Save()
        TS01_GIS_CAD.Image = DirectCast(sender, ToolStripMenuItem).Image
    End Sub


    ''' <summary>
    ''' Opens the creation form for the GIS point type. An exception becomes a message, and any new
    ''' messages are then shown.
    ''' </summary>
    Private Sub CMD_EditAndCreate_PointCreate_Click(sender As Object, e As EventArgs) Handles CMD_EditAndCreate_PointCreate.Click
        Dim LastErrorMessageID As Long = MessagesLastID()
        Try
            Call F_ValisObjectCreate.showForm(GetType(HMapValis2.HMapValis_GisPoint))
        Catch ex As Exception
            TORTERIOMessaging.MessageAdd2("Unbekannter Fehler", ex)
        End Try

        If LastErrorMessageID < MessagesLastID() Then
            TORTERIOMessaging.MessagesShow(LastErrorMessageID, , , True, False)
        End If

    End Sub

End Class
