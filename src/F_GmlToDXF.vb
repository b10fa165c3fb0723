''' <summary>
''' A Windows form that collects a folder of GML source data and a destination DXF file path, then
''' passes itself to TORTERIOGeomConvert.TORTERIOGeomToTriangles_importFromGML when Execute is
''' clicked. Both text boxes start from saved settings and can be replaced through the two browse
''' dialogs. The text boxes are the form's only state, and Execute hands over the form rather than
''' the paths.
''' </summary>
Public Class F_GmlToDXF

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub F_GmlToDXF_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Settings are only read here; nothing in this form writes them back.
        Me.TXT_SourceFilesFolder.Text = My.Settings.GMLImport_SourceFolder
        Me.TXT_DestDxfFilename.Text = My.Settings.GMLImport_DestDxfFile

    End Sub

    Private Sub CMD_SourceFilesFolder_Select_Click(sender As Object, e As EventArgs) Handles CMD_SourceFilesFolder_Select.Click
        Dim _FolderBrowser As New FolderBrowserDialog()
        _FolderBrowser.Description = "Verzeichnis der zu importierenden GML-Daten:"
        _FolderBrowser.ShowNewFolderButton = False
        _FolderBrowser.SelectedPath = "C:\"
        ' The dialog opens at the typed folder only if it exists; otherwise it stays at C:\.
        If My.Computer.FileSystem.DirectoryExists(Me.TXT_SourceFilesFolder.Text.Trim) Then
            _FolderBrowser.SelectedPath = Me.TXT_SourceFilesFolder.Text.Trim
        End If
        If _FolderBrowser.ShowDialog() = DialogResult.OK Then
            If My.Computer.FileSystem.DirectoryExists(_FolderBrowser.SelectedPath) Then
                Me.TXT_SourceFilesFolder.Text = _FolderBrowser.SelectedPath
            End If
        End If
        _FolderBrowser.Dispose()
    End Sub

    Private Sub CMD_DestDxfFilename_Select_Click(sender As Object, e As EventArgs) Handles CMD_DestDxfFilename_Select.Click
        Dim _FileBrowser As FileDialog = New OpenFileDialog()
        ' With CheckFileExists off, the open dialog accepts a new file name, so it works as a
        ' destination picker.
        _FileBrowser.CheckFileExists = False
        _FileBrowser.AddExtension = True
        _FileBrowser.DefaultExt = ".dxf"
        _FileBrowser.FileName = Me.TXT_DestDxfFilename.Text
        _FileBrowser.InitialDirectory = "C:\"
        ' For a non-empty entry such as D:\out\map.dxf, the dialog opens in D:\out if that folder
        ' exists.
        If Not Me.TXT_DestDxfFilename.Text.Trim.Length = 0 Then
            If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetFileInfo(Me.TXT_DestDxfFilename.Text).Directory.FullName) Then
                _FileBrowser.InitialDirectory = My.Computer.FileSystem.GetFileInfo(Me.TXT_DestDxfFilename.Text).Directory.FullName
            End If
        End If
        _FileBrowser.Title = "DXF-Datei auswählen, in welche die GML-Daten zu importieren sind:"
        If _FileBrowser.ShowDialog = DialogResult.OK Then
            Me.TXT_DestDxfFilename.Text = _FileBrowser.FileName
        End If
        _FileBrowser.Dispose()
    End Sub

    Private Sub CMD_Execute_Click(sender As Object, e As EventArgs) Handles CMD_Execute.Click
        TORTERIOGeomConvert.TORTERIOGeomToTriangles_importFromGML(Me)
    End Sub
End Class
