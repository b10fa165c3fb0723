' Keeps a tree of configurable drawing functions for BricsCAD, edits one function at a time in a
' property grid, and stores the whole set together with a list of layer filters in XML files.
' Clicking a tree node puts a clone into the grid. Dragging that clone into the drawing stores it
' in the shared pLastDroppedDrawFunc and starts an internal command, and HMapDrawExecute reads
' that field, resolves the target layer from the selected filter row and the function's layer
' pattern, makes that layer current and dispatches on the function name. pDrawFuncConfig is the
' one list behind both the tree and the filter grid, so each add or delete updates it together
' with the control. Initialize sets pConfigDirName and the blank icon that the other methods rely
' on, and fills the config combo, whose selection change loads the chosen file.
Imports System.IO
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel
Imports Bricscad.ApplicationServices
Imports Teigha.Geometry
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports TORTERIO.TORTERIOAcadConn

Public Class UC_HMapDrawUI
  ''' <summary>
  ''' Used both for the file search in Initialize and as DefaultExt of the export dialog.
  ''' </summary>
  Private Const pCfgFileExtension = "xml"
  ''' <summary>
  ''' Stays empty until Initialize finds the config directory. Combo entries hold bare file names,
  ''' so loading a file and opening the export dialog both rebuild full paths from this value.
  ''' </summary>
  Private Shared pConfigDirName As String = ""
  Private pDkmLayerFilter As String = "K_AL_DK_????_?_LP$?????$*"
  ''' <summary>
  ''' The accepted function names. isReadyForSave requires an exact match with one of these, the
  ''' grid's dropdown offers them, and HMapDrawExecute compares their upper-cased forms plus a few
  ''' alternative spellings.
  ''' </summary>
  Private Shared pDrawFuncNames() As String = {"Block einfügen", _
                                               "Polylinie", _
                                               "Linie", _
                                               "Kreis", _
                                               "Bogen", _
                                               "Band", _
                                               "Lisp-Funktion", _
                                               "DKM_to_ÖCAD", _
                                               "DKM_to_PRILEVEX", _
                                               "DKM-Element-Löschen", _
                                               "Trennstück-Rahmen", _
                                               "Trennstück-Block", _
                                               "Trennstück-Export", _
                                               "Kreuzende L brechen", _
                                               "Fernziel Einf Dreh", _
                                               "Block ersetzen"}

  ''' <summary>
  ''' pEnabled is the cached result of Initialize. pEnableEvaluated marks that config files were
  ''' found, so the directory scan is skipped on later calls.
  ''' </summary>
  Private pEnabled As Boolean = False
  Private pEnableEvaluated As Boolean = False
  Private pDrawFuncConfig As New HMapDrawFuncConfig
  ''' <summary>
  ''' While True, addToTree skips EnsureVisible for each node, so bulk loads do not scroll the tree
  ''' once per entry.
  ''' </summary>
  Private pIsInitializing As Boolean = False
  Private Const pTreeNodeIconImg_EmptyKey As String = "TORTERIO_HMapEmptyIcon"
  ''' <summary>
  ''' Shared hand-off between the drop target, which sets it, and HMapDrawExecute, which reads it.
  ''' It keeps the last dropped function until the next drop.
  ''' </summary>
  Friend Shared pLastDroppedDrawFunc As HMapDrawFunc = Nothing
  ''' <summary>
  ''' Calls Update only when the size really changed. The previous size is kept in pPrevSize, which
  ''' is declared further down.
  ''' </summary>
  Private Sub UC_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    If Me.Size <> pPrevSize Then
      Me.Update()
      pPrevSize = Me.Size
    End If
  End Sub
  ''' <summary>
  ''' Returns whether at least one config file could be listed. The scan, the layout fix and the
  ''' image list setup run only while pEnableEvaluated is False, so repeated calls just reset the
  ''' grid and return the cached flag.
  ''' </summary>
  Public Function Initialize() As Boolean
    Dim TreeImg As System.Drawing.Image
    Dim ConfigFiles As ReadOnlyCollection(Of String)
    Dim ConfigDirName As String

    ' The grid gets a fresh empty function on every call, even when the rest is skipped.
    PG_HMapDrawFunc.SelectedObject = New HMapDrawFunc

    If Not pEnableEvaluated Then
      ' pIsInitializing stays True while fillConfigFiles selects an entry, because that selection
      ' already triggers a full file load through SelectedIndexChanged.
      pIsInitializing = True
      TREE_HMapDraw_Functions.SuspendLayout()
      ' Config files live in HMapNET\HMapDrawFunctions below the apps path stored in My.Settings.
      ' Only that top level is searched, for *.xml.
      ConfigDirName = My.Computer.FileSystem.CombinePath(My.Settings.TORTERIOAcadAppsPath, "HMapNET\HMapDrawFunctions")
      If My.Computer.FileSystem.DirectoryExists(ConfigDirName) Then
        pConfigDirName = ConfigDirName
        ConfigFiles = My.Computer.FileSystem.GetFiles(ConfigDirName, FileIO.SearchOption.SearchTopLevelOnly, {"*." & pCfgFileExtension})
        If Not ConfigFiles Is Nothing AndAlso ConfigFiles.Count > 0 Then
          fillConfigFiles(ConfigFiles)
          ' pEnableEvaluated is set only in this branch. When the directory or the files are
          ' missing, a later call searches again and still returns False.
          pEnabled = COMB_HMapDrawMain_ConfigFile.Items.Count > 0
          pEnableEvaluated = True
        End If
      End If

      'Höhe anpassen
      TREE_HMapDraw_Functions.Height = CMD_DrawFunc_DeleteFromTree.Top - 5
      Panel4.Height = CMD_DrawFunc_SaveToTree.Top - 5

      'ImgList initialisieren
      If Not TreeImgLst.Images.ContainsKey(pTreeNodeIconImg_EmptyKey) Then
        ' An empty 16x16 bitmap is the icon for group nodes and for function nodes without a
        ' preview, so those nodes show a blank space rather than some other image from the list.
        TreeImg = New Bitmap(16, 16)
        TreeImgLst.Images.Add(pTreeNodeIconImg_EmptyKey, TreeImg)
      End If
      TREE_HMapDraw_Functions.ResumeLayout()
      pIsInitializing = False
    End If

    ' Returns the cached result on every call after the first successful evaluation.
    Return pEnabled
  End Function
  Private pPrevSize As System.Drawing.Size = New System.Drawing.Size(0, 0)
  ''' <summary>
  ''' Keeps the tree and Panel4 ending 5 pixels above the save button whenever either one resizes.
  ''' Initialize measures the tree against the delete button instead.
  ''' </summary>
  Private Sub UC_HMapDrawUI_Resize(sender As Object, e As EventArgs) Handles TREE_HMapDraw_Functions.Resize, Panel4.Resize
    'Höhe anpassen
    TREE_HMapDraw_Functions.Height = CMD_DrawFunc_SaveToTree.Top - 5
    Panel4.Height = CMD_DrawFunc_SaveToTree.Top - 5
  End Sub
  ''' <summary>
  ''' Rebuilds the combo from the found files and picks one entry. Setting SelectedIndex raises
  ''' SelectedIndexChanged, which loads that file into the tree, so the chosen entry is loaded while
  ''' this method runs.
  ''' </summary>
  Private Sub fillConfigFiles(ByRef ConfigFiles As ReadOnlyCollection(Of String))
    Dim ConfigFileInfo As String
    Dim ConfigFileInfo_Kataster As String = ""
    Dim ConfigFileIndex_Kataster As Integer = -1

    COMB_HMapDrawMain_ConfigFile.Items.Clear()

    For Each CfgFile As String In ConfigFiles
      ConfigFileInfo = getFileInfoForCOMBO(CfgFile)
      ' Entries whose file vanished since the scan give an empty name and are left out.
      If Not (ConfigFileInfo Is Nothing OrElse ConfigFileInfo.Length = 0) Then
        COMB_HMapDrawMain_ConfigFile.Items.Add(ConfigFileInfo)
        ' A name equal to the remembered last configuration, ignoring case, is selected
        ' immediately.
        If ConfigFileInfo.ToUpper() = My.Settings.HMapDraw_LastConfig.ToUpper Then
          COMB_HMapDrawMain_ConfigFile.SelectedIndex = COMB_HMapDrawMain_ConfigFile.Items.Count - 1
        ElseIf ConfigFileInfo.ToUpper Like "HMAP_KATASTER*" Then
          If ConfigFileInfo.ToUpper > ConfigFileInfo_Kataster.ToUpper Then
            ConfigFileInfo_Kataster = ConfigFileInfo
            ConfigFileIndex_Kataster = COMB_HMapDrawMain_ConfigFile.Items.Count - 1
          End If
        End If
      End If
    Next

    ' The fallback applies only when the last configuration was not found: the highest Kataster
    ' entry is chosen, otherwise the first entry.
    If COMB_HMapDrawMain_ConfigFile.Items.Count > 0 AndAlso COMB_HMapDrawMain_ConfigFile.SelectedIndex < 0 Then
      If ConfigFileIndex_Kataster < 0 Then
        COMB_HMapDrawMain_ConfigFile.SelectedIndex = 0
      Else
        COMB_HMapDrawMain_ConfigFile.SelectedIndex = ConfigFileIndex_Kataster
      End If
    End If
  End Sub
  ''' <summary>
  ''' Returns the file name without its directory, or an empty string when the file does not exist.
  ''' The combo, fillConfigFiles and the export handler all use this as the key for the last
  ''' configuration.
  ''' </summary>
  Private Function getFileInfoForCOMBO(FullFileName As String) As String
    Dim ConfigFileInfo As String = ""

    If My.Computer.FileSystem.FileExists(FullFileName) Then
      ConfigFileInfo = My.Computer.FileSystem.GetFileInfo(FullFileName).Name
    End If

    Return ConfigFileInfo
  End Function

  Private Sub COMB_HMapDrawMain_ConfigFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMB_HMapDrawMain_ConfigFile.SelectedIndexChanged
    Dim FullFileName As String

    ' Every selection change reloads the file and replaces the tree contents. A missing file only
    ' shows a message and leaves the tree as it was.
    FullFileName = My.Computer.FileSystem.CombinePath(pConfigDirName, COMB_HMapDrawMain_ConfigFile.Text)
    If My.Computer.FileSystem.FileExists(FullFileName) Then
      pIsInitializing = True
      TREE_HMapDraw_Functions.SuspendLayout()
      importConfigFromFile(FullFileName)
      TREE_HMapDraw_Functions.ResumeLayout()
      pIsInitializing = False
    Else
      MsgBox("Datei '" & FullFileName & "' existiert nicht")
    End If
  End Sub
  ''' <summary>
  ''' Accepts a drop only when the data offers a format whose name starts with the tested prefix;
  ''' anything else shows the no-drop cursor. The drop handler then reads the entity from the
  ''' editor's previous selection, not from the drag data.
  ''' </summary>
  Private Sub PG_HMapDrawFunc_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PG_HMapDrawFunc.DragEnter
    Dim Formats() As String
    e.Effect = DragDropEffects.None
    Formats = e.Data.GetFormats()
    For i As Integer = 0 To Formats.GetUpperBound(0)
      If Formats(i).StartsWith("AutoCAD.") Then
        e.Effect = DragDropEffects.Copy
        Exit For
      End If
    Next
  End Sub
  ''' <summary>
  ''' Builds a new function template from the entity that was dragged in. The first object of the
  ''' previous selection is opened read-only: its type picks FunctionName, a block reference also
  ''' supplies the block name, and its layer becomes LayerName. Any error is swallowed and the grid
  ''' keeps its old object.
  ''' </summary>
  Private Sub PG_HMapDrawFunc_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PG_HMapDrawFunc.DragDrop
    Dim SelResult As PromptSelectionResult
    Dim Ent As Entity
    Dim TrAct As Transaction = Nothing
    Dim AcadDoc As Document = Nothing
    Dim DrawFunc As HMapDrawFunc

    Try
      AcadDoc = TORTERIOAcConn.AcadDocument_Current
      TrAct = AcadDoc.TransactionManager.StartTransaction()
      SelResult = AcadDoc.Editor.SelectPrevious()
      If Not SelResult Is Nothing AndAlso SelResult.Status = Bricscad.EditorInput.PromptStatus.OK AndAlso SelResult.Value.GetObjectIds().Length > 0 Then
        Ent = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, SelResult.Value(0).ObjectId, Teigha.DatabaseServices.OpenMode.ForRead), Entity)
        DrawFunc = New HMapDrawFunc
        ' Matching is on the simple type name. Polyline, Polyline2d and Polyline3d all map to
        ' Polylinie. Other types leave FunctionName empty, so isReadyForSave stays False until the
        ' user chooses one.
        Select Case Ent.GetType.Name
          Case GetType(BlockReference).Name
            DrawFunc.FunctionName = "Block einfügen"
            DrawFunc.BlockName = TORTERIOAcTools.getBlockName(TrAct, CType(Ent, BlockReference), True)
          Case GetType(Polyline).Name, GetType(Polyline2d).Name, GetType(Polyline3d).Name
            DrawFunc.FunctionName = "Polylinie"
          Case GetType(Line).Name
            DrawFunc.FunctionName = "Linie"
          Case GetType(Arc).Name
            DrawFunc.FunctionName = "Bogen"
          Case GetType(Circle).Name
            DrawFunc.FunctionName = "Kreis"
        End Select
        DrawFunc.LayerName = Ent.Layer
        PG_HMapDrawFunc.SelectedObject = DrawFunc
      End If

    Catch ex As Exception
      'nix tun
    Finally
      ' The transaction is only disposed, never committed. Nothing is written in it, because the
      ' entity is only read.
      If Not TrAct Is Nothing Then
        TrAct.Dispose()
        TrAct = Nothing
      End If
    End Try
  End Sub
  Private Sub PG_HMapDrawFunc_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PG_HMapDrawFunc.PropertyValueChanged
    ' The property grid edits its object in place, so after each change the save button shows
    ' whether that object now passes isReadyForSave. An empty grid disables the button.
    CMD_DrawFunc_SaveToTree.Enabled = Not PG_HMapDrawFunc.SelectedObject Is Nothing AndAlso CType(PG_HMapDrawFunc.SelectedObject, HMapDrawFunc).isReadyForSave
  End Sub
  Private Sub CMD_DrawFunc_NewForTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_DrawFunc_NewForTree.Click
    PG_HMapDrawFunc.SelectedObject = New HMapDrawFunc
  End Sub
  ''' <summary>
  ''' Stores the grid's object in the tree and in pDrawFuncConfig through addToTree. An entry with
  ''' the same TreePosition and Name is replaced rather than duplicated. A block preview icon is set
  ''' only when BlockName is filled.
  ''' </summary>
  Private Sub CMD_DrawFunc_SaveToTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_DrawFunc_SaveToTree.Click
    Dim DrawFunc As HMapDrawFunc
    Dim TreeNode As TreeNode

    If Me.PG_HMapDrawFunc.SelectedObject Is Nothing Then MsgBox("Fehler beim Speichern der HMap-Zeichnungsfunktion") : Exit Sub
    DrawFunc = CType(Me.PG_HMapDrawFunc.SelectedObject, HMapDrawFunc)
    TreeNode = DrawFunc.addToTree(Me, Me.TREE_HMapDraw_Functions, Me.pDrawFuncConfig)
    If TreeNode Is Nothing Then
      MsgBox("Fehler beim Speichern der HMap-Zeichnungsfunktion")
    ElseIf CType(Me.PG_HMapDrawFunc.SelectedObject, HMapDrawFunc).BlockName.Length > 0 Then
      DrawFunc.setTreeNodeImage(TreeNode, TreeImgLst)
    End If
  End Sub
  ''' <summary>
  ''' Deletes the selected function. Its object is removed from pDrawFuncConfig by reference,
  ''' because the node's Tag is the same instance addToTree appended. Afterwards, group nodes left
  ''' without children are removed going upwards.
  ''' </summary>
  Private Sub CMD_DrawFunc_DeleteFromTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_DrawFunc_DeleteFromTree.Click
    Dim Node As TreeNode
    Dim ParentNode As TreeNode
    If Me.TREE_HMapDraw_Functions.SelectedNode Is Nothing Then Exit Sub
    Node = Me.TREE_HMapDraw_Functions.SelectedNode
    ' Only function nodes carry a Tag. Group nodes are refused with a message, even when they are
    ' empty.
    If Not Node.Tag Is Nothing Then
      'Node ist DrawFunc-Item, muss dann in den Userdata gespeichert sein
      Me.pDrawFuncConfig.FunctionsList.Remove(Node.Tag)
      'Eltern- und Kindnodes leeren
      ParentNode = Node.Parent
      Node.Remove()
      ' The climb stops at the first ancestor that still has children. For example, with only
      ' \A\B\C in the tree, deleting C also removes B and A. If A still holds another entry, only
      ' B goes.
      Do While Not ParentNode Is Nothing
        Node = ParentNode
        If Node.Nodes.Count > 0 Then
          ParentNode = Nothing
        Else
          ParentNode = Node.Parent
          Node.Remove()
        End If
      Loop
    Else
      MsgBox("Element kann nicht entfernt werden, solange darunter weitere Objekte enthalten sind")
    End If
  End Sub
  ''' <summary>
  ''' Writes the config, stores the saved file name as the last configuration, and reruns Initialize
  ''' with the guard cleared. The combo is refilled from the config directory, so the new file is
  ''' selected and reloaded only when it was saved into that directory.
  ''' </summary>
  Private Sub CMD_DrawFunc_ConfigExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_DrawFunc_ConfigExport.Click
    Dim FullFileName As String

    FullFileName = exportConfigToFile()
    If FullFileName.Length > 0 AndAlso My.Computer.FileSystem.FileExists(FullFileName) Then
      My.Settings.HMapDraw_LastConfig = getFileInfoForCOMBO(FullFileName)
      pEnableEvaluated = False
      Initialize()
    End If
  End Sub
  ''' <summary>
  ''' Loads any chosen file into the tree without saving it or adding it to the combo. The message
  ''' asks the user to export the result to keep it.
  ''' </summary>
  Private Sub CMD_DrawFunc_ConfigImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_DrawFunc_ConfigImport.Click
    Dim FullFileName As String
    Dim OpenFileDialog As New OpenFileDialog
    With OpenFileDialog
      .CheckFileExists = True
      .CheckPathExists = True
      .DefaultExt = "txt"
      .InitialDirectory = "C:\"
      If .ShowDialog = DialogResult.OK Then
        FullFileName = .FileName
        importConfigFromFile(FullFileName)
        MsgBox("Bitte importierte Daten mittels 'Einstellungen exportieren' speichern")
      End If
    End With
  End Sub
  Private Sub CMD_LayerState_Click(sender As Object, e As EventArgs) Handles CMD_LayerState.Click
    HMapCommandStartFromInternal("HMapDraw_SetLayerFilter")
  End Sub

  ''' <summary>
  ''' Returns the full path that was written, or an empty string on cancel or error; the caller
  ''' checks Length. The whole pDrawFuncConfig, functions and layer filters together, is serialized
  ''' to XML.
  ''' </summary>
  Private Function exportConfigToFile() As String
    Dim FullFileName As String = ""
    Dim SaveFileDialog As New SaveFileDialog
    Dim DialogResult As DialogResult
    Dim ConfigFileStream As FileStream = Nothing

    exportConfigToFile = ""
    Try

      With SaveFileDialog
        .CheckFileExists = False
        .AddExtension = True
        .CheckPathExists = True
        .CreatePrompt = False
        .DefaultExt = pCfgFileExtension
        .Filter = "XML-files (*.xml)|*.xml"
        .InitialDirectory = pConfigDirName
        .OverwritePrompt = True
        DialogResult = .ShowDialog
      End With

      If DialogResult = System.Windows.Forms.DialogResult.OK Then
        FullFileName = SaveFileDialog.FileName
        If My.Computer.FileSystem.FileExists(FullFileName) Then
          'ansonsten wird Exception geworfen, Dateien scheinen nicht ganz overwrited werden zu können
          My.Computer.FileSystem.DeleteFile(FullFileName)
        End If
        ' This point is reached only when the old file could be deleted. Otherwise the message
        ' below reports that it cannot be overwritten.
        If Not My.Computer.FileSystem.FileExists(FullFileName) Then

          Dim DirName As String = My.Computer.FileSystem.GetParentPath(SaveFileDialog.FileName)
          If Not My.Computer.FileSystem.DirectoryExists(DirName) Then
            My.Computer.FileSystem.CreateDirectory(DirName)
          End If
          If My.Computer.FileSystem.DirectoryExists(DirName) Then
            Dim HMapDrawSerializer As New XmlSerializer(GetType(HMapDrawFuncConfig))
            ' CreateNew throws if the file exists again by now. The catch reports that, and the
            ' Finally closes the stream.
            ConfigFileStream = New FileStream(FullFileName, FileMode.CreateNew)
            HMapDrawSerializer.Serialize(ConfigFileStream, pDrawFuncConfig)
            exportConfigToFile = FullFileName
          Else
            MsgBox("Verzeichnis '" & DirName & "' existiert nicht und kann nicht angelegt werden, Funktion wurde abgebrochen")
          End If
        Else
          MsgBox("Datei existiert bereits und kann nicht überschrieben werden, Funktion wurde abgebrochen")
        End If
      End If
    Catch ex As Exception
      MsgBox("Unbekannter Fehler bei Export der KonfigurationsDaten" & vbNewLine & ex.Message)
      exportConfigToFile = ""
    Finally
      If Not ConfigFileStream Is Nothing Then ConfigFileStream.Close()
    End Try
  End Function
  ''' <summary>
  ''' Clears the tree and refills it from the file. Names ending in .XML, in any case, are
  ''' deserialized and rebuild both the tree and the layer filter grid. Any other file is read as
  ''' semicolon-separated text that replaces only the functions and keeps the current layer filters.
  ''' </summary>
  Private Sub importConfigFromFile(FullFileName As String)
    'zuerst aufräumen
    Me.TREE_HMapDraw_Functions.Nodes.Clear()
    Dim ConfigFileStream As FileStream = Nothing

    Try
      If My.Computer.FileSystem.FileExists(FullFileName) Then
        If FullFileName.ToUpper.EndsWith(".XML") Then
          ' The filter grid is emptied before the XML is read, so filters from the previous file
          ' do not stay visible next to the new ones.
          Me.DGV_LayerReplaces.Rows.Clear()
          Dim HMapDrawSerializer As New XmlSerializer(GetType(HMapDrawFuncConfig))
          ConfigFileStream = New FileStream(FullFileName, FileMode.Open, FileAccess.Read)
          Dim ImportedData As New HMapDrawFuncConfig
          ImportedData = CType(HMapDrawSerializer.Deserialize(ConfigFileStream), HMapDrawFuncConfig)
          ' The config starts empty here because addToTree appends each item to pDrawFuncConfig
          ' itself. Re-adding the items one by one leaves exactly one copy of each, and each gets
          ' its tree node.
          If Not ImportedData Is Nothing AndAlso Not ImportedData.FunctionsList Is Nothing AndAlso ImportedData.FunctionsList.Count > 0 Then
            pDrawFuncConfig = New HMapDrawFuncConfig
            For Each DrawFuncItem As HMapDrawFunc In ImportedData.FunctionsList
              Dim TreeNode As System.Windows.Forms.TreeNode = DrawFuncItem.addToTree(Me, Me.TREE_HMapDraw_Functions, Me.pDrawFuncConfig)
              If Not TreeNode Is Nothing AndAlso DrawFuncItem.BlockName.Length > 0 Then
                DrawFuncItem.setTreeNodeImage(TreeNode, TreeImgLst)
              End If
            Next
          End If
          ' Each filter becomes a grid row and an entry in pDrawFuncConfig. Column 2 of the row
          ' holds the filter string that getCombinedLayerName and the DKM conversions read later.
          If Not ImportedData Is Nothing AndAlso Not ImportedData.LayerFilterList Is Nothing AndAlso ImportedData.LayerFilterList.Count > 0 Then
            If pDrawFuncConfig Is Nothing Then pDrawFuncConfig = New HMapDrawFuncConfig
            For Each LayerFilterItem As HMapLayerFilter In ImportedData.LayerFilterList
              LayerFilterItem.addToDatagrid(Me.DGV_LayerReplaces, Me.pDrawFuncConfig)
            Next
          Else
          End If
          ' The combo's current text is remembered as the last configuration, so fillConfigFiles
          ' selects it again next time.
          My.Settings.HMapDraw_LastConfig = COMB_HMapDrawMain_ConfigFile.Text
        Else 'wenn eintragungen von der Excel nach ASCII-Import übertragen werden
          ' The text branch clears only the function list. Layer filters and their grid rows stay
          ' as they are.
          pDrawFuncConfig.FunctionsList.Clear()
          Dim DrawFuncArr As New ArrayList
          Dim cont As String = My.Computer.FileSystem.ReadAllText(FullFileName, System.Text.Encoding.Default)
          ' CR characters are dropped so that both CRLF and LF files split into the same lines.
          ' Encoding.Default reads the file in the system code page.
          Dim contlines() As String = cont.Replace(vbCr, "").Split(vbLf)
          For Each lne As String In contlines
            ' Blank lines and the header line starting with Name;TreePosition are skipped.
            If lne.Trim.Length > 0 AndAlso Not lne.StartsWith("Name;TreePosition") Then
              Dim DrawFunc As New HMapDrawFunc
              ' Quotes are removed before splitting. Columns: 0 Name, 1 TreePosition, 3
              ' FunctionName, 4 LayerName, 5 LispString, 6 BlockName; column 2 is not read. For
              ' example, Fence;Border\Lines;x;Linie;L1 gives a Linie function named Fence under
              ' Border\Lines on layer L1.
              Dim ValArr() As String = lne.Replace("""", "").Split(";")
              ' With fewer than four fields, Name, TreePosition and FunctionName stay empty, yet
              ' the object is still collected and later added to the tree.
              If ValArr.GetUpperBound(0) >= 3 Then
                DrawFunc.Name = ValArr(0).Trim
                DrawFunc.TreePosition = ValArr(1).Trim
                DrawFunc.FunctionName = ValArr(3).Trim
              End If
              If ValArr.GetUpperBound(0) >= 4 AndAlso ValArr(4).Trim.Length > 0 Then DrawFunc.LayerName = ValArr(4).Trim
              If ValArr.GetUpperBound(0) >= 5 AndAlso ValArr(5).Trim.Length > 0 Then DrawFunc.LispString = ValArr(5).Trim
              If ValArr.GetUpperBound(0) >= 6 AndAlso ValArr(6).Trim.Length > 0 Then DrawFunc.BlockName = ValArr(6).Trim
              DrawFuncArr.Add(DrawFunc)
            End If
          Next
          ' Layout is suspended during the bulk add and resumed in the Finally, even when an add
          ' throws. That exception is swallowed here.
          Me.TREE_HMapDraw_Functions.SuspendLayout()
          Try
            For Each DrawFunc As HMapDrawFunc In DrawFuncArr
              Dim TreeNode As System.Windows.Forms.TreeNode = DrawFunc.addToTree(Me, Me.TREE_HMapDraw_Functions, Me.pDrawFuncConfig)
              If Not TreeNode Is Nothing AndAlso DrawFunc.BlockName.Length > 0 Then
                DrawFunc.setTreeNodeImage(TreeNode, TreeImgLst)
              End If
            Next
          Catch ex As Exception
          Finally
            Me.TREE_HMapDraw_Functions.ResumeLayout()
          End Try
        End If
      Else
        MsgBox("Datei '" & FullFileName & "' existiert nicht, Funktion wurde abgebrochen")
      End If
    Catch ex As Exception
      MsgBox("Unbekannter Fehler bei Import der KonfigurationsDaten" & vbNewLine & ex.Message)
    Finally
      If Not ConfigFileStream Is Nothing Then ConfigFileStream.Close()
    End Try
  End Sub

  ''' <summary>
  ''' Gives the tree focus as soon as the pointer enters it, so it reacts to input without a prior
  ''' click.
  ''' </summary>
  Private Sub TREE_HMapDraw_Functions_MouseEnter(sender As Object, e As EventArgs) Handles TREE_HMapDraw_Functions.MouseEnter
    If Not TREE_HMapDraw_Functions.Focused Then TREE_HMapDraw_Functions.Focus()
  End Sub
  ''' <summary>
  ''' A left click on a function node puts a shallow clone into the grid, so edits do not change the
  ''' stored entry until it is saved. A click on a group node or on empty space clears the grid,
  ''' which also stops MouseMove from starting a drag.
  ''' </summary>
  Private Sub TREE_HMapDraw_Functions_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TREE_HMapDraw_Functions.MouseDown
    If e.Button = Windows.Forms.MouseButtons.Left Then
      Try
        Dim Node As TreeNode = TREE_HMapDraw_Functions.GetNodeAt(e.Location)
        If Not Node Is Nothing AndAlso Not Node.Tag Is Nothing AndAlso TypeOf (Node.Tag) Is HMapDrawFunc Then
          PG_HMapDrawFunc.SelectedObject = CType(Node.Tag, HMapDrawFunc).Clone
        Else
          PG_HMapDrawFunc.SelectedObject = Nothing
        End If
      Catch ex As Exception
      End Try
    End If
  End Sub
  ''' <summary>
  ''' A mouse move with the left button held, while the grid holds an object, starts a drag of that
  ''' object into the drawing. The data is stored under the HMapDrawFunc type, which is the key
  ''' OnDrop looks up.
  ''' </summary>
  Private Sub TREE_HMapDraw_Functions_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TREE_HMapDraw_Functions.MouseMove
    'Dieser Code zeigt unter .Net13 in der Debug-Umgebung immer wieder unerklärliche Aufrufe!
    '  eine seltsame Sache ist auch, dass KeyPress noch während eigentlich der Cursor schon weg ist,
    '  aufgerufen wird, als ob der Keyboardbuffer trotz Cursorwegbewegung auf die Maus wartet
    '  (unanhängig davon, ob TasteDown initéial gedrückt ist oder nicht)
    If e.Button = Windows.Forms.MouseButtons.Left AndAlso Not (PG_HMapDrawFunc.SelectedObject Is Nothing) Then
      Try
        ' The control is disabled for the duration of the drag and enabled again in the Finally,
        ' even when the drag fails.
        Me.Enabled = False
        Dim dataObj As New DataObject()
        dataObj.SetData(GetType(HMapDrawFunc), PG_HMapDrawFunc.SelectedObject)
        Bricscad.ApplicationServices.Application.DoDragDrop(TREE_HMapDraw_Functions, dataObj, _
                                               DragDropEffects.Copy, _
                                               New HMapDrawFunc_DropTarget())
      Catch ex As Exception
        'nix tun
      Finally
        Me.Enabled = True
      End Try
    End If
  End Sub
  ''' <summary>
  ''' Drop target passed to the drag started in MouseMove. It turns a drop into the internal command
  ''' that runs the function.
  ''' </summary>
  Public Class HMapDrawFunc_DropTarget
    Inherits Bricscad.Windows.DropTarget
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Takes the dropped function, stores it in the shared pLastDroppedDrawFunc, and starts the
    ''' internal HMapDrawFuncDropped command. HMapDrawExecute reads that same field. On Error Resume
    ''' Next means a failed drop has no visible effect.
    ''' </summary>
    Public Overrides Sub OnDrop(e As DragEventArgs)
      On Error Resume Next

      Dim DrawFunc As HMapDrawFunc
      DrawFunc = TryCast(e.Data.GetData(GetType(HMapDrawFunc)), HMapDrawFunc)
      If Not DrawFunc Is Nothing Then
        pLastDroppedDrawFunc = DrawFunc
        HMapCommandStartFromInternal("HMapDrawFuncDropped")
      End If
      On Error GoTo 0
    End Sub
  End Class
  ''' <summary>
  ''' Carries out pLastDroppedDrawFunc in the given document and transaction. First the layer is
  ''' settled: with no LayerName it is the active layer; otherwise a name is built from the selected
  ''' filter row and LayerName, then found or created. With a layer available, it becomes current
  ''' and the function name decides the action. Returns True once this dispatch ran, whatever the
  ''' helper reported, and False when there is no dropped function or no usable layer.
  ''' </summary>
  Public Shared Function HMapDrawExecute(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction) As Boolean
    Dim Erfolg As Boolean = False
    Dim Ok As Boolean

    Try
      Dim LayerData As LayerTableRecord
      Dim UC As UC_HMapDrawUI
      ' The shared method reaches the grid and the layer helpers through the instance held by
      ' HMapLoad.HMapDrawUI.
      UC = HMapLoad.HMapDrawUI
      If Not pLastDroppedDrawFunc Is Nothing Then
        LayerData = Nothing
        If pLastDroppedDrawFunc.LayerName.Length = 0 Then
          LayerData = TORTERIOAcTools.getLayerDef(TrAct, AcadDoc.Database, CType(TORTERIOAcConn.AcadDocCOM.ActiveLayer, BricscadDb.IAcadLayer).Name, OpenMode.ForRead)
        Else
          ' A filter row must be selected. Otherwise a message asks for one, LayerData stays
          ' Nothing and nothing is drawn.
          If UC.DGV_LayerReplaces.SelectedRows.Count > 0 Then
            Dim NewLayerName As String = UC.getCombinedLayerName
            LayerData = UC.findLayer(AcadDoc, TrAct, NewLayerName)
            If Not LayerData Is Nothing Then
              'wenn Layer existiert und er ist nicht gefroren oder aus, so muss er aufgetaut werden
              If LayerData.IsFrozen OrElse LayerData.IsOff Then
                LayerData.UpgradeOpen()
                If LayerData.IsFrozen Then LayerData.IsFrozen = False
                If LayerData.IsOff Then LayerData.IsOff = False
              End If
            Else
              'Wenn als Layername bereits das identische Ergebnis einer Layerkombination vorliegt, dann reicht es nicht aus, den
              'Layer bei der Kombination anzulegen, denn beim zweiten Aufruf dieses Codes wegen morphen von Objekt des gleichen Layers
              'in einem Durchlauf der HMapDrawFunc wird die Layerkombination durch konstantes Text, der erreicht wird, einen anderen
              'Layer identifizieren
              'Es MUSS also bereits hier erzeugt werden
              Dim NewLayerNameTst As String = NewLayerName
              ' One trailing ? or * is cut off, and the rest must be free of wildcards to be
              ' created. For example, ABCXYD* becomes ABCXYD and is created. AB?X* becomes AB?X,
              ' which is refused with a message, so nothing runs.
              If NewLayerName.EndsWith("?") OrElse NewLayerName.EndsWith("*") Then NewLayerNameTst = Mid(NewLayerNameTst, 1, NewLayerName.Length - 1)
              If Not NewLayerNameTst.Contains("?") AndAlso Not NewLayerNameTst.Contains("*") Then
                'wenn Layer nicht existiert, stoppt hier alles, er muss erst erzeugt werden
                'allerdings: bei klassischen Punktnummernlayer ist auch das Aufzeichnen von Zwischenpunktnummern ein Thema
                '(z.B.: aus einem Bogen-Layer in einen gerade Linien Layer) da muss dann auch ein nicht vorhandener Layer
                'automatisch erzeugt werden
                Dim NewLayerInfo As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, NewLayerNameTst, 7, -1, 0, "", True, True, 0)
                If NewLayerInfo.IsValid Then LayerData = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, NewLayerInfo, OpenMode.ForRead), LayerTableRecord)
              Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Layername '" & NewLayerName & "' (aus LayerFilter und Zeichnungsfunktion) ist nicht erstellbar", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                LayerData = Nothing
              End If
            End If
          Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Bitte im Layerfilter die Gruppenzeile aktivieren, in welcher die Zeichnungsfunktion auszuführen ist", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            LayerData = Nothing
          End If
        End If
        If Not LayerData Is Nothing Then
          ' Setting Clayer before the dispatch makes the commands sent below draw on this layer.
          ' It is also the fallback layer that DrawFunc_FernzielInsRot uses.
          AcadDoc.Database.Clayer = LayerData.ObjectId
          ' Matching uses the upper-cased FunctionName. Several cases also accept a spelling
          ' without umlauts or an English alias. A name not listed here does nothing but still
          ' counts as success.
          Select Case pLastDroppedDrawFunc.FunctionName.ToUpper
            Case "LINIE", "LINE"
              TORTERIOAcConn.AcSendCommand("_.line" & vbCr)
            Case "POLYLINIE"
              TORTERIOAcConn.AcSendCommand("_.pline" & vbCr)
            Case "BLOCK EINFÜGEN", "BLOCK EINFUEGEN", "BLOCK"
              ' HMapSymbols keys are "TORTERIOKey_" plus the upper-case block name; markErased and
              ' FernzielInsRot build the key the same way.
              Dim id As String = "TORTERIOKey_" & pLastDroppedDrawFunc.BlockName.ToUpper
              ' Block lookup order: a block registered in HMapBlockInfos is inserted from its full
              ' name; otherwise a block already defined in the drawing, with .DWG added to its
              ' upper-cased name; otherwise an existing DWG file path. If none applies, a message
              ' is posted.
              If HMapSymbols.HMapBlockInfos.Contains(id) = True Then
                Dim ShortBlDat As Type2Block
                ShortBlDat = CType(HMapSymbols.HMapBlockInfos(id), Type2Block)
                AcadInsertSimulate(ShortBlDat.BlockFullName, True, New Point3d, False, "")
              Else
                If TORTERIOAcTools.BlockExistsInDocument(TrAct, AcadDoc, pLastDroppedDrawFunc.BlockName) Then
                  Dim BlockName As String = pLastDroppedDrawFunc.BlockName.ToUpper
                  If Not BlockName.EndsWith(".DWG") Then BlockName = BlockName & ".DWG"
                  AcadInsertSimulate(BlockName, True, New Point3d, False, "")
                ElseIf pLastDroppedDrawFunc.BlockName.ToUpper.EndsWith(".DWG") AndAlso My.Computer.FileSystem.FileExists(pLastDroppedDrawFunc.BlockName) Then
                  AcadInsertSimulate(pLastDroppedDrawFunc.BlockName, True, New Point3d, False, "")
                Else
                  TORTERIOTools.TORTERIOMessaging.MessageAdd("Block für einfügen nicht gefunden '" & pLastDroppedDrawFunc.BlockName & "' aus HMapDrawFunctions", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
              End If
            Case "KREIS"
              TORTERIOAcConn.AcSendCommand("_.circle" & vbCr)
            Case "BOGEN"
              TORTERIOAcConn.AcSendCommand("_.arc" & vbCr)
            Case "BAND"
              ' The empty filter string passed here plays no part in how DrawFunc_Band works.
              If Not DrawFunc_Band(UC, AcadDoc, TrAct, pLastDroppedDrawFunc, "") Then TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Erstellen eines Band-Objekts", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Case "LISP-FUNKTION"
              ' The Lisp expression is trimmed and sent with a trailing carriage return, so the
              ' editor executes it like typed input.
              AcadDoc.SendStringToExecute(pLastDroppedDrawFunc.LispString.Trim & vbCr, True, True, False)
            Case "DKM_TO_ÖCAD", "DKM_TO_OECAD"
              ' The DKM conversions read the filter string from column 2 of the grid's current
              ' row, not from the selected row used for the layer above.
              Ok = DrawFunc_DKMtoOECAD(UC, AcadDoc, TrAct, pLastDroppedDrawFunc, UC.DGV_LayerReplaces.CurrentRow.Cells(2).Value.ToString)
              If Not Ok Then TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Konvertieren der DKM-Objekte zu ÖCAD-Layer aufgetreten", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Case "DKM_TO_PRILEVEX"
              Ok = DrawFunc_DKMtoPRILEVEX(UC, AcadDoc, TrAct, pLastDroppedDrawFunc, UC.DGV_LayerReplaces.CurrentRow.Cells(2).Value.ToString)
              If Not Ok Then TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Konvertieren der DKM-Objekte zu PRILEVEX-Struktur aufgetreten", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Case "DKM-ELEMENT-LÖSCHEN", "DKM-ELEMENT-LOESCHEN"
              'wird nicht übersetzt und soll als Deutsch bestehen bleiben!
              Ok = DrawFunc_markErased(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
              If Not Ok Then TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Setzen von Löschmarkierungen", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Case "TRENNSTÜCK-RAHMEN", "TRENNSTUECK-RAHMEN"
              Ok = DrawFunc_TrennstueckRahmen(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
              If Not Ok Then TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Trennstück-Rahmen zeichnen", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Case "TRENNSTÜCK-BLOCK", "TRENNSTUECK-BLOCK"
              Ok = DrawFunc_TrennstueckBlock(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
            Case "TRENNSTÜCK-EXPORT", "TRENNSTUECK-EXPORT"
              Ok = DrawFunc_TrennstueckExport(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
            Case "KREUZENDE L BRECHEN"
              Ok = DrawFunc_breakLines(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
            Case "FERNZIEL EINF DREH"
              Ok = DrawFunc_FernzielInsRot(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
            Case "BLOCK ERSETZEN"
              Ok = DrawFunc_BlockReplace(UC, AcadDoc, TrAct, pLastDroppedDrawFunc)
          End Select
          Erfolg = True
        End If
      End If
    Catch ex As Exception
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Ausführung der Funktion '" & pLastDroppedDrawFunc.Name & "' aus HMapDrawFunctions", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
    End Try
    HMapDrawExecute = Erfolg
  End Function
  ''' <summary>
  ''' Combines the filter string in column 2 of the first selected row with the dropped function's
  ''' LayerName. Callers check SelectedRows.Count first, because SelectedRows(0) fails when nothing
  ''' is selected.
  ''' </summary>
  Private Function getCombinedLayerName() As String
    Dim Str1 As String
    Dim Str2 As String
    Str1 = DGV_LayerReplaces.SelectedRows(0).Cells(2).Value.ToString
    Str2 = pLastDroppedDrawFunc.LayerName
    getCombinedLayerName = getCombinedLayerName(Str1, Str2)
  End Function
  ''' <summary>
  ''' Builds a concrete layer name from a filter pattern St1 and a replacement pattern St2. A
  ''' leading * in St2 becomes as many ? as St1 has characters before its first ?. A trailing * is
  ''' filled with the rest of St1. Then the ? positions are filled in both directions. Example with
  ''' St1 ABC??D* and St2 *XY*: St2 becomes ???XY*, then ???XYD*. The ?? in St1 take XY, giving
  ''' ABCXYD*. The result's ??? then take ABC, so ABCXYD* is returned.
  ''' </summary>
  Private Function getCombinedLayerName(ByRef Str1 As String, ByRef Str2 As String) As String
    Dim St1 As String, St2 As String
    St1 = Str1.Trim
    St2 = Str2.Trim
    'aus der Kombination der beiden Layerstbezeichnungen (abzug der Layerkombinationszeichen am ersten Zeichen der ersetzenden Bezeichnung) ein neuer Layername errechnet (entsprechend mit Fragezeichen und *)
    'dabei muss maximal, falls das ersetzende Element als * geschlossen ist, das ersetzende Element mit der Restbezeichnung ergänzt werden
    Do While St2.StartsWith("**")
      St2 = Mid(St2, 2)
    Loop
    ' The prefix length comes from the first ? in St1 only. For example, St1 ABC??D* gives three
    ' ?, which keep the first three characters of St1 open to be filled later.
    If St1.Contains("?") AndAlso St2.StartsWith("*") Then
      Dim FragezeichenPos As Integer = St1.IndexOf("?")
      St2 = StrDup(FragezeichenPos, "?") & Mid(St2, 2)
    End If
    'letzendlich muss noch sichergestellt werden, dass abschliessendes * entsprechend ersetzt wird
    If St2.EndsWith("*") AndAlso St1.Length > St2.Length Then
      Dim EndSternPos As Integer = St2.Length - 1
      St2 = Mid(St2, 1, EndSternPos) & Mid(St1, EndSternPos + 1)
    End If
    getCombinedLayerName = St2
    ' St1 is overwritten with its ? filled from St2, and that filled St1 then fills the ? of the
    ' result. The caller's Str1 stays as it was, because St1 is a trimmed copy.
    replaceQuestionMarks(St2, St1)
    replaceQuestionMarks(St1, getCombinedLayerName)
  End Function
  ''' <summary>
  ''' Fills each ? in ToStr, from the first ? onwards, with the character at the same index in
  ''' FromStr, and stops at the end of either string. The filled text is written back through ToStr.
  ''' </summary>
  Private Function replaceQuestionMarks(ByRef FromStr As String, ByRef ToStr As String) As Boolean
    Dim ToStrMod As String = ToStr
    Dim Pos As Integer = ToStr.IndexOf("?")
    If Pos >= 0 Then
      While Pos < ToStrMod.Length AndAlso Pos < FromStr.Length
        If Mid(ToStrMod, Pos + 1, 1) = "?" Then ToStrMod = Mid(ToStrMod, 1, Pos) & Mid(FromStr, Pos + 1, 1) & Mid(ToStrMod, Pos + 2)
        Pos += 1
      End While
    End If
    ' A trailing * in ToStr is replaced by the rest of FromStr from the same index, but only when
    ' FromStr is at least as long as ToStr. For example, ToStr AB* with FromStr ABCDE gives ABCDE.
    If ToStrMod.EndsWith("*") AndAlso Not (FromStr.Length < ToStr.Length) Then
      ToStrMod = Mid(ToStrMod, 1, ToStrMod.Length - 1)
      ToStrMod = ToStrMod & Mid(FromStr, ToStrMod.Length + 1)
    End If
    ToStr = ToStrMod
  End Function

  ''' <summary>
  ''' Returns the first non-erased layer whose upper-cased name matches, or Nothing. A name
  ''' containing ? or * is matched with VB Like, where # also stands for a single digit. Any other
  ''' name must be equal. When several layers match a pattern, the first one in layer table order
  ''' wins.
  ''' </summary>
  Private Function findLayer(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, LayerName As String) As LayerTableRecord
    Dim Ltr As LayerTableRecord = Nothing
    Dim Lyt As LayerTable

    Lyt = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, AcadDoc.Database.LayerTableId, OpenMode.ForRead), LayerTable)
    For Each Lid As Teigha.DatabaseServices.ObjectId In Lyt
      If Lid.IsValid AndAlso Not Lid.IsErased Then
        Dim UseIt As Boolean = False
        Dim LayerRec As LayerTableRecord = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Lid, OpenMode.ForRead), LayerTableRecord)
        If LayerName.Contains("?") OrElse LayerName.Contains("*") Then
          UseIt = LayerRec.Name.ToUpper Like LayerName.ToUpper
        Else
          UseIt = LayerRec.Name.ToUpper = LayerName.ToUpper
        End If
        If UseIt Then
          Ltr = LayerRec
          Exit For
        End If
      End If
    Next
    findLayer = Ltr

  End Function

#Region "accessory functions"
  ''' <summary>
  ''' Walks every model space entity. Entities on layers with 2- or 3-character names get color
  ''' ByLayer, and those whose layer is in ConvList also get a copy on a layer named after the old
  ''' one plus _B. FIG020 and FIG024 references get their attributes hidden, and polylines get
  ''' linetype generation turned on. An exception on one entity clears Erfolg but the walk goes on.
  ''' The scaling step at the end runs only when no entity failed.
  ''' </summary>
  Private Shared Function DrawFunc_DKMtoPRILEVEX(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc, DestLayerFilter As String) As Boolean
    Dim Erfolg As Boolean = True
    Dim ConvList As String
    Dim EntNew As Entity
    Dim LayerIDNew As ObjectId

    ConvList = ";RG;KG;PG;VG;LG;BG;"
    Dim Model As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Teigha.DatabaseServices.OpenMode.ForRead)
    For Each Oid As Teigha.DatabaseServices.ObjectId In Model
      Try
        If Oid.IsValid AndAlso Not Oid.IsErased Then
          Dim BaseEnt As Teigha.DatabaseServices.Entity = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Oid, OpenMode.ForRead), Teigha.DatabaseServices.Entity)
          Dim LayerStr As String = BaseEnt.Layer
          If LayerStr.Length = 2 OrElse LayerStr.Length = 3 Then
            ' Color index 256 with method ByLayer is the ByLayer color. The entity is opened for
            ' write only when its color differs.
            If BaseEnt.Color <> Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256) Then
              BaseEnt.UpgradeOpen()
              BaseEnt.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
            End If
            ' The semicolons on both sides make this a whole-name test: KG matches ;KG; while KGX
            ' does not.
            If ConvList.Contains(";" & LayerStr & ";") Then
              Dim LayerIDstr As String = LayerStr & "_B"
              LayerIDNew = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, LayerIDstr, 7, -1, 0, "", True, True, 0)
              EntNew = CType(BaseEnt.Clone, Entity)
              EntNew.LayerId = LayerIDNew
              If Not Model.IsWriteEnabled Then Model.UpgradeOpen()
              Model.AppendEntity(EntNew)
              TrAct.AddNewlyCreatedDBObject(EntNew, True)
            End If
          End If
          ' The exact-type comparisons skip subclasses. Only plain BlockReference, Polyline and
          ' Polyline2d objects are changed by these three blocks.
          If BaseEnt.GetType.Equals(GetType(Teigha.DatabaseServices.BlockReference)) Then
            Dim Bref As BlockReference = CType(BaseEnt, BlockReference)
            If Bref.Name.ToUpper = "FIG020" OrElse Bref.Name.ToUpper = "FIG024" Then
              'Attribute bei diesen Blöcken ausblenden
              If Not Bref.AttributeCollection Is Nothing Then
                For Each attrId As Teigha.DatabaseServices.ObjectId In Bref.AttributeCollection
                  Dim attRef As Teigha.DatabaseServices.AttributeReference = CType(TrAct.GetObject(attrId, OpenMode.ForWrite), Teigha.DatabaseServices.AttributeReference)
                  attRef.Visible = False
                Next
              End If
            End If
          End If
          If BaseEnt.GetType.Equals(GetType(Polyline)) Then
            Dim Plin As Polyline = CType(BaseEnt, Polyline)
            If Not Plin.Plinegen Then
              If Not Plin.IsWriteEnabled Then Plin.UpgradeOpen()
              Plin.Plinegen = True
            End If
          End If
          If BaseEnt.GetType.Equals(GetType(Teigha.DatabaseServices.Polyline2d)) Then
            Dim Plin As Teigha.DatabaseServices.Polyline2d = CType(BaseEnt, Teigha.DatabaseServices.Polyline2d)
            If Not Plin.LinetypeGenerationOn Then
              If Not Plin.IsWriteEnabled Then Plin.UpgradeOpen()
              Plin.LinetypeGenerationOn = True
            End If
          End If
        End If
      Catch ex As Exception
        Erfolg = False
      End Try
    Next

    If Erfolg Then
      Erfolg = HMapLoad.HMapCommands.HMap_DkmSymbScaleable_internal(AcadDoc, TrAct)
    End If

    DrawFunc_DKMtoPRILEVEX = Erfolg
  End Function
  ''' <summary>
  ''' Moves each entity on a layer with a 2- or 3-character name to a target layer built from its
  ''' old layer name and its kind. The target is getCombinedLayerName(DestLayerFilter, search
  ''' pattern), looked up with findLayer and created when it is missing and free of wildcards.
  ''' Entities whose target cannot be resolved stay where they are, and errors on single entities
  ''' are swallowed. Afterwards, two special blocks are adjusted.
  ''' </summary>
  Private Shared Function DrawFunc_DKMtoOECAD(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc, DestLayerFilter As String) As Boolean
    Dim Erfolg As Boolean = True

    Dim Model As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Teigha.DatabaseServices.OpenMode.ForRead)
    For Each Oid As Teigha.DatabaseServices.ObjectId In Model
      Try
        If Oid.IsValid AndAlso Not Oid.IsErased Then
          Dim BaseEnt As Teigha.DatabaseServices.Entity = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Oid, OpenMode.ForRead), Teigha.DatabaseServices.Entity)
          Dim LayerStr As String = BaseEnt.Layer.ToUpper.Trim
          If LayerStr.Length = 2 OrElse LayerStr.Length = 3 Then
            ' The kind letter is L for any Curve, B for a block reference, T for DBText and MText,
            ' and X for everything else.
            Dim TypeLetter As String = "X"
            If TypeOf BaseEnt Is Curve Then
              TypeLetter = "L"
            Else
              Select Case BaseEnt.GetType.Name
                Case GetType(BlockReference).Name
                  TypeLetter = "B"
                Case GetType(DBText).Name, GetType(MText).Name
                  TypeLetter = "T"
              End Select
            End If
            ' The old name is padded with underscores to four characters. For example, a line on
            ' layer XY gives *XY___L*, and a text on layer ABC gives *ABC__T*.
            Dim LayerSearchStr As String = "*" & Strings.Left(LayerStr & "__", 4) & "_" & TypeLetter & "*"
            Dim DestLayer As LayerTableRecord
            Dim TmpLayerFilter As String = DestLayerFilter
            ' The filter string goes through a local copy because the overload takes both
            ' parameters ByRef.
            Dim DestLayerGenName As String = UCControlObj.getCombinedLayerName(TmpLayerFilter, LayerSearchStr)
            DestLayer = UCControlObj.findLayer(AcadDoc, TrAct, DestLayerGenName)
            If DestLayer Is Nothing Then
              ' Same creation rule as in HMapDrawExecute: one trailing ? or * is removed, and only
              ' a name without wildcards is created.
              If DestLayerGenName.EndsWith("?") OrElse DestLayerGenName.EndsWith("*") Then DestLayerGenName = Mid(DestLayerGenName, 1, DestLayerGenName.Length - 1)
              If Not DestLayerGenName.Contains("?") AndAlso Not DestLayerGenName.Contains("*") Then
                Dim NewLayerInfo As ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, DestLayerGenName, 7, -1, 0, "", True, True, 0)
                If NewLayerInfo.IsValid Then DestLayer = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, NewLayerInfo, OpenMode.ForRead), LayerTableRecord)
              Else
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Layername '" & DestLayerGenName & "' (aus LayerFilter und Zeichnungsfunktion) ist nicht erstellbar", "TORTERIO.HMap.UC_HMapDrawUI.HMapDrawExecute", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                DestLayer = Nothing
              End If
            End If
            If Not (DestLayer Is Nothing) Then
              If Not BaseEnt.IsWriteEnabled Then BaseEnt.UpgradeOpen()
              BaseEnt.LayerId = DestLayer.ObjectId
              If BaseEnt.Color <> Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256) Then BaseEnt.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByLayer, 256)
            End If
          End If
        End If
      Catch ex As Exception
      End Try
    Next

    Try
      ' Entities inside the FIG041 definition get color ByBlock, so each reference shows in the
      ' color of the reference itself. Errors in this step are ignored.
      If TORTERIOAcTools.BlockExistsInDocument(TrAct, AcadDoc, "FIG041") Then
        Dim Bdef As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getBlockDef(TrAct, AcadDoc.Database, "FIG041", OpenMode.ForRead)
        If Not Bdef Is Nothing Then
          For Each bId As Teigha.DatabaseServices.ObjectId In Bdef
            If bId.IsValid AndAlso Not bId.IsErased Then
              Dim Ent As Teigha.DatabaseServices.Entity = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, bId, OpenMode.ForWrite), Teigha.DatabaseServices.Entity)
              Ent.Color = Teigha.Colors.Color.FromColorIndex(Teigha.Colors.ColorMethod.ByBlock, 0)
            End If
          Next
        End If
      End If
    Catch ex As Exception
    End Try

    Try
      'alle Symbole in Layer K_AL_DK_SS1__* von Layer K_AL_DK_SS___* umlayern
      If TORTERIOAcTools.BlockExistsInDocument(TrAct, AcadDoc, "FIG031") Then
        ' FIG031 references on layers like K_AL_DK_SS___* move to the SS1 variant of that layer,
        ' and references already on K_AL_DK_SS1__* are left alone. The target layer (color 253) is
        ' created from the first matching reference's layer name and reused for all later ones. If
        ' it cannot be created, a message is posted and the loop stops.
        Dim SSlBlRefColl As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, "FIG031", "*", True, False, "")
        If Not SSlBlRefColl Is Nothing AndAlso SSlBlRefColl.GetObjectIds().Length > 0 Then
          Dim LayerSSP1ID As Teigha.DatabaseServices.ObjectId = Teigha.DatabaseServices.ObjectId.Null
          For Each bid As Teigha.DatabaseServices.ObjectId In SSlBlRefColl.GetObjectIds()
            Dim SSlBlRef As Teigha.DatabaseServices.Entity = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, bid, OpenMode.ForWrite), Teigha.DatabaseServices.Entity)
            If SSlBlRef.Layer.ToUpper Like "K_AL_DK_SS1__*" Then
            ElseIf SSlBlRef.Layer.ToUpper Like "K_AL_DK_SS___*" Then
              If Not LayerSSP1ID.IsValid Then
                Dim NewLayerStr As String = SSlBlRef.Layer.Replace("K_AL_DK_SS___", "K_AL_DK_SS1__")
                LayerSSP1ID = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, NewLayerStr, 253, -1, 0, "", True, True, 0)
                If Not LayerSSP1ID.IsValid Then
                  TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Umstellen des Symbollayers für Symbol FIG031(runde Klammer) auf Layer '" & NewLayerStr & ".", "DrawFunc_DKMtoOECAD", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                  Exit For
                End If
              End If
              SSlBlRef.LayerId = LayerSSP1ID
            End If
          Next
        End If
      End If
    Catch ex As Exception
    End Try

    DrawFunc_DKMtoOECAD = Erfolg
  End Function
  ''' <summary>
  ''' Asks the user for a selection. For each curve or block reference, deletion-mark blocks are
  ''' placed via DrawFuncSUB_markErased, and the object is then moved to a layer from
  ''' DrawFuncSUB_createLayer with status character L. Other object types are skipped. A failed mark
  ''' leaves that object on its layer and clears Erfolg, but the rest are still processed.
  ''' </summary>
  Private Shared Function DrawFunc_markErased(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = True

    Dim SSet As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet(AcadDoc.Editor, "*", True, True, "zu löschende Elemente wählen")
    If Not SSet Is Nothing AndAlso SSet.GetObjectIds().Length > 0 Then
      For Each obj As Bricscad.EditorInput.SelectedObject In SSet
        Dim OId As Teigha.DatabaseServices.ObjectId = obj.ObjectId
        If OId.IsValid AndAlso Not OId.IsErased Then
          Dim BaseEnt As Teigha.DatabaseServices.Entity = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, OId, OpenMode.ForRead), Teigha.DatabaseServices.Entity)
          If TypeOf BaseEnt Is Curve Then
            Dim CurveObj As Curve = CType(BaseEnt, Curve)
            If DrawFuncSUB_markErased(CurveObj, UCControlObj, AcadDoc, TrAct, DrawFuncObj) Then
              Dim DestLayerObjId As ObjectId = DrawFuncSUB_createLayer(BaseEnt, UCControlObj, AcadDoc, TrAct, DrawFuncObj, "L")
              If Not DrawFuncSUB_changeToErased(BaseEnt, DestLayerObjId) Then
                Erfolg = False
              End If
            Else
              Erfolg = False
            End If
          ElseIf TypeOf BaseEnt Is Teigha.DatabaseServices.BlockReference Then
            Dim BlRef As Teigha.DatabaseServices.BlockReference = CType(BaseEnt, Teigha.DatabaseServices.BlockReference)
            If DrawFuncSUB_markErased(BlRef, UCControlObj, AcadDoc, TrAct, DrawFuncObj) Then
              Dim DestLayerObjId As ObjectId = DrawFuncSUB_createLayer(BaseEnt, UCControlObj, AcadDoc, TrAct, DrawFuncObj, "L")
              If Not DrawFuncSUB_changeToErased(BaseEnt, DestLayerObjId) Then
                Erfolg = False
              End If
            Else
              Erfolg = False
            End If
          End If
        End If
      Next
    End If

    DrawFunc_markErased = Erfolg
  End Function
  ''' <summary>
  ''' Collects the linework inside the active view, prepares it, asks for a point inside an area,
  ''' and adds the outline found around that point to model space. Missing linework, failed
  ''' preparation or no outline each post a message but leave Erfolg True; only an exception sets it
  ''' False.
  ''' </summary>
  Private Shared Function DrawFunc_TrennstueckRahmen(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = True

    Dim Model As Teigha.DatabaseServices.BlockTableRecord
    Dim BaseSelOutlineColl As ObjectIdCollection
    Dim OutlinePline As Curve
    Dim BPolyData As TORTERIOAcadConn.TORTERIOAcBPoly.BPolyData = Nothing

    Try
      'Koordinatenermittlung Ansichtsfenster
      Dim PointColl As Point3dCollection = TORTERIOAcadConn.TORTERIOAcBPoly.getActiveViewPortCorners(AcadDoc, TrAct, "Ungültige Koordinatenermittlung der Limits der aktuellen Ansicht")

      'ObjectID für Puffer des Modelspaces ermitteln
      Model = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Teigha.DatabaseServices.OpenMode.ForWrite)

      'Wesentliche Basisselektion (Linien innerhalb der Bildschirmlimits)
      'Zwar können einzelne Linien knapp außerhalb der Koordinaten liegen, die schließlich für die BPoly relevant sind, es reicht
      'aber, als Grunddaten die innerhalb der Limits liegenden Objekte zu verwenden
      BaseSelOutlineColl = TORTERIOAcadConn.TORTERIOAcBPoly.getBaseSelection(AcadDoc, TrAct, PointColl, "*Line*", "*")

      If Not BaseSelOutlineColl Is Nothing AndAlso BaseSelOutlineColl.Count > 0 Then
        BPolyData = TORTERIOAcadConn.TORTERIOAcBPoly.prepareBaseSelection(AcadDoc, TrAct, BaseSelOutlineColl)
        If Not BPolyData Is Nothing AndAlso BPolyData.isReady Then
          ' The inner point is asked for only after the linework was prepared, so the user is not
          ' prompted when there is nothing to trace.
          Dim InnerPoint As Point3d = TORTERIOAcadConn.TORTERIOAcBPoly.getInnerPoint(AcadDoc, "Punkt in Fläche zeigen: ", "Ungültiger Punkt oder Punktwahl abgebrochen")
          OutlinePline = TORTERIOAcadConn.TORTERIOAcBPoly.findOutline(AcadDoc, TrAct, InnerPoint, BPolyData)
          If Not OutlinePline Is Nothing Then
            ' SetDatabaseDefaults gives the new outline the drawing's current settings, including
            ' the current layer that HMapDrawExecute set beforehand.
            OutlinePline.SetDatabaseDefaults()
            Model.AppendEntity(OutlinePline)
            TrAct.AddNewlyCreatedDBObject(OutlinePline, True)
          Else
            TORTERIOTools.TORTERIOMessaging.MessageAdd("Grenzpolylinie nicht erstellbar", "TORTERIO.TORTERIOAcadConn.TORTERIOAcBPoly.createBPoly", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
          End If
        Else
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Auswertung der Grenzelementdaten", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckRahmen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        End If
      Else
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Grenzelemente wählbar", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckRahmen", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      End If
    Catch ex As Exception
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei HMapBPoly", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckRahmen", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      Erfolg = False
    Finally
      ' BPolyData is released in the Finally whether the outline was built or not.
      If Not BPolyData Is Nothing Then
        BPolyData.myFinalize()
        BPolyData = Nothing
      End If
    End Try
    Return (Erfolg)
  End Function
  ''' <summary>
  ''' Delegates the whole work to AppGlobal.DrawFunc_TrennstueckBlock with the same arguments.
  ''' </summary>
  Private Shared Function DrawFunc_TrennstueckBlock(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Return AppGlobal.DrawFunc_TrennstueckBlock(UCControlObj, AcadDoc, TrAct, DrawFuncObj)
  End Function
  ''' <summary>
  ''' Writes one text line per partition block, selected by the block name in BlockName, into a .trn
  ''' file next to the drawing. Each failing step posts a message and skips the rest. The export
  ''' needs a block name, at least one matching reference and a drawing that has been saved.
  ''' </summary>
  Private Shared Function DrawFunc_TrennstueckExport(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = True

    If DrawFuncObj.BlockName.Trim.Length = 0 Then
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Kein Blockname (zur Filterung der Teilungsblöcke) in DrawFunc angegeben", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      Erfolg = False
    End If

    Dim SSet As Bricscad.EditorInput.SelectionSet = Nothing
    If Erfolg Then
      SSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, DrawFuncObj.BlockName.Trim, "*", True, False, "")
      If SSet Is Nothing OrElse SSet.GetObjectIds().Length = 0 Then
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Trennstückblöcke selektierbar, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Erfolg = False
      End If
    End If

    Dim OutputStr As String = ""
    Dim TstCount As Integer = 0
    If Erfolg Then
      For Each BlRefId As Teigha.DatabaseServices.ObjectId In SSet.GetObjectIds()
        If BlRefId.IsValid AndAlso Not BlRefId.IsErased Then
          Dim BlRef As BlockReference = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, BlRefId, OpenMode.ForRead), BlockReference)
          ' Line layout: TR=NR, FL=FLAECHE rounded, BE=o, GV=GNR_AUS, BV=NUTZ_AUS, GZ=GNR_ZU,
          ' BZ=NUTZ_ZU, separated by single spaces. Spaces inside the NUTZ values become /, so
          ' each value stays one space-free field.
          Dim OutputRowStr As String = ""
          OutputRowStr = OutputRowStr & "TR=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "NR") & " "
          ' Comma decimals become points for Val. For example, 345,6 becomes 345.6 and rounds to
          ' 346. Math.Round rounds halves to even, so 12,5 gives 12, and an empty or non-numeric
          ' value gives 0.
          OutputRowStr = OutputRowStr & "FL=" & Math.Round(Val(TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "FLAECHE").Replace(",", ".")), 0).ToString & " "
          OutputRowStr = OutputRowStr & "BE=o "
          OutputRowStr = OutputRowStr & "GV=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "GNR_AUS") & " "
          OutputRowStr = OutputRowStr & "BV=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "NUTZ_AUS").Replace(" ", "/") & " "
          OutputRowStr = OutputRowStr & "GZ=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "GNR_ZU") & " "
          OutputRowStr = OutputRowStr & "BZ=" & TORTERIOAcTools.BlockRefGetAttValue(TrAct, BlRef.AttributeCollection, "NUTZ_ZU").Replace(" ", "/")
          OutputStr = OutputStr & OutputRowStr & vbNewLine
          TstCount += 1

        End If
      Next

      If Not OutputStr.Length > 0 Then
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Keine Ausgabezeilen für Trennstück-Exportdatei, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Erfolg = False
      End If
    End If

    If Erfolg Then
      Dim FileName As String = AcadDoc.Database.Filename
      ' The drawing counts as saved only when Database.Filename ends with the document's Name.
      If Not FileName.EndsWith(AcadDoc.Name) Then
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Zeichnungsdatei wurde noch nicht gespeichert, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Erfolg = False
      Else
        ' The last three characters of the path are replaced, so plan.dwg gives plan.trn. An
        ' existing .trn file is overwritten, because append is False.
        FileName = Mid(FileName, 1, FileName.Length - 3) & "trn"
        Try
          My.Computer.FileSystem.WriteAllText(FileName, OutputStr, False, System.Text.Encoding.Default)
          TORTERIOAcConn.AcSendMessage("" & vbNewLine _
                                  & "Datei '" & FileName & "' erzeugt, " & TstCount.ToString & " Trennstücke exportiert", True, False, True)

        Catch ex As Exception
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Trennstück-Exportdatei konnte nicht erstellt werden, Abbruch", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_TrennstueckExport", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
          Erfolg = False
        End Try
      End If
    End If
    Return Erfolg
  End Function
  ''' <summary>
  ''' Fills a band along a picked closed polyline with a SOLID hatch on the polyline's layer. With a
  ''' width, the polyline is offset by that width and both the original and the offset become loops,
  ''' so the Normal hatch style leaves a ring. With the Gefüllt keyword, the whole outline is
  ''' filled. Cancelling either prompt changes nothing and returns True.
  ''' </summary>
  Private Shared Function DrawFunc_Band(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc, DestLayerFilter As String) As Boolean
    Dim Erfolg As Boolean = True

    Dim Pline As Curve = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Geschlossene Polylinie für Band wählen: ", Teigha.DatabaseServices.OpenMode.ForRead, True)
    If Not Pline Is Nothing Then
      Dim pdoResult As PromptDoubleResult
      Dim pdo As PromptDoubleOptions
      ' Zero is refused and negative values are allowed; per the prompt, a negative width puts the
      ' band outside the polyline.
      pdo = New PromptDoubleOptions(vbNewLine & "Breite für Band (mm am Plot, negativer Wert versetzt nach aussen): ")
      pdo.AllowArbitraryInput = False
      pdo.AllowNegative = True
      pdo.AllowNone = False
      pdo.AllowZero = False
      pdo.Keywords.Add("Gefüllt")
      pdo.AppendKeywordsToMessage = True
      pdoResult = AcadDoc.Editor.GetDouble(pdo)
      If Not pdoResult Is Nothing AndAlso (pdoResult.Status = Bricscad.EditorInput.PromptStatus.OK OrElse pdoResult.Status = Bricscad.EditorInput.PromptStatus.Keyword) Then
        Try
          Dim Model As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Teigha.DatabaseServices.OpenMode.ForWrite)
          ' Create a hatch
          Dim objHatch As New Teigha.DatabaseServices.Hatch()

          ' Set the properties of the hatch object
          objHatch.SetHatchPattern(Teigha.DatabaseServices.HatchPatternType.PreDefined, "SOLID")
          objHatch.HatchStyle = Teigha.DatabaseServices.HatchStyle.Normal
          objHatch.Associative = False 'andernfalls Probleme beim updaten
          objHatch.LayerId = Pline.LayerId

          Dim objIds As New Teigha.DatabaseServices.ObjectIdCollection()
          objIds.Add(Pline.ObjectId)
          objHatch.AppendLoop( _
          Teigha.DatabaseServices.HatchLoopTypes.Default, objIds)

          Dim PlineList As Teigha.DatabaseServices.DBObjectCollection = Nothing
          If pdoResult.Status = Bricscad.EditorInput.PromptStatus.Keyword Then
            objHatch.EvaluateHatch(False)
          Else
            ' The width is in millimetres on the plot. For example, 2 mm at HMapDWGMassstab 500
            ' gives 2 / 1000 * 500 = 1.0 drawing units.
            Dim LineDist As Double = pdoResult.Value / 1000 * HMapDWGMassstab
            Dim PlineTmp As Teigha.DatabaseServices.DBObjectCollection = TORTERIOAcPLine.PolyOffset(AcadDoc, Pline, -1 * LineDist, True)
            If Not PlineTmp Is Nothing AndAlso PlineTmp.Count > 0 Then
              PlineList = PlineTmp
              For Each Ent As Teigha.DatabaseServices.Curve In PlineList
                ' The offset curves are added to the database only because AppendLoop takes object
                ' ids. After EvaluateHatch they are erased again, which leaves the hatch intact
                ' since it is not associative.
                Model.AppendEntity(Ent)
                TrAct.AddNewlyCreatedDBObject(Ent, True)
                Dim ObjectIdColl As New Teigha.DatabaseServices.ObjectIdCollection()
                ObjectIdColl.Add(Ent.ObjectId)
                objHatch.AppendLoop(Teigha.DatabaseServices.HatchLoopTypes.Default, ObjectIdColl)
              Next
              objHatch.EvaluateHatch(False)
              For Each Ent As Teigha.DatabaseServices.Curve In PlineList
                Ent.Erase()
              Next
            End If
          End If

          Model.AppendEntity(objHatch)
          TrAct.AddNewlyCreatedDBObject(objHatch, True)
        Catch ex As Exception
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Unbekannter Fehler bei Schraffurerstellung eines Bandes", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_Band", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
          Erfolg = False
        End Try

      End If
    End If
    DrawFunc_Band = Erfolg

  End Function
  ''' <summary>
  ''' Places one deletion mark per segment between consecutive stretch points, at the segment's
  ''' midpoint, turned 90° from its direction and scaled by HMapDWGMassstab / 1000 (500 gives 0.5).
  ''' A closed curve also gets a mark on its closing segment: four stretch points give three marks
  ''' when open and four when closed. An empty BlockName or fewer than two points return False.
  ''' </summary>
  Private Shared Function DrawFuncSUB_markErased(ByRef Curve As Curve, ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = False

    If Not DrawFuncObj.BlockName Is Nothing AndAlso DrawFuncObj.BlockName.Length > 0 Then
      Dim PointColl As New Point3dCollection
      Curve.GetStretchPoints(PointColl)
      If Not PointColl Is Nothing AndAlso PointColl.Count > 1 Then
        Dim Model As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
        Erfolg = True
        For PointPos As Integer = 0 To PointColl.Count - 1
          Dim PointExists As Boolean = True
          Dim firstPoint As Point3d
          Dim secondPoint As Point3d
          ' need to use different points if Curve ist closed or open
          If PointPos < PointColl.Count - 1 Then
            firstPoint = PointColl(PointPos)
            secondPoint = PointColl(PointPos + 1)
          ElseIf Curve.Closed Then
            firstPoint = PointColl(PointPos)
            secondPoint = PointColl(0)
          Else
            PointExists = False
          End If
          If PointExists Then
            Dim MidPoint As New Point3d((firstPoint.X + secondPoint.X) / 2, (firstPoint.Y + secondPoint.Y) / 2, (firstPoint.Z + secondPoint.Z) / 2)
            Dim GivenShBLinfo As Type2Block
            GivenShBLinfo = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & DrawFuncObj.BlockName.ToUpper), Type2Block)
            If Not GivenShBLinfo Is Nothing Then
              ' The mark's layer is derived from the curve's own layer with no status character,
              ' while the caller later moves the curve itself to the variant with status character
              ' L.
              Dim BlLayerID As Teigha.DatabaseServices.ObjectId = DrawFuncSUB_createLayer(CType(Curve, Entity), UCControlObj, AcadDoc, TrAct, DrawFuncObj, "")
              Dim BlScaleF As Double = HMapDWGMassstab / 1000
              Dim BlScale As New Scale3d(BlScaleF, BlScaleF, BlScaleF)
              Dim PlineAngle As Double = TORTERIOAcTools.getAngle(firstPoint, secondPoint) + Math.PI / 2
              Dim BlInsRefId As Teigha.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, Model, GivenShBLinfo.BlockFullName, MidPoint, BlLayerID, BlScale, PlineAngle, False, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

              If Not BlInsRefId.IsValid Then
                Erfolg = False
                TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Linienobjekt)", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
              Else
                Try
                  ' The new reference is wrapped in HMapBlock, and its cached data is read and
                  ' saved back to give the mark its HMap properties. A failure in that step only
                  ' posts a message and does not clear Erfolg.
                  Dim HMainst As New HMapObjects.HMapBlock(BlInsRefId)
                  If Not HMainst Is Nothing Then
                    Call HMainst.getCacheData(TrAct)
                    Call HMainst.saveCacheData(TrAct, False)
                  End If
                Catch ex As Exception
                  TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Linienobjekt) - HMap-Eigenschaften den Löschungsblöcken zuweisen", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End Try
              End If
            End If
            ' The first mark that cannot be inserted ends the loop, so later segments get no
            ' marks.
            If Not Erfolg Then Exit For
          End If
        Next
      End If
    Else
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Blockreferenz), kein Blockname für Löschmarkierung", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
    End If
    DrawFuncSUB_markErased = Erfolg

  End Function
  ''' <summary>
  ''' Places one deletion mark at the reference's insertion point, turned 45° further than the
  ''' reference. Each visible, non-empty attribute on an unfrozen layer is struck through with a
  ''' line across the middle of its text, on the mark's layer. Returns True once the mark was
  ''' inserted.
  ''' </summary>
  Private Shared Function DrawFuncSUB_markErased(ByRef BlRef As Teigha.DatabaseServices.BlockReference, ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = False

    If Not DrawFuncObj.BlockName Is Nothing AndAlso DrawFuncObj.BlockName.Length > 0 Then
      Dim Model As BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, OpenMode.ForWrite)
      Dim GivenShBLinfo As Type2Block
      GivenShBLinfo = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & DrawFuncObj.BlockName.ToUpper), Type2Block)
      If Not GivenShBLinfo Is Nothing Then
        Dim BlLayerID As Teigha.DatabaseServices.ObjectId = DrawFuncSUB_createLayer(CType(BlRef, Entity), UCControlObj, AcadDoc, TrAct, DrawFuncObj, "")
        Dim BlScaleF As Double = HMapDWGMassstab / 1000
        Dim BlScale As New Scale3d(BlScaleF, BlScaleF, BlScaleF)
        Dim BlInsRefId As Teigha.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, Model, GivenShBLinfo.BlockFullName, BlRef.Position, BlLayerID, BlScale, BlRef.Rotation + Math.PI / 4, False, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)

        If Not BlInsRefId.IsValid Then
          Erfolg = False
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Linienobjekt)", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        Else
          If Not BlRef.AttributeCollection Is Nothing AndAlso BlRef.AttributeCollection.Count > 0 Then
            For Each AttrId As Teigha.DatabaseServices.ObjectId In BlRef.AttributeCollection
              If AttrId.IsValid AndAlso Not AttrId.IsErased Then
                Dim Ar As Teigha.DatabaseServices.AttributeReference = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, AttrId, OpenMode.ForRead), Teigha.DatabaseServices.AttributeReference)
                If Not Ar.Invisible AndAlso Ar.Visible AndAlso Ar.TextString.Length > 0 Then
                  Dim LT As LayerTableRecord = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, Ar.LayerId, OpenMode.ForRead), Teigha.DatabaseServices.LayerTableRecord)
                  If Not LT.IsFrozen Then
                    Ar.UpgradeOpen()
                    Dim SaveRot As Double = Ar.Rotation
                    ' The rotation is set to zero so that GeometricExtents lines up with the text.
                    ' The line is then rotated back by the saved angle about the extents' minimum
                    ' point, and the attribute gets its original rotation back.
                    Ar.Rotation = 0
                    Dim Exts As Teigha.DatabaseServices.Extents3d = Ar.GeometricExtents
                    Dim Pmin As New Teigha.Geometry.Point3d(Exts.MinPoint.X, Exts.MinPoint.Y + (Exts.MaxPoint.Y - Exts.MinPoint.Y) / 2, 0)
                    Dim Pmax As New Teigha.Geometry.Point3d(Exts.MaxPoint.X, Exts.MinPoint.Y + (Exts.MaxPoint.Y - Exts.MinPoint.Y) / 2, 0)
                    Dim ln As New Teigha.DatabaseServices.Line(Pmin, Pmax)
                    ln.SetDatabaseDefaults()
                    ln.TransformBy(Teigha.Geometry.Matrix3d.Rotation(SaveRot, New Teigha.Geometry.Vector3d(0, 0, 1), Exts.MinPoint))
                    ln.LayerId = BlLayerID
                    Model.AppendEntity(ln)
                    TrAct.AddNewlyCreatedDBObject(ln, True)
                    Ar.Rotation = SaveRot
                  End If
                End If
              End If
            Next
          End If
          Erfolg = True
        End If
      End If
    Else
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Löschmarkierungen (Blockreferenz), kein Blockname für Löschmarkierung", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_markErased", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
    End If
    DrawFuncSUB_markErased = Erfolg

  End Function
  ''' <summary>
  ''' Moves the entity to LayerID, opening it for write first when needed. An error is reported as a
  ''' message.
  ''' </summary>
  Private Shared Function DrawFuncSUB_changeToErased(ByRef Ent As Teigha.DatabaseServices.Entity, ByRef LayerID As ObjectId) As Boolean
    Dim Erfolg As Boolean = True
    Try
      If Not Ent.IsWriteEnabled Then Ent.UpgradeOpen()
      Ent.LayerId = LayerID
    Catch ex As Exception
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Layer-Änderung (Linienobjekt)", "TORTERIO.HMap.UC_HMapDrawUI.DrawFuncSUB_DKMchangeToErased", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
    End Try
    DrawFuncSUB_changeToErased = Erfolg
  End Function
  ''' <summary>
  ''' Derives the target layer for a marked object. A LayerName with ? or * is combined with the
  ''' object's current layer, which acts as the filter in getCombinedLayerName; a plain LayerName is
  ''' used as it is. The layer is then created by name.
  ''' </summary>
  Private Shared Function DrawFuncSUB_createLayer(ByRef BaseEnt As Teigha.DatabaseServices.Entity, ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc, ReplaceStatusChar As String) As ObjectId
    Dim CurrLayerName As String = BaseEnt.Layer
    Dim FilterName As String = DrawFuncObj.LayerName
    Dim DestLayerName As String = ""
    Dim DestLayer As ObjectId = Nothing
    If FilterName.Contains("*") OrElse FilterName.Contains("?") Then
      DestLayerName = UCControlObj.getCombinedLayerName(CurrLayerName, FilterName)
    Else
      DestLayerName = FilterName
    End If
    'zb. wenn Kanalleitung gelöscht wird, aber bereits vorhanden ist, dann Originallayername in KM_WI_* umwandeln
    If ReplaceStatusChar.Trim.Length > 0 Then
      ' A non-empty status character replaces the 23rd character of the name, for example with L.
      ' A name of 22 characters or fewer gets it appended at the end instead.
      DestLayerName = Mid(DestLayerName, 1, 22) & ReplaceStatusChar & Mid(DestLayerName, 24)
    End If
    'Wenn Custom Layername, dann diesen für Zielanasatz verwenden
    If DestLayerName.Trim.Length > 0 Then DestLayer = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, DestLayerName, 7, -1, 0, "", True, True, 0)
    ' With an empty derived name, no layer is created and the default null ObjectId is returned.
    DrawFuncSUB_createLayer = DestLayer
  End Function
  ''' <summary>
  ''' Breaks two picked curves at all their intersections. The pieces take the properties of their
  ''' original, are added to model space, and replace the original. Picking the same object twice,
  ''' missing intersections or a failed split end the function with False and leave the drawing
  ''' unchanged.
  ''' </summary>
  Private Shared Function DrawFunc_breakLines(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = True

    Dim Elem1 As Teigha.DatabaseServices.Curve = Nothing
    Dim Elem2 As Teigha.DatabaseServices.Curve = Nothing

    If Erfolg Then Elem1 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Element 1 wählen: ", Teigha.DatabaseServices.OpenMode.ForWrite, False)
    Erfolg = Erfolg AndAlso Not Elem1 Is Nothing
    If Erfolg Then Elem2 = TORTERIOAcTools.selectSingleCurve(TrAct, AcadDoc, "Element 2 wählen: ", Teigha.DatabaseServices.OpenMode.ForWrite, False)
    Erfolg = Erfolg AndAlso Not Elem2 Is Nothing
    If Erfolg Then

      ' Equal handles mean the same object was picked twice.
      If Elem1.Handle.Value = Elem2.Handle.Value Then TORTERIOAcConn.AcSendMessage(vbNewLine & "Es wurde 2 mal das gleiche Element gewählt, Abbruch", True, False, True) : Erfolg = False
    End If

    Dim Pts As New Point3dCollection
    If Erfolg Then
      ' OnBothOperands keeps only points that lie on both curves themselves, not on their
      ' extensions.
      Dim Ibt As Teigha.DatabaseServices.Intersect = Teigha.DatabaseServices.Intersect.OnBothOperands
      Pts = TORTERIOAcTools.getIntersectPoints(Elem1, Elem2, Ibt)
      If Pts Is Nothing OrElse Pts.Count = 0 Then
        TORTERIOAcConn.AcSendMessage(vbNewLine & "Die gewählten Elemente schneiden sich nicht, Abbruch", True, False, True)
        Erfolg = False
      End If
    End If

    Dim CrvColl1 As New Teigha.DatabaseServices.DBObjectCollection
    Dim CrvColl2 As New Teigha.DatabaseServices.DBObjectCollection
    If Erfolg Then
      Dim Exc As Exception = Nothing
      Dim SplitParamColl As New Teigha.Geometry.DoubleCollection
      For Each Pnt As Teigha.Geometry.Point3d In Pts
        Dim DistAtPt As Double = Elem1.GetDistAtPoint(Elem1.GetClosestPointTo(Pnt, False))
        If DistAtPt > 0 Then SplitParamColl.Add(DistAtPt)
      Next
      Try
        ' Both curves are split at the full set of intersection points with a tolerance of 0.0001.
        ' If neither curve yields any pieces, that counts as a failure.
        CrvColl1 = TORTERIOAcTools.getSplitCurves(TrAct, AcadDoc, Elem1, Pts, 0.0001, 0)
        CrvColl2 = TORTERIOAcTools.getSplitCurves(TrAct, AcadDoc, Elem2, Pts, 0.0001, 0)
        If CrvColl1.Count = 0 AndAlso CrvColl2.Count = 0 Then Erfolg = False
      Catch ex2 As Exception
        Exc = ex2
        Erfolg = False
      End Try
      If Not Erfolg Then
        TORTERIOTools.TORTERIOMessaging.MessageAdd("Error splitting curve", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_breakLines", Exc, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
        ' On failure, the pieces that were never added to the database are disposed here.
        For Each db As Teigha.DatabaseServices.DBObject In CrvColl1
          db.Dispose()
        Next
        For Each db As Teigha.DatabaseServices.DBObject In CrvColl2
          db.Dispose()
        Next
      End If
    End If

    If Erfolg Then
      Dim Model As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Teigha.DatabaseServices.OpenMode.ForWrite)
      For Each CrvEnt As Teigha.DatabaseServices.Entity In CrvColl1
        ' SetPropertiesFrom copies layer, color, linetype and the other common entity properties
        ' from the original onto each piece.
        CrvEnt.SetPropertiesFrom(Elem1)
        Model.AppendEntity(CrvEnt)
        TrAct.AddNewlyCreatedDBObject(CrvEnt, True)
      Next
      ' An original is erased only when it produced pieces, so a curve that did not split keeps
      ' its place.
      If CrvColl1.Count > 0 Then
        Elem1.Erase()
      End If
      For Each CrvEnt As Teigha.DatabaseServices.Entity In CrvColl2
        CrvEnt.SetPropertiesFrom(Elem2)
        Model.AppendEntity(CrvEnt)
        TrAct.AddNewlyCreatedDBObject(CrvEnt, True)
      Next
      If CrvColl2.Count > 0 Then
        Elem2.Erase()
      End If


    End If
    DrawFunc_breakLines = Erfolg
  End Function
  ''' <summary>
  ''' BlockName holds two parts separated by ;: the symbol block and the attribute to fill, for
  ''' example ABC;PNR. The user picks any block as the base and a point-number block as the target.
  ''' The target's point number, read through HMapBlock, is written into a new symbol inserted at
  ''' the base position and turned towards the target.
  ''' </summary>
  Private Shared Function DrawFunc_FernzielInsRot(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = True

    Dim SymbolPrefix As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(DrawFuncObj.BlockName, 0, ";").Trim
    Dim AttrFieldName As String = TORTERIOTools.TORTERIOString.TORTERIO_StringPart(DrawFuncObj.BlockName, 1, ";").Trim
    If Erfolg Then
      If SymbolPrefix.Length = 0 Then TORTERIOAcConn.AcSendMessage(vbNewLine & "Fernzielblockname in DrawFunc-Einstellung nicht angegeben, Abbruch", True, False, True) : Erfolg = False
      If AttrFieldName.Length = 0 Then TORTERIOAcConn.AcSendMessage(vbNewLine & "Fernzielblock-Attributname in DrawFunc-Einstellung nicht angegeben " & "(Syntax für Eintragung sollte sein: <Blockname>;<Attributname>  jeweils ohne spitze Klammern), Abbruch", True, False, True) : Erfolg = False
    End If

    Dim BaseBl As BlockReference = Nothing
    Dim DestBl As BlockReference = Nothing
    If Erfolg Then BaseBl = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, "*", "Block für Fernzielbasispunkt wählen: ", Teigha.DatabaseServices.OpenMode.ForRead)
    Erfolg = Erfolg AndAlso Not BaseBl Is Nothing
    If Erfolg Then DestBl = TORTERIOAcTools.selectSingle_byBlockNames(TrAct, AcadDoc, HMapSymbols.BlockNames_PNR, "Zielblock wählen: ", Teigha.DatabaseServices.OpenMode.ForRead)
    Erfolg = Erfolg AndAlso Not DestBl Is Nothing
    Dim AttrFieldValue As String = ""
    If Erfolg Then ' Punktnummer des Fernzielblocks ausfindig machen
      If Erfolg Then
        Dim FernBlock As New HMapObjects.HMapBlock(DestBl.ObjectId)
        ' AttrFieldValue stays empty when the cache cannot be read or is not OK, and the check
        ' below then stops the function.
        If FernBlock.getCacheData(TrAct) AndAlso FernBlock.CacheValuesOK Then AttrFieldValue = FernBlock.PNrSingle
      End If
      If AttrFieldValue.Trim.Length = 0 Then
        TORTERIOAcConn.AcSendMessage(vbNewLine & "Fernziel-Punktnummer kann nicht ausgelesen werden, Abbruch", True, False, True) : Erfolg = False
      End If
    End If

    Dim DestFernBlock As HMapObjects.HMapBlock = Nothing
    Dim DestFernBlockRef As BlockReference = Nothing
    If Erfolg Then
      Dim BlockKey As String = "TORTERIOKey_" & SymbolPrefix.ToUpper
      ' A symbol not registered in HMapBlockInfos leaves DestFernBlock as Nothing, which the check
      ' after this block reports.
      If HMapSymbols.HMapBlockInfos.Contains(BlockKey) Then
        'Blockname in Verzeichnis TORTERIOKey_<blockname_grossbuchstaben> eingetragen
        Dim ShortBlDat As Type2Block
        ShortBlDat = CType(HMapSymbols.HMapBlockInfos(BlockKey), Type2Block)
        Dim Model As Teigha.DatabaseServices.BlockTableRecord = TORTERIOAcTools.getModelSpace(TrAct, AcadDoc.Database, Teigha.DatabaseServices.OpenMode.ForWrite)
        ' Uses the selected filter row and the dropped function's LayerName; without a selected row,
        ' or if that layer cannot be created, the current layer is used.
        Dim NewLayerName As String = ""
        If UCControlObj.DGV_LayerReplaces.SelectedRows.Count > 0 Then NewLayerName = UCControlObj.getCombinedLayerName()
        Dim NewLayerId As Teigha.DatabaseServices.ObjectId = TORTERIOAcTools.createLayer(TrAct, AcadDoc.Database, NewLayerName, 7, -1, 0, "", True, True, 0)
        If Not NewLayerId.IsValid Then NewLayerId = AcadDoc.Database.Clayer
        Dim BlScaleF As Double = HMapDWGMassstab / 1000
        Dim BlScale As New Scale3d(BlScaleF, BlScaleF, BlScaleF)
        ' The angle runs from the base block's position to the target's position, so the symbol
        ' points at the target.
        Dim PlineAngle As Double = TORTERIOAcTools.getAngle(BaseBl.Position, DestBl.Position)
        Dim DestFernBlockId As Teigha.DatabaseServices.ObjectId = TORTERIOAcTools.BlockRefInsert(TrAct, AcadDoc, Model, ShortBlDat.BlockFullName, BaseBl.Position, NewLayerId, BlScale, PlineAngle, True, TORTERIOTools.TORTERIOMessaging.MsgTypes.All)
        If Not DestFernBlockId.IsValid Then
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler beim Setzen von Fernzielblocks", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_FernzielInsRot", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing) : Erfolg = False
        Else
          DestFernBlock = New HMapObjects.HMapBlock(DestFernBlockId)
          DestFernBlockRef = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, DestFernBlockId, OpenMode.ForRead), BlockReference)
        End If
      End If
      If DestFernBlock Is Nothing OrElse DestFernBlockRef Is Nothing Then
        TORTERIOAcConn.AcSendMessage(vbNewLine & "Fehler beim Positionieren des Fernzielblocks", True, False, True) : Erfolg = False
      End If
    End If

    If Erfolg Then
      If Not DestFernBlockRef.IsWriteEnabled Then DestFernBlockRef.UpgradeOpen()
      TORTERIOAcTools.BlockRefSetAttValue(TrAct, DestFernBlockRef.AttributeCollection, AttrFieldName, AttrFieldValue, False, False)
    End If

    Return (Erfolg)
  End Function
  ''' <summary>
  ''' The user picks one block reference. All references of that block on layers matching LayerName
  ''' get their HMap name changed to BlockName and saved through HMapBlock. References whose cache
  ''' cannot be read, or that already carry that name, are skipped. A failed save posts a message
  ''' with the handle in hex but keeps Erfolg True, and cancelling the pick returns True without
  ''' changes.
  ''' </summary>
  Private Shared Function DrawFunc_BlockReplace(ByRef UCControlObj As UC_HMapDrawUI, ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Teigha.DatabaseServices.Transaction, ByRef DrawFuncObj As HMapDrawFunc) As Boolean
    Dim Erfolg As Boolean = True
    Try
      Dim DestBl As String = ""
      Dim PtOpt As New Bricscad.EditorInput.PromptEntityOptions(vbNewLine & "Blocktyp für Tausch wählen: ")
      PtOpt.SetRejectMessage(vbNewLine & "Gewähltes Objekt ist kein Block")
      PtOpt.AddAllowedClass(GetType(BlockReference), True)
      PtOpt.AllowNone = False
      Dim PtRes As PromptEntityResult = AcadDoc.Editor.GetEntity(PtOpt)
      If PtRes.Status = Bricscad.EditorInput.PromptStatus.OK AndAlso PtRes.ObjectId.IsValid Then
        Dim Bl As BlockReference = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, PtRes.ObjectId, Teigha.DatabaseServices.OpenMode.ForRead), BlockReference)
        DestBl = TORTERIOAcTools.getBlockName(TrAct, Bl, False)
      End If
      If DestBl.Length > 0 Then
        Dim DestBlColl As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(AcadDoc.Editor, DestBl, DrawFuncObj.LayerName, True, False, "")
        If Not DestBlColl Is Nothing AndAlso DestBlColl.GetObjectIds().Length > 0 Then
          For Each objid As Teigha.DatabaseServices.ObjectId In DestBlColl.GetObjectIds()
            Dim BlRef As Teigha.DatabaseServices.BlockReference = CType(TORTERIOAcTools.getObjectByObjectID(TrAct, objid, Teigha.DatabaseServices.OpenMode.ForWrite), Teigha.DatabaseServices.BlockReference)
            Dim HM As New HMapObjects.HMapBlock(objid)
            If Not HM Is Nothing AndAlso HM.getCacheData(TrAct) Then
              If Not HM.Name = DrawFuncObj.BlockName Then
                HM.Name = DrawFuncObj.BlockName
                If Not HM.saveCacheData(TrAct, False) Then
                  TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Blockersetzung, Handle: &h" & Hex(objid.Handle.Value) & ".", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_BlockReplace", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
                End If
              End If
            End If
          Next
        Else 'DestBlColl Is Empty
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Blockersetzung, " & "keine Blöcke '" & DestBl & "' auf Layer(n) '" & DrawFuncObj.LayerName & "' gefunden.", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_BlockReplace", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
          Erfolg = False
        End If
      End If
    Catch ex As Exception
      TORTERIOTools.TORTERIOMessaging.MessageAdd("Fehler bei Blockersetzung", "TORTERIO.HMap.UC_HMapDrawUI.DrawFunc_BlockReplace", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.All, False, Nothing)
      Erfolg = False
    End Try
    Return (Erfolg)
  End Function
#End Region

  ''' <summary>
  ''' Root object of the XML config files. The XmlArrayItem types let XmlSerializer read the untyped
  ''' ArrayLists back as HMapDrawFunc and HMapLayerFilter items, under the
  ''' HMapDrawFunctions/DrawFunction and HMapLayerFilters/LayerFilter elements.
  ''' </summary>
  <Serializable()> _
  Public Class HMapDrawFuncConfig
    <XmlArray("HMapDrawFunctions"), XmlArrayItem("DrawFunction", GetType(HMapDrawFunc))> _
    Public FunctionsList As ArrayList
    <XmlArray("HMapLayerFilters"), XmlArrayItem("LayerFilter", GetType(HMapLayerFilter))> _
    Public LayerFilterList As ArrayList

    Public Sub New()
      ' Both lists exist from construction, so addToTree and addToDatagrid can append to a fresh
      ' config right away.
      FunctionsList = New ArrayList
      LayerFilterList = New ArrayList
    End Sub
    ''' <summary>
    ''' Returns the index of the appended item. The same instance is stored, not a copy.
    ''' </summary>
    Public Function addDrawFunctionItem(ByRef Item As HMapDrawFunc) As Integer
      Return FunctionsList.Add(Item)
    End Function
    Public Function addLayerFilterItem(ByRef Item As HMapLayerFilter) As Integer
      Return LayerFilterList.Add(Item)
    End Function
  End Class

  ''' <summary>
  ''' One drawing function. It is edited in the property grid, kept as the Tag of its tree node, and
  ''' stored as an item of FunctionsList. The numbered DisplayNames set the order of the rows in the
  ''' grid.
  ''' </summary>
  <Serializable()> _
  Public Class HMapDrawFunc
    ''' <summary>
    ''' All text fields start as empty strings and their setters trim the value, so callers test
    ''' Length without checking for Nothing.
    ''' </summary>
    Private pTreePosition As String = ""
    Private pName As String = ""
    Private pFunctionName As String = ""
    Private pTreeIconFileName As String = ""
    Private pLayerName As String = ""
    Private pBlockName As String = ""
    Private pLispStr As String = ""
    Private pTreeIconImage As Bitmap = Nothing

    Public Sub New()
    End Sub

    <DisplayName("01 Bezeichnung"), System.ComponentModel.Description("Bezeichnung des Objekts"), Category("Basis")> _
    Public Property Name() As String
      Get
        Return pName
      End Get
      Set(value As String)
        pName = value.Trim
      End Set
    End Property
    <DisplayName("02 Position in Tree"), System.ComponentModel.Description("Position in Zeichnungsfunktions-Tree, jeder '\' steht für eine Untergruppoierung"), Category("Basis")> _
    Public Property TreePosition() As String
      Get
        Return pTreePosition
      End Get
      Set(value As String)
        pTreePosition = value.Trim
      End Set
    End Property
    ''' <summary>
    ''' Bitmap is kept out of the XML; TreeIconImageBytes carries the image instead.
    ''' </summary>
    <XmlIgnore(), Browsable(True), DisplayName("03 BlockPreview"), System.ComponentModel.Description("Bild Voransicht des Blocks (nur notwendig, wenn die Funktion einen Block verwendet/einfügt)"), Category("Basis")> _
    Public Property TreeIconImage() As Bitmap
      Get
        Return pTreeIconImage
      End Get
      Set(value As Bitmap)
        pTreeIconImage = value
      End Set
    End Property
    ''' <summary>
    ''' Carries TreeIconImage through XML as bytes and is hidden from the grid. The getter converts
    ''' the image with the bitmap's TypeConverter, and the setter rebuilds a Bitmap from a
    ''' MemoryStream. Nothing in either direction means no image.
    ''' </summary>
    <Browsable(False)> _
    Public Property TreeIconImageBytes() As Byte()
      Get
        Dim ImgBytes() As Byte = New Byte() {}
        If Not pTreeIconImage Is Nothing Then
          Dim ImgConverter As TypeConverter = TypeDescriptor.GetConverter(pTreeIconImage.GetType)
          ImgBytes = CType(ImgConverter.ConvertTo(pTreeIconImage, ImgBytes.GetType), Byte())
        Else
          ImgBytes = Nothing
        End If
        Return ImgBytes
      End Get
      Set(value As Byte())
        If Not value Is Nothing Then
          pTreeIconImage = New Bitmap(New MemoryStream(value))
        Else
          pTreeIconImage = Nothing
        End If
      End Set
    End Property
    <Browsable(False), DisplayName("04 Icon-Dateiname"), System.ComponentModel.Description("Name der Datei für das Icon im Funktionstree, aktuell noch nicht genutzt"), Category("Basis")> _
    Public Property TreeIconFileName() As String
      Get
        Return pTreeIconFileName
      End Get
      Set(value As String)
        pTreeIconFileName = value.Trim
      End Set
    End Property
    ''' <summary>
    ''' The TypeConverter attribute gives this property a dropdown of pDrawFuncNames in the grid.
    ''' </summary>
    <DisplayName("01 Funktionsname"), System.ComponentModel.Description("HMap-Zeichnungsfunktion, die gestartet werden soll"), Category("Details"), TypeConverter(GetType(TORTERIOTypeConv_DrawFuncNames))> _
    Public Property FunctionName() As String
      Get
        Return pFunctionName
      End Get
      Set(value As String)
        pFunctionName = value.Trim
      End Set
    End Property
    <DisplayName("02 Layername"), System.ComponentModel.Description("Name des Layers, auf welchem gezeichnet wird. Ist kein Layer angegeben, wird auf dem aktuellen Layer gearbeitet"), Category("Details")> _
    Public Property LayerName() As String
      Get
        Return pLayerName
      End Get
      Set(value As String)
        pLayerName = value.Trim
      End Set
    End Property
    <DisplayName("03 Lisp-Funktion"), System.ComponentModel.Description("auszuführende Lisp-Funktion"), Category("Details")> _
    Public Property LispString() As String
      Get
        Return pLispStr
      End Get
      Set(value As String)
        pLispStr = value.Trim
      End Set
    End Property
    <DisplayName("04 Blockname"), System.ComponentModel.Description("Name des Blocks (nur notwendig, wenn die Funktion einen Block verwendet/einfügt)"), Category("Details")> _
    Public Property BlockName() As String
      Get
        Return pBlockName
      End Get
      Set(value As String)
        pBlockName = value.Trim
      End Set
    End Property
    ''' <summary>
    ''' Matches the leaf key built in addToTree. For example, TreePosition A\B with Name C gives
    ''' \A\B\C.
    ''' </summary>
    Friend ReadOnly Property Key() As String
      Get
        Return "\" & pTreePosition & "\" & pName
      End Get
    End Property

    ''' <summary>
    ''' Saving needs Name, TreePosition and a FunctionName spelled exactly as in pDrawFuncNames,
    ''' including case. Names starting with BLOCK or DKM-ELEMENT-LÖSCHEN also need BlockName, and
    ''' names starting with LISP need LispString. For example, Lisp-Funktion with an empty
    ''' LispString is refused.
    ''' </summary>
    Friend Function isReadyForSave() As Boolean
      Dim Ready As Boolean = True
      If Ready Then Ready = Ready AndAlso pName.Trim.Length > 0
      If Ready Then Ready = Ready AndAlso pTreePosition.Trim.Length > 0
      If Ready Then Ready = Ready AndAlso pFunctionName.Trim.Length > 0
      ' The surrounding semicolons make this a whole-name match: Linie passes while Lin does not.
      If Ready Then Ready = Ready AndAlso (";" & Join(pDrawFuncNames, ";") & ";").Contains(";" & pFunctionName & ";")
      If Ready AndAlso pFunctionName.ToUpper.StartsWith("BLOCK") Then Ready = pBlockName.Trim.Length > 0
      If Ready AndAlso pFunctionName.ToUpper.StartsWith("DKM-ELEMENT-LÖSCHEN") Then Ready = pBlockName.Trim.Length > 0
      If Ready AndAlso pFunctionName.ToUpper.StartsWith("LISP") Then Ready = pLispStr.Trim.Length > 0
      Return Ready
    End Function
    ''' <summary>
    ''' Splits TreePosition at each \ into group nodes, creating missing ones with the blank icon,
    ''' then adds or reuses the leaf keyed by the full path plus Name. For example, A\B with Name C
    ''' yields the keys \A, \A\B and the leaf \A\B\C. Returns Nothing only when no TreeView is
    ''' given.
    ''' </summary>
    Friend Function addToTree(ByRef UcControl As UC_HMapDrawUI, ByRef TreeView As System.Windows.Forms.TreeView, ByRef Cfg As HMapDrawFuncConfig) As System.Windows.Forms.TreeNode
      Dim Node As System.Windows.Forms.TreeNode = Nothing
      If Not TreeView Is Nothing Then
        Dim Nodes As TreeNodeCollection = TreeView.Nodes
        Dim PosArr() As String = pTreePosition.Split("\"c)
        Dim NodeKey As String = ""
        For Each PosPart As String In PosArr
          NodeKey = NodeKey & "\" & PosPart
          If Not Nodes.ContainsKey(NodeKey) Then
            Dim NewNode As System.Windows.Forms.TreeNode = Nodes.Add(NodeKey, PosPart)
            NewNode.ImageKey = pTreeNodeIconImg_EmptyKey
            NewNode.SelectedImageKey = pTreeNodeIconImg_EmptyKey
            Nodes = NewNode.Nodes
          Else
            Nodes = Nodes(NodeKey).Nodes
          End If
        Next
        NodeKey = NodeKey & "\" & pName
        ' An existing leaf keeps its node, but its old object leaves Cfg and this one is added and
        ' set as the Tag. Saving again under the same path and name therefore replaces the entry
        ' instead of duplicating it.
        If Nodes.ContainsKey(NodeKey) Then
          Node = Nodes(NodeKey)
          Cfg.FunctionsList.Remove(Node.Tag)
          Cfg.addDrawFunctionItem(Me)
        Else
          Node = Nodes.Add(NodeKey, pName)
          Cfg.addDrawFunctionItem(Me)
        End If
        If Not Node Is Nothing Then
          ' The whole tree is sorted again after each add, which also orders group nodes by their
          ' text.
          TreeView.Sort()
          Node.ImageKey = pTreeNodeIconImg_EmptyKey
          Node.SelectedImageKey = pTreeNodeIconImg_EmptyKey
          Node.Tag = Me
          ' EnsureVisible is skipped while the control is loading, so only single saves scroll to
          ' the new node.
          If Not UcControl.pIsInitializing Then Node.EnsureVisible()
        End If
      End If
      Return Node
    End Function
    ''' <summary>
    ''' Uses the block preview as the node icon, keyed by the upper-cased block name so that entries
    ''' sharing a block share one image-list entry. A stored TreeIconImage is added on first use.
    ''' Without one, a warning is posted, nothing is added, the node keeps the blank icon, and False
    ''' is returned.
    ''' </summary>
    Friend Function setTreeNodeImage(ByRef TreeNode As System.Windows.Forms.TreeNode, ByRef TreeImgLst As ImageList) As Boolean
      Dim Ok As Boolean = False
      If Not TreeImgLst.Images.ContainsKey(BlockName.ToUpper) Then
        If pTreeIconImage Is Nothing Then
          Dim AcadDoc As Document = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
          Dim BlockImg As Bitmap = Nothing
          TORTERIOTools.TORTERIOMessaging.MessageAdd("Function not supported in BricsCAD ''", "TORTERIO.HMap.UC_HMapDrawUI.setTreeNodeImage", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
          If Not BlockImg Is Nothing Then
            pTreeIconImage = BlockImg
            TreeImgLst.Images.Add(pBlockName.ToUpper, BlockImg)
          End If
        Else
          TreeImgLst.Images.Add(pBlockName.ToUpper, pTreeIconImage)
        End If
      End If
      If TreeImgLst.Images.ContainsKey(pBlockName.ToUpper) Then
        TreeNode.ImageKey = pBlockName.ToUpper
        TreeNode.SelectedImageKey = pBlockName.ToUpper
        Ok = True
      End If
      Return Ok
    End Function
    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. The strings are immutable, but TreeIconImage stays the
    ''' same Bitmap instance in the clone and the original.
    ''' </summary>
    Friend Function Clone() As HMapDrawFunc
      Return CType(MemberwiseClone(), HMapDrawFunc)
    End Function

    ''' <summary>
    ''' Supplies pDrawFuncNames as the dropdown's standard values. Typing a free value is still
    ''' possible, which is why isReadyForSave checks the name again.
    ''' </summary>
    Private Class TORTERIOTypeConv_DrawFuncNames
      Inherits StringConverter
      Private pArr() As String

      Public Sub New()
        pArr = pDrawFuncNames
      End Sub
      Public Overrides Function GetStandardValuesSupported(context As ITypeDescriptorContext) As Boolean
        Return True
      End Function
      Public Overrides Function GetStandardValues(context As ITypeDescriptorContext) As StandardValuesCollection
        Return New StandardValuesCollection(pArr)
      End Function
    End Class
  End Class

  ''' <summary>
  ''' A named layer filter pattern, shown as a row in the filter grid and stored in LayerFilterList.
  ''' </summary>
  <Serializable()> _
  Public Class HMapLayerFilter
    ''' <summary>
    ''' XmlSerializer writes only public members, so the link to the grid row exists only at
    ''' runtime.
    ''' </summary>
    Private pGridItem As DataGridViewRow = Nothing
    Private pFilterName As String = ""
    Private pFilterStr As String = ""

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Both values go through the trimming setters.
    ''' </summary>
    Public Sub New(Name As String, Filter As String)
      FilterName = Name
      FilterString = Filter
    End Sub
    Public Property FilterName() As String
      Get
        Return pFilterName
      End Get
      Set(value As String)
        pFilterName = value.Trim
      End Set
    End Property
    Public Property FilterString() As String
      Get
        Return pFilterStr
      End Get
      Set(value As String)
        pFilterStr = value.Trim
      End Set
    End Property
    ''' <summary>
    ''' Appends a grid row with a checkbox, FilterName and FilterString, in that column order;
    ''' column 2 is the filter string read when combining layer names. The row is remembered in
    ''' pGridItem, and the filter is appended to Cfg, so each call adds one entry to both the grid
    ''' and the config.
    ''' </summary>
    Friend Function addToDatagrid(ByRef DGV As DataGridView, ByRef Cfg As HMapDrawFuncConfig) As DataGridViewRow
      Dim Row As DataGridViewRow = Nothing
      Row = DGV.Rows(DGV.Rows.Add(New Object() {False, FilterName, FilterString}))
      ' The checkbox cell's value is set to Nothing right after the row is created from False.
      CType(Row.Cells(0), DataGridViewCheckBoxCell).Value = Nothing
      pGridItem = Row
      Cfg.addLayerFilterItem(Me)
      Return Row
    End Function
  End Class

End Class
