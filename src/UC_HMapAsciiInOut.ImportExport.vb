' Saves ASCII point-format definitions and moves points between a text file and the drawing in
' both directions. Saving a format builds one pipe-separated line from the control's text boxes.
' It then replaces the line with the same name in the format file, or appends a new one. The
' import and export buttons do not do the work themselves; they start a CAD command, and
' AsciiFileImport or AsciiFileExport then does the actual work. Import parses every non-empty line
' into an AsciiPnt, then inserts the accepted points into model space in one transaction and zooms
' to them. Export turns each selected block into a line through AsciiPnt.getPntFileLine and writes
' the lines as an ASCII file.
Imports Teigha.DatabaseServices

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Imports HMapObjects

Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Writes the current field layout under the typed name into the format file, asking before it
    ''' replaces an existing entry, and then reloads the format combo.
    ''' </summary>
    Private Sub CMD_AsciiInOut_FormatSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD_AsciiInOut_FormatSave.Click

        Dim iMsgLastId As Long

        ' Records the newest message ID so that the check at the end shows only messages added
        ' during this call.
        iMsgLastId = TORTERIOMessaging.MessagesLastID()

        If TXT_AsciiInOut_FormatName.Text.Trim.Length > 0 Then
            Dim bWrite As Boolean = False

            '---- Format-Datei abspeichern
            Dim sFormatFile As String = getConfigFileName()
            Dim sFormatName As String = TXT_AsciiInOut_FormatName.Text.Trim
            Dim sAllFileContent As String = ""
            Dim sAllFileContentLines() As String = New String() {}
            ' A value of -1 means no line carries this name yet; it later chooses between
            ' replacing a line and appending one.
            Dim iLine As Integer = -1

            If My.Computer.FileSystem.FileExists(sFormatFile) Then
                '--- Prüfen ob FormatName bereits vorhanden
                sAllFileContent = My.Computer.FileSystem.ReadAllText(sFormatFile)
                ' Splits on CRLF, the same separator the Join below writes, so a file written here
                ' reads back line for line.
                sAllFileContentLines = Split(sAllFileContent, vbCrLf)

                For i As Integer = 0 To sAllFileContentLines.GetUpperBound(0)
                    ' The name match ignores case, so "std" and "STD" are the same format. The
                    ' loop stops at the first match, so later lines with the same name are left as
                    ' they are.
                    If TORTERIOString.TORTERIO_StringPart(sAllFileContentLines(i), 0, "|").ToUpper = sFormatName.ToUpper Then
                        iLine = i
                        Exit For
                    End If
                Next

                If iLine >= 0 Then
                    ' Answering No leaves the file, the remembered format name and the combo
                    ' unchanged.
                    bWrite = (MsgBox("FormatName existiert bereits, überschreiben?", vbYesNo) = vbYes)
                Else
                    bWrite = True
                End If
            Else
                bWrite = True
            End If

            If bWrite Then
                ' The order of the fields here is the column layout of a saved format line.
                ' Changing the order, or inserting a field, changes what each position means in
                ' every line written from then on. The name and the layer, CSV and datum fields
                ' are trimmed (a separator of only a space or tab is kept); the other fields are
                ' written as typed.
                Dim sNewEntry As String = sFormatName & "|"
                sNewEntry &= TXT_PNrFrom.Text & "|" & TXT_PNrTo.Text & "|"
                sNewEntry &= TXT_XFrom.Text & "|" & TXT_XTo.Text & "|"
                sNewEntry &= TXT_YFrom.Text & "|" & TXT_YTo.Text & "|"
                sNewEntry &= TXT_ZFrom.Text & "|" & TXT_ZTo.Text & "|"
                sNewEntry &= TXT_DescFrom.Text & "|" & TXT_DescTo.Text & "|"
                sNewEntry &= TXT_CodeFrom.Text & "|" & TXT_CodeTo.Text & "|"
                sNewEntry &= TXT_AsciiInOut_DecSepX.Text & "|"
                sNewEntry &= TXT_AsciiInOut_DecSepY.Text & "|"
                sNewEntry &= TXT_AsciiInOut_DecSepZ.Text & "|"
                sNewEntry &= TXT_KGNrFrom.Text & "|" & TXT_KGNrTo.Text & "|"
                sNewEntry &= TXT_VHWFrom.Text & "|" & TXT_VHWTo.Text & "|"
                sNewEntry &= TXT_LCodeFrom.Text & "|" & TXT_LCodeTo.Text & "|"
                sNewEntry &= TXT_IndFrom.Text & "|" & TXT_IndTo.Text & "|"
                sNewEntry &= TXT_AsciiInOut_MultiplikatorX.Text & "|"
                sNewEntry &= TXT_AsciiInOut_MultiplikatorY.Text & "|"
                sNewEntry &= TXT_AsciiInOut_MultiplikatorZ.Text & "|"
                sNewEntry &= TXT_AsciiInOut_RemovableLeadingChars.Text & "|"
                sNewEntry &= TXT_AsciiPntLayerNameFrom.Text.Trim & "|"
                sNewEntry &= TXT_AsciiPntLayerNameTo.Text.Trim & "|"
                sNewEntry &= CStr(IIf(CHK_AsciiPntImport_IsCSV.Checked, "Y", "N")) & "|"
                sNewEntry &= If(TXT_AsciiPntImport_CsvSeparator.Text.Trim.Length > 0, TXT_AsciiPntImport_CsvSeparator.Text.Trim, TXT_AsciiPntImport_CsvSeparator.Text) & "|"
                sNewEntry &= TXT_AsciiPntDatumFrom.Text.Trim & "|"
                sNewEntry &= TXT_AsciiPntDatumTo.Text.Trim

                If iLine >= 0 Then
                    sAllFileContentLines(iLine) = sNewEntry
                Else
                    ' Grows the array by one slot and puts the new entry last. For example, three
                    ' existing lines become four, with the entry at index 3. With no file the
                    ' array starts empty and ends up holding only the entry. If the file ended
                    ' with a CRLF, the empty last element stays in place ahead of the new line.
                    ReDim Preserve sAllFileContentLines(sAllFileContentLines.Length)

                    sAllFileContentLines(sAllFileContentLines.Length - 1) = sNewEntry
                End If

                ' Rewrites the whole file, with append set to False, from the edited line array.
                My.Computer.FileSystem.WriteAllText(sFormatFile, Join(sAllFileContentLines, vbCrLf), False)

                ' Stores the name as the current format before the combo is rebuilt, so the reload
                ' can pick up the new entry.
                My.MySettings.Default.AppForm_AsciiFormatName = sFormatName
                InitializeFormatCombo()

            End If
        Else
            TORTERIOMessaging.MessageAdd2("Kein FormatName angegeben")
        End If

        If TORTERIOMessaging.MessagesLastID > iMsgLastId Then
            TORTERIOMessaging.MessagesShow(iMsgLastId)
        End If

    End Sub

    Private Sub CMD_AsciiFile_Import_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD_AsciiFile_Import.Click

        '--- Direkt wieder rausspringen und das ganze via Kommandoaufruf starten (damit die Form wieder geschlossen und neu geöffnet werden kann)
        AppGlobal.HMapCommandStartFromInternal("AsciiFileImport")

    End Sub

    ''' <summary>
    ''' Unlike the other two buttons, this queues the command text directly on the active document;
    ''' the trailing vbCrLf submits it as if it were typed.
    ''' </summary>
    Private Sub CMD_AsciiFile_Export_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD_AsciiFile_Export.Click

        '--- Direkt wieder rausspringen und das ganze via Kommandoaufruf starten (damit die Form wieder geschlossen und neu geöffnet werden kann)
        TORTERIOAcConn.AcadDocEditor_Current.Document.SendStringToExecute("HMap_PointExportToAscii" & vbCrLf, True, True, False)

    End Sub

    Private Sub CMD_AcadPnts_to_HMapSymb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD_AcadPnts_to_HMapSymb.Click

        '--- Direkt wieder rausspringen und das ganze via Kommandoaufruf starten (damit die Form wieder geschlossen und neu geöffnet werden kann)
        AppGlobal.HMapCommandStartFromInternal("AcadPointToHMapSymbol")

    End Sub

    ''' <summary>
    ''' Reads points from the file named in the text box, or from pFilteredFileContent when
    ''' pFilteredImport is set. Each line is parsed in plain or CSV mode, optionally matched against
    ''' a code list, inserted as blocks, and the view is then zoomed to the new blocks.
    ''' </summary>
    Public Sub AsciiFileImport()

        Dim iMsgLastId As Long

        iMsgLastId = TORTERIOMessaging.MessagesLastID

        ' All points are parsed into this collection before the drawing is touched, so a reading
        ' error stops the method before any block is inserted.
        Dim oPntColl As New Collection

        Dim iCountHMapPntsCreated As Integer = 0

        Dim oAcDoc As Bricscad.ApplicationServices.Document
        oAcDoc = AcadDocHandler.AcadDoc

        Dim oExtents As Teigha.DatabaseServices.Extents3d
        ' Extents3d is a structure with no "empty" state, so this flag keeps the zoom at the end
        ' from running on an unset box.
        Dim bExtentsInitialized As Boolean = False

        ' In a filtered import the file name is not needed, because the content comes from
        ' pFilteredFileContent.
        If My.Computer.FileSystem.FileExists(TXT_AsciiFile_Name.Text) OrElse pFilteredImport Then
            '--- Codedictionary laden falls erforderlich
            Dim oCurrentCodingDctn As SortedList(Of String, HMapCodeTypeItemBase) = Nothing

            ' A code list is loaded only when the checkbox is set and a list is chosen. Its path
            ' is the apps path, then CodeListSubDir, then the chosen file name. If the file is
            ' missing, the dictionary stays Nothing and is passed on as such.
            If CHK_AsciiImport_UseBlockNameFromList.Checked AndAlso COMB_AsciiImport_UseBlockNameFromList.Text.Length > 0 Then
                Dim sLstFullPath As String = My.Computer.FileSystem.CombinePath(My.MySettings.Default.TORTERIOAcadAppsPath, CodeListSubDir)
                sLstFullPath = My.Computer.FileSystem.CombinePath(sLstFullPath, COMB_AsciiImport_UseBlockNameFromList.Text)

                If My.Computer.FileSystem.FileExists(sLstFullPath) Then
                    ' Turns CRLF into LF first, so files with either line ending split into the
                    ' same lines.
                    Dim sFileContent() As String = Split(My.Computer.FileSystem.ReadAllText(sLstFullPath).Replace(vbCrLf, vbLf), vbLf)
                    If sFileContent.GetLength(0) > 0 Then
                        ' The header on the first line selects type-01 parsing; any other first
                        ' line selects type-00 parsing, and CodeImportType is cleared.
                        If sFileContent(0).StartsWith("#;CODETYPE;HMAPCODETYPE01") Then
                            CodeImportType = "HMAPCODETYPE01"
                            ' The header line itself starts with "#" and is skipped by the same
                            ' filter as comment lines.
                            For Each sLine As String In sFileContent
                                If sLine.Trim.Length > 0 AndAlso (Not sLine.StartsWith("#")) Then
                                    Dim oCodeLine As New HMapCodeType01Item(sLine)

                                    If oCodeLine IsNot Nothing Then
                                        If oCurrentCodingDctn Is Nothing Then
                                            oCurrentCodingDctn = New SortedList(Of String, HMapCodeTypeItemBase)
                                        End If

                                        ' Entries are keyed and sorted by CodeOrder. A second line
                                        ' with the same CodeOrder makes SortedList.Add throw.
                                        oCurrentCodingDctn.Add(oCodeLine.CodeOrder, oCodeLine)
                                    End If
                                End If
                            Next
                        Else
                            CodeImportType = ""
                            For Each sLine As String In sFileContent
                                ' Type-00 lines must also contain a ";" to be parsed.
                                If sLine.Trim.Length > 0 AndAlso (Not sLine.StartsWith("#")) AndAlso sLine.Contains(";") Then
                                    Dim oCodeLine As New HMapCodeType00Item(sLine)

                                    If oCodeLine IsNot Nothing Then
                                        If oCurrentCodingDctn Is Nothing Then
                                            oCurrentCodingDctn = New SortedList(Of String, HMapCodeTypeItemBase)
                                        End If

                                        oCurrentCodingDctn.Add(oCodeLine.CodeOrder, oCodeLine)
                                    End If

                                End If
                            Next
                        End If
                    End If
                End If
            End If

            If My.Settings.AppForm_AsciiInOut_DefaultSymbolName.Length > 0 Then
                Dim bDoDefineNameAsCodeList As Boolean = False
                ' These three checks pick the layer-source index passed to AddPntToDWG. Combo
                ' items 0 and 2 are always accepted. Item 1 is accepted only when a default layer
                ' name is filled in. Example: item 1 with a blank default layer fails its check
                ' and also fails the item-2 check, so the flag stays False and "Definition für
                ' Layer ungültig." is reported.
                Dim iDefineNameAsCodeListIndex As Integer = -1

                If Not bDoDefineNameAsCodeList Then
                    bDoDefineNameAsCodeList = (COMB_LayerSourceToUseForImport.Text = COMB_LayerSourceToUseForImport.Items(0).ToString)
                    iDefineNameAsCodeListIndex = 0
                End If

                If Not bDoDefineNameAsCodeList Then
                    bDoDefineNameAsCodeList = (COMB_LayerSourceToUseForImport.Text = COMB_LayerSourceToUseForImport.Items(1).ToString AndAlso TXT_AsciiImport_DefaultLayerName.Text.Trim.Length > 0)
                    iDefineNameAsCodeListIndex = 1
                End If

                If Not bDoDefineNameAsCodeList Then
                    bDoDefineNameAsCodeList = (COMB_LayerSourceToUseForImport.Text = COMB_LayerSourceToUseForImport.Items(2).ToString)
                    iDefineNameAsCodeListIndex = 2
                End If

                If bDoDefineNameAsCodeList Then
                    Dim bReadOK As Boolean = True
                    Dim p_FieldOrder As SortedList(Of Integer, String) = Nothing

                    ' CSV mode needs the column order from getFieldOrder. If that returns Nothing,
                    ' import stops here without a message of its own.
                    If CHK_AsciiPntImport_IsCSV.Checked Then
                        p_FieldOrder = AsciiPnt.getFieldOrder(Me)

                        bReadOK = (Not p_FieldOrder Is Nothing)
                    End If

                    If bReadOK Then
                        ' Declared outside the Try so that the Catch can report the index (counted
                        ' from 0) of the line being parsed when the error occurred.
                        Dim iLine As Integer = 0
                        Try
                            TORTERIOAcConn.AcSetFocus()

                            TORTERIOAcConn.AcSendMessage(vbCr & "Einlesen Start ....", False, False, True)

                            Dim sAllFileContent As String = ""

                            If pFilteredImport Then
                                sAllFileContent = pFilteredFileContent
                            Else
                                sAllFileContent = My.Computer.FileSystem.ReadAllText(TXT_AsciiFile_Name.Text)
                            End If

                            ' Splits on LF and strips CR from each line, so both LF and CRLF files
                            ' parse.
                            Dim sAllFileContentLines() As String = Split(sAllFileContent, vbLf)

                            For iLine = 0 To sAllFileContentLines.GetUpperBound(0)
                                Dim sLine As String = sAllFileContentLines(iLine).Replace(vbCr, "")
                                If sLine.Trim.Length > 0 Then
                                    Dim oPnt As AsciiPnt = Nothing

                                    If CHK_AsciiPntImport_IsCSV.Checked Then
                                        oPnt = New AsciiPnt(Me, sLine, p_FieldOrder)
                                    Else
                                        oPnt = New AsciiPnt(Me, sLine)
                                    End If

                                    ' Lines whose point reports IsOK False are dropped without a
                                    ' message. The count shown next covers only the accepted
                                    ' points.
                                    If oPnt.IsOK Then
                                        oPntColl.Add(oPnt)
                                    End If
                                End If
                            Next

                            TORTERIOAcConn.AcSendMessage(vbCr & "Eingelesen gesamt: " & oPntColl.Count.ToString, True, False, True)

                            If oPntColl.Count > 0 Then
                                Dim bLocked As Boolean = False
                                Dim DDoc As Bricscad.ApplicationServices.DocumentLock = Nothing
                                Dim DTrans As Teigha.DatabaseServices.Transaction = Nothing

                                Try
                                    ' Every block is inserted under one document lock and one
                                    ' transaction, and both are disposed in Finally. An exception
                                    ' before Commit means the transaction is disposed uncommitted,
                                    ' so no block from this run stays in the drawing.
                                    DDoc = oAcDoc.LockDocument
                                    DTrans = oAcDoc.Database.TransactionManager.StartTransaction


                                    Dim sCurrentLayer As String = CType(AcadVersionSpecific.getAcadDocCOM(oAcDoc, False), BricscadApp.AcadDocument).ActiveLayer.Name
                                    Dim oDB As Teigha.DatabaseServices.Database
                                    Dim DWGModelSpace As Teigha.DatabaseServices.BlockTableRecord
                                    oDB = oAcDoc.Database
                                    DWGModelSpace = TORTERIOAcTools.getModelSpace(DTrans, oDB, OpenMode.ForWrite)

                                    For Each asPnt As AsciiPnt In oPntColl
                                        ' Only a return value of 1 counts as success. Every other
                                        ' value adds one error message for that point, and the
                                        ' loop carries on with the next point.
                                        Select Case asPnt.AddPntToDWG(DTrans, oAcDoc, DWGModelSpace, iDefineNameAsCodeListIndex, COMB_AsciiImport_LayerFieldName.Text, oCurrentCodingDctn)
                                            Case 1
                                                If iCountHMapPntsCreated = 0 Then
                                                    ' The first successful point starts the box with
                                                    ' zero size at its own position. Later points widen
                                                    ' it.
                                                    oExtents = New Extents3d(asPnt.getAsPnt3D, asPnt.getAsPnt3D)
                                                    bExtentsInitialized = True
                                                Else
                                                    oExtents.AddPoint(asPnt.getAsPnt3D)
                                                End If

                                                iCountHMapPntsCreated += 1
                                                ' Progress is reported every 1000 blocks. The text
                                                ' is padded with 80 spaces and cut to 78 characters,
                                                ' so after vbCr it fully overwrites a longer earlier
                                                ' message. For example, "Erzeugt: 2000" becomes 78
                                                ' characters.
                                                If iCountHMapPntsCreated Mod 1000 = 0 Then
                                                    TORTERIOAcConn.AcSendMessage(vbCr & Strings.Left("Erzeugt: " & iCountHMapPntsCreated.ToString & Space(80), 78), False, False, True)
                                                End If
                                            Case Else
                                                TORTERIOMessaging.MessageAdd("Fehler bei Einfügen von Punkt", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Import_Click")
                                        End Select
                                    Next

                                    TORTERIOAcConn.AcSendMessage(vbCr & "Erzeugt: " & iCountHMapPntsCreated.ToString & ", Start Regenerierung", True, False, True)

                                    If Not DTrans Is Nothing Then
                                        ' Commits once, after the loop, so the blocks appear all
                                        ' together or not at all.
                                        DTrans.Commit()
                                    End If

                                Catch myEx As Exception
                                    TORTERIOMessaging.MessageAdd("Fehler beim Erzeugen der HMap-Blöcke", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Import_Click")
                                Finally
                                    If Not DTrans Is Nothing Then
                                        DTrans.Dispose()
                                        DTrans = Nothing
                                    End If
                                    If Not DDoc Is Nothing Then
                                        DDoc.Dispose()
                                        DDoc = Nothing
                                    End If
                                End Try
                            End If
                        Catch myEx As Exception
                            ' This outer handler covers reading and parsing the file. A failure
                            ' inside the block-creation Try is caught there and does not reach
                            ' this handler.
                            TORTERIOMessaging.MessageAdd("Fehler beim Einlesen der Datei '" & TXT_AsciiFile_Name.Text & "', Zeile: " & iLine.ToString, "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Import_Click")
                        End Try
                    End If
                Else
                    TORTERIOMessaging.MessageAdd("Definition für Layer ungültig.", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Import_Click")
                End If
            Else
                TORTERIOMessaging.MessageAdd("Vorgabesymbolname nicht angegeben", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Import_Click")
            End If
        Else
            TORTERIOMessaging.MessageAdd("Datei nicht vorhanden '" & TXT_AsciiFile_Name.Text & "'", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Import_Click")
        End If

        If bExtentsInitialized Then
            ' Zooms to the box of the inserted blocks, then scales by 0.8 relative to it, so the
            ' blocks sit inside the view with a margin.
            CType(Bricscad.ApplicationServices.Application.AcadApplication, BricscadApp.AcadApplication).ZoomWindow(oExtents.MinPoint.ToArray, oExtents.MaxPoint.ToArray)
            CType(Bricscad.ApplicationServices.Application.AcadApplication, BricscadApp.AcadApplication).ZoomScaled(0.8, BricscadDb.AcZoomScaleType.acZoomScaledRelative)
        End If

        oAcDoc.Editor.UpdateScreen()

        TORTERIOAcConn.AcSendMessage(vbCr & iCountHMapPntsCreated.ToString & " Blöcke erstellt", True, False, True)
        TORTERIOAcConn.AcSendCommandPrompt()

        ' The filtered state is cleared on every path through the method, so the next import reads
        ' from the file again unless it is set anew.
        pFilteredFileContent = ""
        pFilteredImport = False

        If TORTERIOMessaging.MessagesLastID > iMsgLastId Then
            TORTERIOMessaging.MessagesShow(iMsgLastId)
        End If
    End Sub

    ''' <summary>
    ''' Asks the user to select point blocks and writes one line per block into the file named in
    ''' the text box, asking before it overwrites an existing file.
    ''' </summary>
    Public Sub AsciiFileExport()
        Dim iMsgLastId As Long

        iMsgLastId = TORTERIOMessaging.MessagesLastID

        Dim iCountHMapPntsExported As Integer = 0

        Dim oAcDoc As Bricscad.ApplicationServices.Document
        oAcDoc = AcadDocHandler.AcadDoc

        If TXT_AsciiFile_Name.Text.Trim.Length > 0 Then
            Dim bDoExport As Boolean = True

            If My.Computer.FileSystem.FileExists(TXT_AsciiFile_Name.Text.Trim) Then
                ' Answering No ends the export without adding any message.
                bDoExport = (MsgBox("Datei '" & TXT_AsciiFile_Name.Text.Trim & "' überschreiben?", vbYesNo) = vbYes)
            End If

            If bDoExport Then
                ' Only blocks whose names are in HMapSymbols.BlockNames_ASCIIOUT can be selected;
                ' the last argument is the prompt shown to the user.
                Dim oCurrentSymbSel As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(oAcDoc.Editor, HMapSymbols.BlockNames_ASCIIOUT, Nothing, True, True, vbCr & "Punkte zum Exportieren wählen: ")

                If (Not oCurrentSymbSel Is Nothing) AndAlso (oCurrentSymbSel.GetObjectIds.Length > 0) Then
                    Dim DDoc As Bricscad.ApplicationServices.DocumentLock = Nothing
                    Dim DTrans As Teigha.DatabaseServices.Transaction = Nothing

                    Try
                        DDoc = oAcDoc.LockDocument
                        DTrans = oAcDoc.Database.TransactionManager.StartTransaction

                        Dim sAllFileContent As String = ""
                        ' The maximum line length is fetched once and passed to the line builder
                        ' for each block.
                        Dim iMaxLineLength As Integer = getMaxLineLength()

                        For Each oSelObj As Bricscad.EditorInput.SelectedObject In oCurrentSymbSel
                            Dim objAcadSymb As HMapBlock = New HMapBlock(oSelObj.ObjectId)

                            ' A block whose cached data cannot be loaded through this transaction
                            ' is skipped and not counted.
                            If (Not objAcadSymb Is Nothing) AndAlso (objAcadSymb.getCacheData(DTrans)) Then
                                Dim sPntFileLine As String = AsciiPnt.getPntFileLine(Me, DTrans, objAcadSymb, iMaxLineLength)

                                ' Empty or whitespace-only results are neither written nor
                                ' counted.
                                If sPntFileLine.Trim.Length > 0 Then
                                    sAllFileContent &= sPntFileLine & vbCrLf
                                    iCountHMapPntsExported += 1
                                End If
                            End If
                        Next

                        ' When no line was built, no file is written. An existing file then stays
                        ' as it was, even after the overwrite question was answered Yes.
                        If sAllFileContent.Trim.Length > 0 Then
                            ' ASCII encoding writes any character outside 7-bit ASCII as "?".
                            My.Computer.FileSystem.WriteAllText(TXT_AsciiFile_Name.Text, sAllFileContent, False, System.Text.Encoding.ASCII)
                        End If
                    Catch myEx As Exception
                        TORTERIOMessaging.MessageAdd("Fehler bei Punktexport", "TORTERIO.HMap.UC_HMapAsciiInOut.AsciiFileExport", myEx)
                    Finally
                        ' The transaction is used only to read block data and is disposed without
                        ' Commit.
                        If Not DTrans Is Nothing Then
                            DTrans.Dispose()
                            DTrans = Nothing
                        End If
                        If Not DDoc Is Nothing Then
                            DDoc.Dispose()
                            DDoc = Nothing
                        End If
                    End Try
                Else
                    TORTERIOMessaging.MessageAdd("Keine Punkte für Export verfügbar", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Export_Click")
                End If

                ' Printed after any selection, including an empty one, in which case the count is
                ' 0.
                TORTERIOAcConn.AcSendMessage(vbCr & iCountHMapPntsExported.ToString & " Blöcke exportiert", True, False, True)
                TORTERIOAcConn.AcSendCommandPrompt()
            Else
                '--- Ohne Ausgabe rausspringen
            End If
        Else
            TORTERIOMessaging.MessageAdd("Kein Dateiname für Export angegeben", "TORTERIO.UC_HMapAsciiInOut.CMD_AsciiFile_Export_Click")
        End If

        If TORTERIOMessaging.MessagesLastID > iMsgLastId Then
            TORTERIOMessaging.MessagesShow(iMsgLastId)
        End If
    End Sub


End Class
