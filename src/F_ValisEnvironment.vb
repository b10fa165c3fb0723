''' <summary>
''' Shows the settings parsed from a Valis environment file as a tree, with a property grid for the
''' selected entry, and lets the user choose the environment file and the PLA folder, both kept in
''' My.Settings. The caller passes already-parsed content to init, while choosing a new file builds
''' fresh content and rebuilds the tree through updateTree. pIsInitializing keeps path edits from
''' being saved until init has filled the fields. The search button marks matching node texts with a
''' colour, using the VB Like operator. Button handlers note the last message ID first and
''' afterwards show only the messages added since then.
''' </summary>
Public Class F_ValisEnvironment

    ''' <summary>Beinhaltet Parameter- und Mustereinstellungen aus Valis-Environment-Datei (Option Explicit On)</summary>
    Private pEnvContent As ValisEnvironmentContent = Nothing
    ''' <summary>True wenn Form im Aufbau</summary>
    Private pIsInitializing As Boolean = True
    ''' <summary>Standard (Dummy) für PLA-Verzeichnis</summary>
    Private Const pValisPlaFolderDefault As String = "<<<Bitte Pfad zu Verzeichnis für PLA-Dateien angeben>>>"
    ''' <summary>Standard (Dummy) für Env-Datei</summary>
    Private Const pValisEnvFileDefault As String = "<<<Bitte Pfad zu Env-Datei angeben>>>"

    ''' <summary>Bereitet Tree auf</summary>
    Public Sub init(ByRef EnvContent As ValisEnvironmentContent)
        ' With no content, the tree is left untouched and only a message is added, but the PLA
        ' folder field and the end of initialization below still run.
        If Not EnvContent Is Nothing Then
            pEnvContent = EnvContent
            TXT_EnvFilePath.Text = EnvContent.ContentFileName
            ' The last search text is restored into the box, but no search is run here, so nothing
            ' is highlighted until the button is pressed.
            TXT_TreeSearch.Text = My.Settings.VALIS_EnvironmentLastSearchChar
            updateTree()
        Else
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Kein Environment eingelesen", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If
        ' This assignment raises TextChanged, and because pIsInitializing is still True the value
        ' is not saved back.
        TXT_PLAFolderPath.Text = My.Settings.VALIS_PlaFolder
        pIsInitializing = False
    End Sub

    ''' <summary>Handler für Form-Load Ereignis</summary>
    Private Sub F_ValisEnvironment_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim EnvFile As String
        EnvFile = My.Settings.VALIS_EnvironmentFile
        ' When the form loads after init, this replaces the path written by init with the stored
        ' setting, or with the placeholder if that file no longer exists.
        If My.Computer.FileSystem.FileExists(EnvFile) Then
            TXT_EnvFilePath.Text = My.Settings.VALIS_EnvironmentFile
        Else
            TXT_EnvFilePath.Text = pValisEnvFileDefault
        End If
    End Sub

    ''' <summary>Trefferliste updaten</summary>
    Private Sub updateTree()
        ' Trefferliste löschen
        TREE_Environment.Nodes.Clear()
        ' Layout is suspended while nodes are added so the controls do not redraw for every single
        ' node.
        TXT_LogTemp.Clear()
        If Not pEnvContent Is Nothing Then
            TREE_Environment.SuspendLayout()
            TXT_LogTemp.SuspendLayout()
            ' Each setting item inserts its own nodes into the tree, so the tree's shape depends
            ' on the items.
            For Each item As ValisEnvironmentContent.EnvSettingItem In pEnvContent.Content.Values
                item.addNode(TREE_Environment)
            Next
            ' Anzahl in Nodes vermerken
            For Each rootNode As TreeNode In TREE_Environment.Nodes
                ' The returned total is not used, so top-level nodes get no count suffix; only
                ' nodes below them that have children do.
                calcCount(rootNode)
            Next
            TXT_LogTemp.ResumeLayout()
            TREE_Environment.ResumeLayout()
        End If
    End Sub

    ''' <summary>Ermittle Anzahl an Items unterhalb eine Nodes</summary>
    Private Function calcCount(ByRef Node As TreeNode) As Integer
        Dim cnt As Integer = 0
        ' A leaf counts as one item, so a branch's count is the number of leaves below it, not the
        ' number of nodes.
        If Node.Nodes Is Nothing OrElse Node.Nodes.Count = 0 Then
            cnt = 1
        Else
            For Each childNode As TreeNode In Node.Nodes
                Dim tmpCnt As Integer = calcCount(childNode)
                ' Example: a child with two leaves returns 2 and becomes "Name [2]", while a leaf
                ' child returns 1 and keeps its text, so the parent totals 3.
                If tmpCnt > 0 AndAlso childNode.Nodes.Count > 0 Then
                    childNode.Text &= " [" & tmpCnt.ToString & "]"
                End If
                cnt += tmpCnt
            Next
        End If
        Return cnt
    End Function

    ''' <summary>Auswahl des PLA-Verzeichnisses</summary>
    Private Sub CMD_PLAFolderSelect_Click(sender As System.Object, e As System.EventArgs) Handles CMD_PLAFolderSelect.Click
        Dim MsgFrom As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Try
            Dim mFolderBrowserDialog As New FolderBrowserDialog
            ' The dialog starts at C:\ unless the stored PLA folder is set and still exists.
            mFolderBrowserDialog.SelectedPath = "C:\"
            If Not String.IsNullOrEmpty(My.Settings.VALIS_PlaFolder) AndAlso My.Computer.FileSystem.DirectoryExists(My.Settings.VALIS_PlaFolder) Then
                mFolderBrowserDialog.SelectedPath = My.Settings.VALIS_PlaFolder
            End If
            Dim mResult As DialogResult = mFolderBrowserDialog.ShowDialog()
            If mResult = Windows.Forms.DialogResult.OK Then
                If My.Computer.FileSystem.DirectoryExists(mFolderBrowserDialog.SelectedPath) Then
                    ' Setting the text triggers TextChanged, which saves the folder because it
                    ' exists.
                    TXT_PLAFolderPath.Text = mFolderBrowserDialog.SelectedPath
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einstellen des Pfads zu PLA-Dateien.", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        ' Only messages added during this handler are shown; if nothing failed, no dialog appears.
        If MsgFrom < TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgFrom, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub

    ''' <summary>Handler, falls sich Weg zum PLA-Verzeichnis ändert</summary>
    Private Sub TXT_PLAFolderPath_TextChanged(sender As System.Object, e As System.EventArgs) Handles TXT_PLAFolderPath.TextChanged
        ' Bei jedem Zeichen testen, aber Wert nicht updaten
        If Not pIsInitializing AndAlso My.Computer.FileSystem.DirectoryExists(TXT_PLAFolderPath.Text) Then
            ' Because the check runs on every keystroke, a partly typed path is saved whenever it
            ' happens to name an existing directory.
            My.Settings.VALIS_PlaFolder = TXT_PLAFolderPath.Text
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>Handler, falls Fokus auf PLA-Verzeichnis genommen wird</summary>
    Private Sub TXT_PLAFolderPath_LostFocus(sender As System.Object, e As System.EventArgs) Handles TXT_PLAFolderPath.LostFocus
        ' Unlike TextChanged, this ignores pIsInitializing, so leaving the field saves any path
        ' that exists.
        If My.Computer.FileSystem.DirectoryExists(TXT_PLAFolderPath.Text) Then
            My.Settings.VALIS_PlaFolder = TXT_PLAFolderPath.Text
            My.Settings.Save()
        End If
    End Sub

    ''' <summary>Auswahl der Entsprechenden ENV-Datei und Einlesen</summary>
    Private Sub CMD_EnvFileSelect_Click(sender As System.Object, e As System.EventArgs) Handles CMD_EnvFileSelect.Click
        Dim MsgFrom As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Try
            Dim mFileBrowserDialog As New OpenFileDialog
            mFileBrowserDialog.CheckFileExists = True
            mFileBrowserDialog.CheckPathExists = True
            mFileBrowserDialog.DefaultExt = "env"
            mFileBrowserDialog.Multiselect = False
            Dim LastEnvFile As String = My.Settings.VALIS_EnvironmentFile
            If Not String.IsNullOrWhiteSpace(LastEnvFile) AndAlso My.Computer.FileSystem.FileExists(LastEnvFile) Then
                ' The dialog reopens in the folder of the last environment file and preselects its
                ' name.
                mFileBrowserDialog.InitialDirectory = My.Computer.FileSystem.GetFileInfo(LastEnvFile).DirectoryName
                mFileBrowserDialog.FileName = My.Computer.FileSystem.GetFileInfo(LastEnvFile).Name
            Else
                mFileBrowserDialog.InitialDirectory = "C:\"
                mFileBrowserDialog.FileName = ""
            End If
            Dim mResult As DialogResult = mFileBrowserDialog.ShowDialog()
            If mResult = Windows.Forms.DialogResult.OK AndAlso Not String.IsNullOrWhiteSpace(mFileBrowserDialog.FileName) AndAlso My.Computer.FileSystem.FileExists(mFileBrowserDialog.FileName) Then
                ' The file is read in full and uppercased so the keyword check below ignores
                ' letter case.
                Dim myContent As String = My.Computer.FileSystem.ReadAllText(mFileBrowserDialog.FileName).ToUpper()
                ' A file lacking either keyword is rejected silently: settings, path field and
                ' tree all stay unchanged.
                If myContent.Contains("LAYERTABELLE") AndAlso myContent.Contains("PROJEKTION") Then
                    My.Settings.VALIS_EnvironmentFile = mFileBrowserDialog.FileName
                    My.Settings.Save()
                    TXT_EnvFilePath.Text = mFileBrowserDialog.FileName
                    ' Parsing happens only after the setting has been saved, so an exception here
                    ' leaves the new path stored while the old content stays shown.
                    pEnvContent = New ValisEnvironmentContent(mFileBrowserDialog.FileName)
                    updateTree()
                End If
            End If
        Catch ex As Exception
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler beim Einlesen der ENV-Datei.", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        If MsgFrom < TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgFrom, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub

    ''' <summary>Handler, falls Auswahl in Tree geändert wird</summary>
    Private Sub TREE_Environment_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TREE_Environment.AfterSelect
        If Not TREE_Environment.SelectedNode Is Nothing AndAlso Not TREE_Environment.SelectedNode.Tag Is Nothing Then
            ' The node's Tag object is shown directly in the property grid; nodes without a Tag
            ' clear the grid.
            PG_EnvSettingDetails.SelectedObject = TREE_Environment.SelectedNode.Tag
        Else
            PG_EnvSettingDetails.SelectedObject = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Example: typing " ab " gives "*AB*", which matches "XABY"; a term that already has * or ? is
    ''' used as typed, so "AB*" matches only texts starting with AB.
    ''' </summary>
    Private Sub CMD_PlotViewGeomDetails_SqlStatement_Click(sender As System.Object, e As System.EventArgs) Handles CMD_PlotViewGeomDetails_SqlStatement.Click
        TREE_Environment.SuspendLayout()
        Dim SearchStr As String = TXT_TreeSearch.Text.Trim.ToUpper()
        If Not String.IsNullOrEmpty(SearchStr) AndAlso Not SearchStr.Contains("*") AndAlso Not SearchStr.Contains("?") Then SearchStr = "*" & SearchStr & "*"
        Dim HighlightColor As Color = Color.SkyBlue
        ' Non-matching nodes are reset to the tree's background, which also removes marks from an
        ' earlier search.
        Dim NeutralColor As Color = TREE_Environment.BackColor
        ' Alle Nodes einklappen
        For Each Node As TreeNode In TREE_Environment.Nodes
            ' Everything is collapsed first, so afterwards only branches holding matches are open,
            ' through EnsureVisible.
            Node.Collapse(False)
        Next
        Dim MsgFrom As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        Try
            For Each Node As TreeNode In TREE_Environment.Nodes
                searchTree(Node, SearchStr, HighlightColor, NeutralColor)
            Next
        Catch ex As ArgumentException
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Ungültiger Suchbegriff.", ex, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End Try
        TREE_Environment.ResumeLayout()
        If MsgFrom < TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All) Then TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesShow(MsgFrom, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
    End Sub

    ''' <summary>Effektives Suchen in einer TreeView.</summary>
    ''' <param name="Node">Aktueller Node.</param>
    ''' <param name="SearchStrU">Upper-Case Suchstring.</param>
    Private Sub searchTree(ByRef Node As TreeNode, ByVal SearchStrU As String, ByVal MarkColor As Color, ByVal NeutralColor As Color)
        ' An empty search string matches nothing, so a blank search simply clears every mark; the
        ' count suffix such as " [3]" is part of the text and can match too.
        If Not String.IsNullOrEmpty(SearchStrU) AndAlso Node.Text.ToUpper() Like SearchStrU Then
            ' Prüfen ob Eintrag übereinstimmt
            If Node.BackColor <> MarkColor Then Node.BackColor = MarkColor
            ' EnsureVisible expands the node's ancestors and scrolls it into view.
            Node.EnsureVisible()
        Else
            ' Sonst: zurücksetzen
            If Node.BackColor <> NeutralColor Then Node.BackColor = NeutralColor
        End If
        ' Falls Node Children enthält, darin rekursiv weitersuchen.
        If Not Node.Nodes Is Nothing AndAlso Node.Nodes.Count > 0 Then
            ' Children are always visited, even below a matching node, so every node is marked or
            ' reset on each search.
            For Each LayerNode As TreeNode In Node.Nodes
                searchTree(LayerNode, SearchStrU, MarkColor, NeutralColor)
            Next
        End If
    End Sub


End Class
