' Prepares the ASCII import/export control when it loads. It finds the format configuration file
' beside the assembly, creating it from a base copy when it is missing. It then fills the format,
' layer-field, layer-source and code-list combo boxes and reselects each one from My.Settings. The
' change handlers write every choice back to My.Settings, so the next load restores it. The
' code-list combo must be filled before its checkbox is restored, because that checkbox is only
' enabled when at least one list file was found.
Option Strict Off
Option Explicit On

Imports Bricscad.Windows
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports System.Text
Imports TORTERIOTools.TORTERIOMessaging
Imports TORTERIOTools.TORTERIOString
Imports System.IO
Imports HMapTools.LayerTools
Imports HMapTools.BlocksTools
Imports WinForms = System.Windows.Forms


Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The base file is copied only when the working file is absent, so edits to an existing
    ''' working file are never overwritten. An empty pFormatConfFile marks that no format file is
    ''' available.
    ''' </summary>
    Private Sub UC_HMapAsciiInOut_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim confFile As String = Me.getConfigFileName()
        If Not My.Computer.FileSystem.FileExists(confFile) Then
            Dim confFileBase As String = Me.getConfigFileNameBASE
            If My.Computer.FileSystem.FileExists(confFileBase) Then
                Try
                    ' A failed copy is ignored here; the existence check below then finds no file
                    ' and reports the missing configuration.
                    My.Computer.FileSystem.CopyFile(confFileBase, confFile)
                Catch ex As Exception

                End Try
            Else
                Me.pFormatConfFile = ""
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Konfigurationsdatei (....BASE.dat) für Ascii-Import/Export nicht vorhanden", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.INF_Error, True, Nothing)
            End If
        End If
        If My.Computer.FileSystem.FileExists(confFile) Then
            Me.pFormatConfFile = confFile
            Me.InitializeFormatCombo()
        Else
            Me.pFormatConfFile = ""
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2("Konfigurationsdatei für Ascii-Import/Export nicht vorhanden", Nothing, TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.INF_Error, True, Nothing)
        End If

        Me.COMB_AsciiImport_LayerFieldName.Items.Clear()
        ' Selecting an item in these combos fires their SelectedIndexChanged handlers, which write
        ' the same value back to My.Settings.
        Me.COMB_AsciiImport_LayerFieldName.Items.AddRange(AsciiPnt.KnownCodes)
        ' The saved field name must match an item exactly, including case; if none matches,
        ' nothing is selected.
        For idx As Integer = 0 To Me.COMB_AsciiImport_LayerFieldName.Items.Count - 1
            If Me.COMB_AsciiImport_LayerFieldName.Items(idx).ToString = My.Settings.HMapAsciiInOut_LayerFieldName Then
                Me.COMB_AsciiImport_LayerFieldName.SelectedIndex = idx
                Exit For
            End If
        Next

        ' There is no Exit For here, so if several items match, the last one stays selected.
        For idx As Integer = 0 To Me.COMB_LayerSourceToUseForImport.Items.Count - 1
            If Me.COMB_LayerSourceToUseForImport.Items(idx).ToString = My.Settings.AppForm_AsciiInOut_LayerSourceToUseForImport Then
                Me.COMB_LayerSourceToUseForImport.SelectedIndex = idx
            End If
        Next
        ' When no item matches, the first entry is chosen, and its handler then overwrites the
        ' saved setting with that entry. This assumes the combo already holds items from its
        ' design; setting index 0 on an empty combo throws.
        If Me.COMB_LayerSourceToUseForImport.SelectedIndex < 0 Then Me.COMB_LayerSourceToUseForImport.SelectedIndex = 0

        Me.InitializeCodelistControls()

        ' The saved checkbox state is restored only when a code list exists. This keeps the
        ' checkbox off when the combo is empty.
        Me.CHK_AsciiImport_UseBlockNameFromList.Checked = My.Settings.AppForm_AsciiInOut_CodeListUse AndAlso Me.COMB_AsciiImport_UseBlockNameFromList.Items.Count > 0


    End Sub
    Public Sub setOwnCombos(ByRef PalSet As PaletteSet)
    End Sub
  
    Private Sub UC_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Update runs only when the size really changed; pPrevSize keeps the last size so repeated
        ' Resize events with the same size do nothing.
        If Me.Size <> pPrevSize Then
            Me.Update()
            pPrevSize = Me.Size
        End If
    End Sub

    ''' <summary>
    ''' Each non-empty line not starting with "#" or "'" adds field 0 of its "|"-separated text as a
    ''' format name. The split uses CRLF only, so a file with bare LF line endings reads as a single
    ''' line. Names are compared with the saved format name ignoring case, and a later match
    ''' replaces an earlier one. Any read error leaves the combo holding whatever was added before
    ''' it.
    ''' </summary>
    Private Sub InitializeFormatCombo()
        If My.Computer.FileSystem.FileExists(Me.pFormatConfFile) Then
            Me.COMB_AsciiInOut_FileFormat.Items.Clear()
            Try
                Dim strFileContent As String = My.Computer.FileSystem.ReadAllText(Me.pFormatConfFile)
                Dim strLines() As String = Split(strFileContent, vbCrLf)
                Dim idxSel As Integer = -1
                For idx As Integer = 0 To strLines.GetUpperBound(0)
                    If strLines(idx).Length > 0 AndAlso Not (strLines(idx).StartsWith("#") OrElse strLines(idx).StartsWith("'")) Then
                        Dim k As String = TORTERIO.TORTERIOTools.TORTERIOString.TORTERIO_StringPart(strLines(idx), 0, "|")
                        Dim newIdx As Integer = Me.COMB_AsciiInOut_FileFormat.Items.Add(k)
                        If k.ToUpper = My.Settings.AppForm_AsciiFormatName.ToUpper Then Me.COMB_AsciiInOut_FileFormat.SelectedIndex = newIdx
                    End If
                Next
                If Me.COMB_AsciiInOut_FileFormat.Items.Count > 0 Then
                    If Me.COMB_AsciiInOut_FileFormat.SelectedIndex < 0 Then Me.COMB_AsciiInOut_FileFormat.SelectedIndex = 0
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Function getConfigFileName() As String
        Dim executingPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location.Replace(IO.Path.DirectorySeparatorChar, "\"c) ' the folder is cut at "\"; Mono on Linux lists "/" (read back through MONO_IOMAP)
        Dim cfgPath As String
        ' Cuts the path at its last "\", so "C:\Apps\Bin\HMap.dll" yields "C:\Apps\Bin" and the
        ' file "C:\Apps\Bin\..\AsciiFormats.dat", which is in the parent folder of the assembly.
        cfgPath = executingPath.Substring(0, executingPath.LastIndexOf("\"c))

        Return cfgPath & "\..\AsciiFormats.dat"
    End Function

    ''' <summary>
    ''' Uses the same folder rule as getConfigFileName; the file named here is only read to create
    ''' the working file.
    ''' </summary>
    Private Function getConfigFileNameBASE() As String
        Dim executingPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location.Replace(IO.Path.DirectorySeparatorChar, "\"c)
        Dim cfgPath As String
        cfgPath = executingPath.Substring(0, executingPath.LastIndexOf("\"c))
        Return cfgPath & "\..\AsciiFormats_base.dat"
    End Function

    ''' <summary>
    ''' Lists *.txt and *.csv files in the top level of the code-list folder. The combo stores file
    ''' names only, and the saved file name is matched ignoring case.
    ''' </summary>
    Private Sub InitializeCodelistControls()
        Dim codeListDir As String = My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, CodeListSubDir)
        If My.Computer.FileSystem.DirectoryExists(codeListDir) Then
            Dim lstOfFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(codeListDir, FileIO.SearchOption.SearchTopLevelOnly, New String() {"*.txt", "*.csv"})
            If Not lstOfFiles Is Nothing AndAlso lstOfFiles.Count > 0 Then
                Dim fn As String
                For Each fp As String In lstOfFiles
                    fn = My.Computer.FileSystem.GetFileInfo(fp).Name
                    Me.COMB_AsciiImport_UseBlockNameFromList.Items.Add(fn)
                    If fn.ToUpper = My.Settings.AppForm_AsciiInOut_CodeListFilename.ToUpper Then
                        Me.COMB_AsciiImport_UseBlockNameFromList.SelectedIndex = Me.COMB_AsciiImport_UseBlockNameFromList.Items.Count - 1
                    End If
                Next
            End If
        End If


        ' With no list files, the panel and checkbox are disabled. Unchecking the box fires its
        ' handler, which stores False in AppForm_AsciiInOut_CodeListUse.
        If Me.COMB_AsciiImport_UseBlockNameFromList.Items.Count > 0 Then
            If Me.COMB_AsciiImport_UseBlockNameFromList.SelectedIndex < 0 Then Me.COMB_AsciiImport_UseBlockNameFromList.SelectedIndex = 0
            Me.PAN_AsciiImport_UseBlockNameFromList.Enabled = True
            Me.CHK_AsciiImport_UseBlockNameFromList.Enabled = True
        Else
            Me.PAN_AsciiImport_UseBlockNameFromList.Enabled = False
            Me.CHK_AsciiImport_UseBlockNameFromList.Enabled = False
            Me.CHK_AsciiImport_UseBlockNameFromList.Checked = False
        End If
    End Sub

    Private Sub CHK_AsciiImport_UseBlockNameFromList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_AsciiImport_UseBlockNameFromList.CheckedChanged
        My.Settings.AppForm_AsciiInOut_CodeListUse = Me.CHK_AsciiImport_UseBlockNameFromList.Checked
    End Sub

    Private Sub COMB_AsciiImport_UseBlockNameFromList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMB_AsciiImport_UseBlockNameFromList.SelectedIndexChanged
        ' Stores the displayed file name; InitializeCodelistControls compares against this value
        ' on the next load.
        My.Settings.AppForm_AsciiInOut_CodeListFilename = Me.COMB_AsciiImport_UseBlockNameFromList.Text
    End Sub

    Private Sub COMB_AsciiImport_LayerFieldName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMB_AsciiImport_LayerFieldName.SelectedIndexChanged
        My.Settings.HMapAsciiInOut_LayerFieldName = Me.COMB_AsciiImport_LayerFieldName.Text
    End Sub

    Private Sub COMB_LayerToUseForImport_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMB_LayerSourceToUseForImport.SelectedIndexChanged
        ' Stores the item text, which the load code matches exactly, including case.
        My.Settings.AppForm_AsciiInOut_LayerSourceToUseForImport = Me.COMB_LayerSourceToUseForImport.Text
    End Sub

   
    ''' <summary>
    ''' Lets the host release the control by disposing it; the control must not be used afterwards.
    ''' </summary>
    Public Sub myFinalize()
        Dispose()
    End Sub

End Class
