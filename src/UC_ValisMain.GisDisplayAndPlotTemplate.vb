' Button and combo handlers for a drawing-side panel. They regenerate or erase display objects
' built from GIS records, freeze or thaw the GIS layers, strip application data from picked
' objects, manage a list of DWG plot templates and import one of their layouts, and list PLA
' files. Each handler that changes the drawing follows the same order: record the last message ID,
' lock the document, start a transaction and commit only on success, then dispose the transaction
' and the lock in Finally and show only messages added since the start. The template path lives in
' the combo text and My.Settings. Choosing a file goes through Plot_addFileToCombo, whose
' selection change reloads the layout list that the import handler reads.
Imports System.IO
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.TORTERIOAcadConn


Partial Public Class UC_ValisMain
	Inherits System.Windows.Forms.UserControl

#Region "Darstellung Objektdaten - Umringe etc."

	''' <summary>
	''' Reads GIS record data from every object tagged with the ValisGisBaseData application, then
	''' draws a display object for each record into model space, scaled by the drawing scale.
	''' </summary>
	Private Sub CMD_DispRepItems_Regen_Click(sender As Object, e As EventArgs) Handles CMD_DispRepItems_Regen.Click
		' Messages added after this ID are the ones this click produced, and only those are shown
		' at the end.
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)
		HMapValis2.createValisCommandID()


		Dim actdoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
		Dim newUndoRedoGroup As Bricscad.ApplicationServices.DocumentLock = Nothing
		Dim acTrans As Transaction = Nothing

		Try
			' This first transaction only reads, so it runs without a document lock; it is
			' disposed without commit once the records have been extracted.
			If acTrans Is Nothing Then acTrans = actdoc.Database.TransactionManager.StartTransaction()
			Dim acEd As Editor = actdoc.Editor
			Dim SEL As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(acEd, "ValisGisBaseData", False, "")
			If Not SEL Is Nothing AndAlso Not SEL.GetObjectIds() Is Nothing AndAlso SEL.GetObjectIds().Count > 0 Then
				Dim seObjID = SEL.GetObjectIds
				Dim acValisElemListBase = HMapValis2.HMapValis_GisObjBase.getValisObjectDataRecordsFromGeometry(acTrans, seObjID)
				' The records are built before the read transaction closes. The write pass below
				' needs a lock and a fresh transaction, and acTrans is cleared so Finally does not
				' dispose it a second time.
				acTrans.Dispose()
				acTrans = Nothing
				If Not seObjID Is Nothing AndAlso seObjID.Count > 0 Then
					newUndoRedoGroup = actdoc.LockDocument()
					acTrans = actdoc.Database.TransactionManager.StartTransaction()
					Dim DwgScale = AppGlobal.getDwgScale()
					Dim acModSpace = TORTERIOAcTools.getModelSpace(acTrans, actdoc.Database, OpenMode.ForWrite)
					' If any draw call throws, the Catch reports it and Finally disposes the
					' uncommitted transaction, discarding every object drawn so far.
					For Each curValisElem In acValisElemListBase
						curValisElem.drawDispRepObj(acTrans, acModSpace, DwgScale)
					Next
					acTrans.Commit()
				End If
			Else
				MessageAdd2("Keine Valis-Gis-Elemente vorhanden.", Nothing, MsgTypes.Default, False, Nothing)
			End If
		Catch ex As Exception
			MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Default, False, Nothing)
		Finally
			If Not acTrans Is Nothing Then
				acTrans.Dispose()
				acTrans = Nothing
			End If
			If Not newUndoRedoGroup Is Nothing Then
				newUndoRedoGroup.Dispose()
				newUndoRedoGroup = Nothing
			End If
		End Try
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub

	''' <summary>
	''' Erases every object whose extended data carries the ValisDispRep application in one
	''' transaction, so either all of them are erased or none.
	''' </summary>
	Private Sub CMD_DispRepItems_Delete_Click(sender As Object, e As EventArgs) Handles CMD_DispRepItems_Delete.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)
		HMapValis2.createValisCommandID()

		Dim actdoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
		Dim newUndoRedoGroup As Bricscad.ApplicationServices.DocumentLock = Nothing
		Dim acTrans As Transaction = Nothing

		Try
			Dim acEd As Editor = actdoc.Editor
			Dim SEL As SelectionSet = TORTERIOAcTools.getSelectionSet_ByEEDAppName(acEd, "ValisDispRep", False, "")
			If Not SEL Is Nothing AndAlso Not SEL.GetObjectIds() Is Nothing AndAlso SEL.GetObjectIds().Count > 0 Then

				newUndoRedoGroup = actdoc.LockDocument()
				acTrans = actdoc.Database.TransactionManager.StartTransaction()

				For Each actId In SEL.GetObjectIds
					Dim acObj = acTrans.GetObject(actId, OpenMode.ForWrite)
					acObj.Erase()
				Next
				acTrans.Commit()
				' UpdateScreen runs after the commit so the erased objects vanish from the view
				' without a full regen.
				actdoc.Editor.UpdateScreen()
			End If
		Catch ex As Exception
			MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Default, False, Nothing)
		Finally
			If Not acTrans Is Nothing Then
				acTrans.Dispose()
				acTrans = Nothing
			End If
			If Not newUndoRedoGroup Is Nothing Then
				newUndoRedoGroup.Dispose()
				newUndoRedoGroup = Nothing
			End If
		End Try
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub

#End Region

#Region "GIS-Objekte ein/ausblenden"

	''' <summary>
	''' Toggles three GIS layers together, creating any that is missing. The first valid layer
	''' decides the direction: its frozen state is inverted and that value is applied to all three,
	''' so mixed states end up equal. Example: GisBaseGeom frozen and ValisGisPoint thawed gives
	''' lFrozen = False, which thaws both.
	''' </summary>
	Private Sub CMD_GisLayer_OnOff_Click(sender As Object, e As EventArgs) Handles CMD_GisLayer_OnOff.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)

		Dim actdoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
		Dim newUndoRedoGroup As Bricscad.ApplicationServices.DocumentLock = Nothing
		Dim acTrans As Transaction = Nothing

		Try
			newUndoRedoGroup = actdoc.LockDocument()
			acTrans = actdoc.Database.TransactionManager.StartTransaction()

			'--- Layername für Projekt, ggf. anlegen
			Dim lFrozen As Boolean = True
			' Stays False until one layer has been read, so only the first layer's state sets
			' lFrozen.
			Dim lFrozenSet As Boolean = False
			Dim acLayerID As ObjectId = ObjectId.Null

			'---- GisBaseGeom
			acLayerID = TORTERIOAcTools.createLayer(acTrans, actdoc.Database, "GisBaseGeom", 7, -1, 0, "", True, False, 0)
			If acLayerID.IsValid Then
				Dim acLayerTblRec As LayerTableRecord = acTrans.GetObject(acLayerID, OpenMode.ForWrite)
				'--- bei erster Umschaltung Wert auf gegenteil setzen, danach wird dieser Wert verwendet
				If Not lFrozenSet Then
					lFrozen = Not acLayerTblRec.IsFrozen
					lFrozenSet = True
				End If
				'--- Layer Off
				acLayerTblRec.IsFrozen = lFrozen
				acLayerID = ObjectId.Null
			End If

			'----- ValisGisPoint
			acLayerID = TORTERIOAcTools.createLayer(acTrans, actdoc.Database, "ValisGisPoint", 7, -1, 0, "", True, False, 0)
			If acLayerID.IsValid Then
				Dim acLayerTblRec As LayerTableRecord = acTrans.GetObject(acLayerID, OpenMode.ForWrite)
				'--- bei erster Umschaltung Wert auf gegenteil setzen, danach wird dieser Wert verwendet
				If Not lFrozenSet Then
					lFrozen = Not acLayerTblRec.IsFrozen
					lFrozenSet = True
				End If
				'--- Layer Off
				acLayerTblRec.IsFrozen = lFrozen
				acLayerID = ObjectId.Null
			End If

			'----- ValisGisLine
			acLayerID = TORTERIOAcTools.createLayer(acTrans, actdoc.Database, "ValisGisLine", 7, -1, 0, "", True, False, 0)
			If acLayerID.IsValid Then
				Dim acLayerTblRec As LayerTableRecord = acTrans.GetObject(acLayerID, OpenMode.ForWrite)
				' Only this layer is also hidden by default in new viewports, and that setting is
				' reapplied on every toggle.
				acLayerTblRec.ViewportVisibilityDefault = False
				'--- bei erster Umschaltung Wert auf gegenteil setzen, danach wird dieser Wert verwendet
				If Not lFrozenSet Then
					lFrozen = Not acLayerTblRec.IsFrozen
					lFrozenSet = True
				End If
				'--- Layer Off
				acLayerTblRec.IsFrozen = lFrozen
				acLayerID = ObjectId.Null
			End If

			'-------------------------------------------------
			acTrans.Commit()

			'--- neu zeichnen des Bildschirms
			actdoc.Editor.Regen()

		Catch ex As Exception
			' If any step fails, the transaction is disposed uncommitted and none of the three
			' layers change.
			MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Default, False, Nothing)
		Finally
			If Not acTrans Is Nothing Then
				acTrans.Dispose()
				acTrans = Nothing
			End If
			If Not newUndoRedoGroup Is Nothing Then
				newUndoRedoGroup.Dispose()
				newUndoRedoGroup = Nothing
			End If
		End Try
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub
#End Region

#Region "GIS-Daten entfernen"
	''' <summary>
	''' Removes this program's data from objects the user picks. It removes XData blocks whose
	''' registered application name contains VALIS, TORTERIO or HMAP, and extension dictionary
	''' entries whose key contains one of them, each compared in upper case.
	''' </summary>
	Private Sub CMD_GisDataRemoveFromGeom_Click(sender As Object, e As EventArgs) Handles CMD_GisDataRemoveFromGeom.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)

		Dim actdoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
		Dim newUndoRedoGroup As Bricscad.ApplicationServices.DocumentLock = Nothing
		Dim acTrans As Transaction = Nothing

		Try
			Dim acEd As Editor = actdoc.Editor
			Dim SEL As SelectionSet = TORTERIOAcTools.getSelectionSet(acEd, "*", True, True, "Objekte für Entfernung der GIS-Daten wählen: ")
			' With nothing picked, no lock or transaction is taken. The Commit below is skipped
			' because acTrans stays Nothing, but the regen still runs.
			If Not SEL Is Nothing AndAlso SEL.GetObjectIds().Length > 0 Then
				newUndoRedoGroup = actdoc.LockDocument()
				acTrans = actdoc.Database.TransactionManager.StartTransaction()

				For Each actId In SEL.GetObjectIds
					' Invalid or erased IDs are skipped, since opening them would throw and abort
					' the whole batch.
					If actId.IsValid AndAlso Not actId.IsErased Then
						Dim acObj = acTrans.GetObject(actId, OpenMode.ForRead)

						'--- Extended Data
						Dim ExtData As ResultBuffer = acObj.XData
						If Not ExtData Is Nothing AndAlso ExtData.AsArray.Count > 0 Then
							' Gathers the matching application names first; an object with no
							' match is never opened for write.
							Dim DatensätzeMitVALIS As New List(Of String)
							For Each TV As TypedValue In ExtData
								' Code 1001 marks a registered application name. Only those names
								' are tested, case-insensitively, for VALIS, TORTERIO or HMAP.
								If TV.TypeCode = 1001 Then
									'--- Validierung, ggf. früher Eingetragen ohne Entfernungsmöglichkeit
									If TV.Value.ToString.ToUpper.Contains("VALIS") OrElse TV.Value.ToString.ToUpper.Contains("TORTERIO") OrElse TV.Value.ToString.ToUpper.Contains("HMAP") Then
										DatensätzeMitVALIS.Add(TV.Value.ToString)
									End If
								End If
							Next
							If DatensätzeMitVALIS.Count > 0 Then
								If Not acObj.IsWriteEnabled Then acObj.UpgradeOpen()
								For Each dataset In DatensätzeMitVALIS
									' Assigning a buffer that holds only the application name
									' removes that application's XData from the object and leaves
									' other applications' data in place. One assignment is made
									' per matched name.
									Dim actResbuff As New ResultBuffer
									actResbuff.Add(New TypedValue(1001, dataset))
									acObj.XData = actResbuff
								Next
							End If
						End If

						'--- Extension Dictonaries
						If acObj.ExtensionDictionary.IsValid Then
							Dim DBDict As DBDictionary = acTrans.GetObject(acObj.ExtensionDictionary, OpenMode.ForRead)
							Dim ExtDict = DBDict.GetEnumerator
							' Keys are collected during enumeration and removed afterwards, so the
							' dictionary is not changed while its enumerator is still in use.
							Dim EntriesToRemove As New List(Of String)
							While ExtDict.MoveNext
								If ExtDict.Current.Key.ToUpper.Contains("VALIS") OrElse ExtDict.Current.Key.ToUpper.Contains("TORTERIO") OrElse ExtDict.Current.Key.ToUpper.Contains("HMAP") Then
									EntriesToRemove.Add(ExtDict.Current.Key)
								End If
							End While
							'--- Eintrag entfernen
							If EntriesToRemove.Count > 0 Then
								If Not DBDict.IsWriteEnabled Then DBDict.UpgradeOpen()
								For Each entryKey In EntriesToRemove
									' Remove only takes the entry out of the dictionary. The
									' dictionary itself stays attached to the object even if it
									' ends up empty.
									DBDict.Remove(entryKey)
								Next
							End If
						End If
					End If
				Next
			Else
				TORTERIOAcConn.AcSendMessage("Keine Daten ausgewählt.", True, False, True)
			End If

			'--- commit Änderungen
			If Not acTrans Is Nothing Then acTrans.Commit()

			'--- neu zeichnen des Bildschirms
			actdoc.Editor.Regen()

		Catch ex As Exception
			MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Default, False, Nothing)
		Finally
			If Not acTrans Is Nothing Then
				acTrans.Dispose()
				acTrans = Nothing
			End If
			If Not newUndoRedoGroup Is Nothing Then
				newUndoRedoGroup.Dispose()
				newUndoRedoGroup = Nothing
			End If
		End Try
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub
#End Region

#Region "AutoplotCMD - Plotvorlage"

	''' <summary>
	''' Lets the user pick a DWG plot template. The dialog starts in the folder of the last selected
	''' template, or on the desktop if that folder is gone or nothing was saved, and preselects that
	''' file when it still exists.
	''' </summary>
	Private Sub CMD_DwgTemplate_Select_Click(sender As Object, e As EventArgs) Handles CMD_DwgTemplate_Select.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)
		Try
			Dim openDlg As New OpenFileDialog
			With openDlg
				.CheckFileExists = True
				.AddExtension = True
				.CheckPathExists = True
				.DefaultExt = "dwg"
				.Filter = "DWG-Dateien (*.dwg)|*.dwg"
			End With
			Dim PreviousFileName = My.Settings.VALIS_PlotTemplateSelected  '--- in My.Settings.VALIS_PlotTemplateSelected ist jeweils die ausgewählte Plotvorlage
			If Not String.IsNullOrEmpty(PreviousFileName) Then
				'--- letztes Verzeichnis
				Dim previousDir As String = My.Computer.FileSystem.GetFileInfo(PreviousFileName).DirectoryName
				If Not My.Computer.FileSystem.DirectoryExists(previousDir) Then previousDir = My.Computer.FileSystem.SpecialDirectories.Desktop
				openDlg.InitialDirectory = previousDir
				'--- letzter Dateiname
				If My.Computer.FileSystem.FileExists(PreviousFileName) Then
					openDlg.FileName = My.Computer.FileSystem.GetFileInfo(PreviousFileName).Name
				End If
			Else
				openDlg.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.Desktop
			End If

			Dim dlgResult = openDlg.ShowDialog
			If dlgResult = System.Windows.Forms.DialogResult.OK Then
				Dim newFile = openDlg.FileName
				If My.Computer.FileSystem.FileExists(newFile) Then
					Plot_addFileToCombo(newFile)
				End If
			End If
		Catch ex As Exception
			' The exception is not passed on, so the message carries only this fixed text.
			MessageAdd2("Fehler bei Dateiauswahl für Plotvorlage", Nothing, MsgTypes.Default, False, Nothing)
		End Try
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub

	''' <summary>
	''' Puts NewFileName at the top of the template list and keeps earlier entries in their order
	''' without duplicates. It then selects the new file and saves both the selection and the full
	''' list to My.Settings. Example: items B, A with new file A give A, B. Duplicates are detected
	''' by an exact, case-sensitive string match.
	''' </summary>
	Private Sub Plot_addFileToCombo(ByVal NewFileName As String)
		If COMB04_PlotTemplate.Items.Count = 0 Then
			COMB04_PlotTemplate.Items.Add(NewFileName)
		Else
			Dim PreviousFiles As New List(Of String)
			PreviousFiles.Add(NewFileName)
			For Each PrevFileName As String In COMB04_PlotTemplate.Items
				If Not PreviousFiles.Contains(PrevFileName) Then PreviousFiles.Add(PrevFileName)
			Next
			COMB04_PlotTemplate.Items.Clear()
			COMB04_PlotTemplate.Items.AddRange(PreviousFiles.ToArray)
		End If
		' Selecting index 0 makes the new file the combo text. When the index changes,
		' SelectedIndexChanged reloads the layout list.
		COMB04_PlotTemplate.SelectedIndex = 0
		My.Settings.VALIS_PlotTemplateSelected = NewFileName

		'--- letzte Files merken für anchließende Verwendung, die Session hat die Param.-Änderungen noch nicht übernommen
		Dim PrevFiles As New List(Of String)
		For Each NewlistItem As String In COMB04_PlotTemplate.Items
			PrevFiles.Add(NewlistItem)
		Next
		' The list is stored as one comma-joined string and saved at once, so it is available to
		' later use before the session picks up the changed settings.
		My.Settings.VALIS_PlotTemplatesPrevious = Join(PrevFiles.ToArray, ",")
		My.Settings.Save()
	End Sub

	''' <summary>
	''' pIsInitializing suppresses the layout reload while the control is being set up.
	''' </summary>
	Private Sub COMB04_PlotTemplate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles COMB04_PlotTemplate.SelectedIndexChanged
		If Not pIsInitializing Then
			PlotTemplateLayout_updateList()
		End If
	End Sub

	Private Sub CMD_DwgTemplateLayouts_Refresh_Click(sender As Object, e As EventArgs) Handles CMD_DwgTemplateLayouts_Refresh.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)
		PlotTemplateLayout_updateList()
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub

	''' <summary>
	''' Fills the layout combo with every paper-space layout of the template named in the template
	''' combo's text. The file is read into a separate Database without opening it in the editor,
	''' and Model is skipped regardless of case. If the file is missing or has no paper layouts, the
	''' list stays empty. Read errors are reported, and the side database is disposed either way.
	''' </summary>
	Private Sub PlotTemplateLayout_updateList()
		COMB04_PlotTemplateLayouts.Items.Clear()

		If My.Computer.FileSystem.FileExists(COMB04_PlotTemplate.Text) Then
			Dim tmpDwg As Database = Nothing
			Dim acTrans As Transaction = Nothing
			Try
				' The arguments False, True mean no default drawing objects and no attached
				' document, so the database holds only what ReadDwgFile loads.
				tmpDwg = New Database(False, True)
				tmpDwg.ReadDwgFile(COMB04_PlotTemplate.Text, FileOpenMode.OpenForReadAndReadShare, True, "")
				' CloseInput(True) loads the whole file into memory and releases the file before
				' the layouts are read.
				tmpDwg.CloseInput(True)
				acTrans = tmpDwg.TransactionManager.StartTransaction()
				Dim actResultList As New List(Of String)
				Dim curLayoutDic = CType(acTrans.GetObject(tmpDwg.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)
				For Each layEntry In curLayoutDic
					Dim curLay = CType(acTrans.GetObject(layEntry.Value, OpenMode.ForRead), Layout)
					If Not curLay.LayoutName.ToUpper = "MODEL" Then
						actResultList.Add(curLay.LayoutName)
					End If
				Next
				If actResultList.Count > 0 Then
					COMB04_PlotTemplateLayouts.Items.AddRange(actResultList.ToArray)
					COMB04_PlotTemplateLayouts.SelectedIndex = 0
				End If
			Catch ex As Exception
				MessageAdd2("Fehler beim Lesen der Plotvorlage: " & COMB04_PlotTemplate.Text, ex, MsgTypes.Default, False, Nothing)
			Finally
				If Not acTrans Is Nothing Then acTrans.Dispose()
				If Not tmpDwg Is Nothing AndAlso tmpDwg.IsDisposed = False Then tmpDwg.Dispose()
			End Try
		End If

	End Sub

	''' <summary>
	''' Copies the chosen layout from the template into the current drawing under a name not yet
	''' used there, makes it the current layout and zooms to extents.
	''' </summary>
	Private Sub CMD_DwgTemplateLayouts_Import_Click(sender As Object, e As EventArgs) Handles CMD_DwgTemplateLayouts_Import.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)
		ValisApp.HMapEventsEnabled = False

		Dim actdoc = TORTERIOAcConn.AcadDocument_Current
		Dim newUndoRedoGroup As Bricscad.ApplicationServices.DocumentLock = Nothing
		Dim acTrans As Transaction = Nothing
		Dim acTrans2 As Transaction = Nothing
		Try
			newUndoRedoGroup = actdoc.LockDocument()

			Dim PlotTemplate As String = COMB04_PlotTemplate.Text
			If Not My.Computer.FileSystem.FileExists(PlotTemplate) Then
				MessageAdd2("Zeichnung konnte nicht gefunden werden: " & PlotTemplate, Nothing, MsgTypes.Default, False, Nothing)
			Else
				Dim layName = COMB04_PlotTemplateLayouts.Text
				If Not String.IsNullOrWhiteSpace(layName) Then
					'--- temporären Layoutnamen ermitteln
					acTrans = actdoc.Database.TransactionManager.StartTransaction()
					Dim newLayoutName = layName
					Dim iCount As Integer = 1
					Dim actLayoutDic As DBDictionary = CType(acTrans.GetObject(actdoc.Database.LayoutDictionaryId, OpenMode.ForRead), DBDictionary)
					' Appends a counter until the name is free. Example: with A3 and A3 (1)
					' already present, A3 yields A3 (2).
					Do Until actLayoutDic.Contains(newLayoutName) = False
						newLayoutName = layName & " (" & iCount.ToString & ")"
						iCount += 1
					Loop
					' The lookup transaction is closed before the import, so
					' createLayoutFromTemplate runs while no transaction of this method is open.
					acTrans.Dispose()
					acTrans = Nothing

					'--- Layout importieren
					TORTERIOAcLayout.createLayoutFromTemplate(actdoc, COMB04_PlotTemplate.Text, layName, newLayoutName, False, False, True, True, False)
					' Switches to the new layout using the unique name computed above, not the
					' source name.
					Teigha.DatabaseServices.LayoutManager.Current.CurrentLayout = newLayoutName
					TORTERIOAcConn.AcSendCommand("_ZOOM _EXTENTS ")
				Else
					MessageAdd2("Kein Quell-Layoutname angegeben.", Nothing, MsgTypes.Default, False, Nothing)
				End If
			End If

		Catch ex As Exception
			MessageAdd2("Unbekannter Fehler", ex, MsgTypes.Default, False, Nothing)
		Finally
			If Not acTrans2 Is Nothing Then acTrans2.Dispose()
			If Not acTrans Is Nothing Then
				acTrans.Dispose()
				acTrans = Nothing
			End If
			If Not newUndoRedoGroup Is Nothing Then
				newUndoRedoGroup.Dispose()
				newUndoRedoGroup = Nothing
			End If
		End Try
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub
#End Region

#Region "DckPlot - PLA-Dateneauswahl"
	''' <summary>
	''' Lists the *.pla files in the top level of the configured folder by file name and preselects
	''' the one saved as last selected. If that name is not found, the first entry is selected.
	''' Example: files returned as a.pla, b.pla, c.pla with b.pla saved give index 1.
	''' </summary>
	Private Sub CMD_PlaFiles_Refresh_Click(sender As Object, e As EventArgs) Handles CMD_PlaFiles_Refresh.Click
		Dim LastMsg As Long = MessagesLastID(MsgTypes.Default)
		COMB04_PlotPlaFiles.Items.Clear()

		If My.Computer.FileSystem.DirectoryExists(My.Settings.VALIS_PlaFolder) Then
			'--- Plot-Möglichkeiten aufzeigen
			Dim PlaFiles = My.Computer.FileSystem.GetFiles(My.Settings.VALIS_PlaFolder, FileIO.SearchOption.SearchTopLevelOnly, "*.pla")
			If PlaFiles Is Nothing OrElse PlaFiles.Count = 0 Then
				MessageAdd2("Keine PLA-Dateien in Verzeichnis gefunden, Verzeichnis: '" & My.Settings.VALIS_PlaFolder & "'", Nothing, MsgTypes.Default, False, Nothing)
			Else
				Dim actNames As New List(Of String)
				Dim actSelectedIndex As Integer = 0
				Dim actSelectedName As String = My.Settings.VALIS_PlotPlaFileLastSelected
				For Each PlaFile In PlaFiles
					Dim newName = My.Computer.FileSystem.GetFileInfo(PlaFile).Name
					If newName = actSelectedName Then
						' The index equals the count before the name is added, which is the
						' position this name is about to take.
						actSelectedIndex = actNames.Count
					End If
					actNames.Add(newName)
				Next
				COMB04_PlotPlaFiles.Items.AddRange(actNames.ToArray)
				COMB04_PlotPlaFiles.SelectedIndex = actSelectedIndex
			End If
		Else
			MessageAdd2("Verzeichnis für PLA-Dateien nicht gefunden: '" & My.Settings.VALIS_PlaFolder & "'", Nothing, MsgTypes.Default, False, Nothing)
		End If
		If LastMsg < MessagesLastID(MsgTypes.Default) Then MessagesShow(LastMsg, MsgTypes.Default, Nothing, True, False)
	End Sub
#End Region

End Class
