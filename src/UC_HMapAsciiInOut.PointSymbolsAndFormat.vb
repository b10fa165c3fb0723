' Converts the POINT entities a user selects in the drawing into blocks, and supports the ASCII
' point import by loading column layouts, filtering keystrokes and starting a filtered import.
' AcadPointToHMapSymbol reads the points in one read-only transaction, wraps each in an AsciiPnt,
' then writes them all in a second, locked transaction and zooms to the result. Selecting a format
' fills the column-position boxes from a pipe-separated config record. AsciiPnt's line constructor
' reads those same boxes (separators, decimal signs, multipliers) through the control reference it
' receives, so the format must be loaded before lines are parsed. Errors go to TORTERIOMessaging,
' and only messages added during a run are shown at its end.
Option Explicit On

Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

#Region "Ascii-Input/Output"

    ''' <summary>
    ''' Validates the default symbol name and the layer-source choice, asks for a selection of POINT
    ''' entities, creates one block per valid point, and reports the count. Each point whose
    ''' AddPntToDWG returns 1 counts as created and widens the zoom extents; any other result only
    ''' logs a message and the loop goes on.
    ''' </summary>
    Public Sub AcadPointToHMapSymbol()
        ' Marks the current end of the message log so that the check at the bottom shows only
        ' messages raised by this run.
        Dim i As Long = TORTERIOMessaging.MessagesLastID
        Dim iCnt As Integer = 0
        Dim pts As New Collection

        Dim ActDoc As Document = AcadDocHandler.AcadDoc

        Dim iLayerUseType As Integer
        Dim bIsOK As Boolean = False

        'Check Symbolangabe
        If My.Settings.AppForm_AsciiInOut_DefaultSymbolName.Length = 0 Then
            TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd("Vorgabesymbolname nicht angegeben", "TORTERIO.UC_HMapAsciiInOut.CMD_AcadPointToHMapSymbol_Click")
        Else
            'Check Layerangabe
            bIsOK = False
            ' Layer source is matched against the combo items in order: item 0 gives type 0, item
            ' 1 gives type 1 only if a default layer name is entered, item 2 gives type 2. For
            ' example, item 1 with an empty name fails its check and falls through to the item 2
            ' comparison, which also fails, so "Definition für Layer ungültig" is reported.
            iLayerUseType = -1
            If Not bIsOK Then
                bIsOK = (Me.COMB_LayerSourceToUseForImport.Text = Me.COMB_LayerSourceToUseForImport.Items(0).ToString)
                iLayerUseType = 0
            End If
            If Not bIsOK Then
                bIsOK = (Me.COMB_LayerSourceToUseForImport.Text = Me.COMB_LayerSourceToUseForImport.Items(1).ToString) AndAlso (Me.TXT_AsciiImport_DefaultLayerName.Text.Trim.Length > 0)
                iLayerUseType = 1
            End If
            If Not bIsOK Then
                bIsOK = (Me.COMB_LayerSourceToUseForImport.Text = Me.COMB_LayerSourceToUseForImport.Items(2).ToString)
                iLayerUseType = 2
            End If

            If bIsOK Then
                'ok
                TORTERIOAcConn.AcSetFocus()
                TORTERIOAcConn.AcSendMessage(vbCr & "Konvertierung Start ....")

                Dim ActDL As DocumentLock = Nothing
                Dim trans As Transaction = Nothing
                Dim extclc As Extents3d
                Dim extIsSet As Boolean = False

                Try
                    Dim ed As Editor = ActDoc.Editor
                    ' The selection is restricted to POINT entities, so the cast to DBPoint below
                    ' does not meet other entity types.
                    Dim ss As Bricscad.EditorInput.SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(ed, "POINT", "*", True, True, vbCr & "Punkte zum Konvertieren wählen: ")
                    If Not ss Is Nothing AndAlso ss.GetObjectIds.Length > 0 Then
                        ' This first transaction only reads the points and runs without a document
                        ' lock; it is disposed without a commit once the points are copied into
                        ' AsciiPnt objects.
                        trans = ActDoc.Database.TransactionManager.StartTransaction

                        'Zuerst die Punkte auflesen
                        For Each oid As Teigha.DatabaseServices.ObjectId In ss.GetObjectIds
                            If oid.IsValid AndAlso Not oid.IsErased Then
                                Dim dbAcPnt As Teigha.DatabaseServices.DBPoint = CType(trans.GetObject(oid, OpenMode.ForRead), Teigha.DatabaseServices.DBPoint)
                                ' Only points whose AsciiPnt reports IsOK are kept, so an unusable
                                ' point is dropped silently before any write starts.
                                Dim PP As New AsciiPnt(Me, dbAcPnt)
                                If PP.IsOK Then
                                    pts.Add(PP)
                                End If
                            End If
                        Next
                        trans.Dispose()
                        trans = Nothing

                        If pts.Count > 0 Then
                            'Now get all node symbols
                            Dim bFilterFlgsInRegenerating As Boolean = False
                            Try
                                ' Writing to model space needs the document lock and a fresh
                                ' transaction; both are released in the Finally block whatever
                                ' happens.
                                ActDL = ActDoc.LockDocument
                                trans = ActDoc.Database.TransactionManager.StartTransaction
                                Dim ActLayerName As String = CType(AcadVersionSpecific.getAcadDocCOM(ActDoc, False), BricscadApp.IAcadDocument).ActiveLayer.Name
                                Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(trans, ActDoc.Database, OpenMode.ForWrite)
                                For Each P As AsciiPnt In pts
                                    ' The layer type chosen above and the layer field name from
                                    ' the combo box are passed through for every point.
                                    If P.AddPntToDWG(trans, ActDoc, ms, iLayerUseType, Me.COMB_AsciiImport_LayerFieldName.Text) = 1 Then
                                        If iCnt = 0 Then
                                            ' Extents3d has no usable starting value, so the first
                                            ' created point sets both corners and later points
                                            ' only extend the box; extIsSet records that at least
                                            ' one point was created.
                                            extclc = New Extents3d(P.getAsPnt3D, P.getAsPnt3D)
                                            extIsSet = True
                                        Else
                                            extclc.AddPoint(P.getAsPnt3D)
                                        End If
                                        iCnt += 1
                                        ' Progress is printed every 1000 blocks. The text is
                                        ' padded with 80 spaces and cut to 78 characters, so
                                        ' "Erzeugt: 2000" overwrites the previous progress line
                                        ' completely after the leading carriage return.
                                        If iCnt Mod 1000 = 0 Then
                                            TORTERIOAcConn.AcSendMessage(vbCr & Microsoft.VisualBasic.Left("Erzeugt: " & iCnt.ToString & Space(80), 78), False)
                                        End If
                                    Else
                                        TORTERIOMessaging.MessageAdd("Fehler bei Einfügen von Punkt", "TORTERIO.UC_HMapAsciiInOut.CMD_AcadPointToHMapSymbol_Click")
                                    End If
                                Next
                                TORTERIOAcConn.AcSendMessage(vbCr & "Erzeugt: " & iCnt.ToString & ", Start Regenerierung", True, False, True)

                                If Not trans Is Nothing Then
                                    ' The commit comes only after the loop, so an exception inside
                                    ' the loop skips it and the Finally block disposes the
                                    ' transaction, discarding the whole batch while the zoom below
                                    ' still uses the extents gathered so far.
                                    trans.Commit()
                                End If

                            Catch ex As System.Exception
                                TORTERIOMessaging.MessageAdd("Fehler beim Erzeugen der HMap-Blöcke", "TORTERIO.UC_HMapAsciiInOut.CMD_AcadPointToHMapSymbol_Click", ex)
                            End Try
                        End If

                    Else
                        'Keine Selektion
                        TORTERIOAcConn.AcSendMessage(vbCr & "Keine Punkte selektiert, Abbruch.", True, False, True)
                    End If
                Catch ex As System.Exception
                    TORTERIOMessaging.MessageAdd("Fehler beim Konvertieren der Punkte, Abbruch.", "TORTERIO.UC_HMapAsciiInOut.CMD_AcadPointToHMapSymbol_Click", ex)
                Finally
                    If Not trans Is Nothing Then
                        trans.Dispose()
                        trans = Nothing
                    End If
                    If Not ActDL Is Nothing Then
                        ActDL.Dispose()
                        ActDL = Nothing
                    End If
                End Try

                ' The zoom runs after the lock and transaction are released: first to the box
                ' around all created blocks, then scaled by 0.8 relative to that view, which
                ' leaves a margin around them.
                If extIsSet Then
                    CType(Bricscad.ApplicationServices.Application.AcadApplication, BricscadApp.AcadApplication).ZoomWindow(extclc.MinPoint.ToArray, extclc.MaxPoint.ToArray)
                    CType(Bricscad.ApplicationServices.Application.AcadApplication, BricscadApp.AcadApplication).ZoomScaled(0.8, BricscadDb.AcZoomScaleType.acZoomScaledRelative)
                End If

                Dim ed1 As Editor = ActDoc.Editor
                ed1.UpdateScreen()

                TORTERIOAcConn.AcSendMessage(vbCr & iCnt.ToString & " Blöcke erstellt", True, False, True)
                TORTERIOAcConn.AcSendCommandPrompt()

            Else
                TORTERIOMessaging.MessageAdd("Definition für Layer ungültig.", "TORTERIO.UC_HMapAsciiInOut.CMD_AcadPointToHMapSymbol_Click")
            End If

        End If

        ' Shows, starting after the remembered ID, every message logged during the conversion,
        ' including the per-point insert failures.
        If TORTERIOMessaging.MessagesLastID > i Then TORTERIOMessaging.MessagesShow(i)

    End Sub

    ''' <summary>
    ''' The dialog is prefilled with the current file name, and the text box changes only when the
    ''' dialog returns a non-empty FileName.
    ''' </summary>
    Private Sub CMD_AsciiFile_Select_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_AsciiFile_Select.Click
        If Not Me.TXT_AsciiFile_Name.Text Is Nothing AndAlso Me.TXT_AsciiFile_Name.Text.Length > 0 Then Me.FDLG_AsciiFile_Select.FileName = Me.TXT_AsciiFile_Name.Text
        Me.FDLG_AsciiFile_Select.ShowDialog()
        If Me.FDLG_AsciiFile_Select.FileName <> "" Then
            Me.TXT_AsciiFile_Name.Text = Me.FDLG_AsciiFile_Select.FileName
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen format name in the settings, resets every column and option box to its
    ''' default, then copies the matching config record into the boxes. Because the reset comes
    ''' first, fields missing from a short record, or a failed file read caught below, leave the
    ''' defaults in place.
    ''' </summary>
    Private Sub COMB_AsciiInOut_FileFormat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMB_AsciiInOut_FileFormat.SelectedIndexChanged
        Try
            My.Settings.AppForm_AsciiFormatName = Me.COMB_AsciiInOut_FileFormat.Text

            'Werte zurücksetzen, falls nicht in Datei vorhanden
            Me.TXT_PNrFrom.Text = "0"
            Me.TXT_PNrTo.Text = "0"
            Me.TXT_XFrom.Text = "0"
            Me.TXT_XTo.Text = "0"
            Me.TXT_YFrom.Text = "0"
            Me.TXT_YTo.Text = "0"
            Me.TXT_ZFrom.Text = "0"
            Me.TXT_ZTo.Text = "0"
            Me.TXT_DescFrom.Text = "0"
            Me.TXT_DescTo.Text = "0"
            Me.TXT_CodeFrom.Text = "0"
            Me.TXT_CodeTo.Text = "0"
            Me.TXT_AsciiInOut_DecSepX.Text = "."
            Me.TXT_AsciiInOut_DecSepY.Text = "."
            Me.TXT_AsciiInOut_DecSepZ.Text = "."

            Me.TXT_KGNrFrom.Text = "0"
            Me.TXT_KGNrTo.Text = "0"
            Me.TXT_VHWFrom.Text = "0"
            Me.TXT_VHWTo.Text = "0"
            Me.TXT_LCodeFrom.Text = "0"
            Me.TXT_LCodeTo.Text = "0"
            Me.TXT_IndFrom.Text = "0"
            Me.TXT_IndTo.Text = "0"
            Me.TXT_AsciiInOut_MultiplikatorX.Text = "1.0"
            Me.TXT_AsciiInOut_MultiplikatorY.Text = "1.0"
            Me.TXT_AsciiInOut_MultiplikatorZ.Text = "1.0"
            Me.TXT_AsciiInOut_RemovableLeadingChars.Text = ""

            Me.TXT_AsciiPntLayerNameFrom.Text = "0"
            Me.TXT_AsciiPntLayerNameTo.Text = "0"

            Me.CHK_AsciiPntImport_IsCSV.Checked = False
            Me.TXT_AsciiPntImport_CsvSeparator.Text = ";"

            Me.TXT_AsciiPntDatumFrom.Text = "0"
            Me.TXT_AsciiPntDatumTo.Text = "0"

            ' Records are separated by CRLF. Empty lines and lines starting with "#" or "'" are
            ' skipped, and the first record whose text before the first "|" equals the format name
            ' is used.
            Dim FileContent = My.Computer.FileSystem.ReadAllText(pFormatConfFile)
            Dim lines() As String = Split(FileContent, vbCrLf)
            Dim linecount As Integer = -1
            For iRec As Integer = 0 To lines.GetUpperBound(0)
                If lines(iRec).Length > 0 AndAlso Not lines(iRec).StartsWith("#") AndAlso Not lines(iRec).StartsWith("'") Then
                    Dim FormatName As String = TORTERIOString.TORTERIO_StringPart(lines(iRec), 0, "|")
                    If FormatName = Me.COMB_AsciiInOut_FileFormat.Text Then
                        linecount = iRec
                        Exit For
                    End If
                End If
            Next
            If linecount >= 0 Then
                ''erster record gefunden, datei einlesen
                Dim rec As String() = lines(linecount).Split(CChar("|"))
                ' Field 0 is the format name. Fields 1 to 33 map by position onto the boxes, and
                ' any further fields are ignored. For example "FMT|1|10|11|22|23|34" sets point
                ' number 1 to 10, X 11 to 22 and Y 23 to 34, and the rest keep their defaults.
                For iRec As Integer = 1 To rec.GetUpperBound(0)
                    Select Case iRec
                        Case 1
                            Me.TXT_PNrFrom.Text = rec(iRec).Trim
                        Case 2
                            Me.TXT_PNrTo.Text = rec(iRec).Trim
                        Case 3
                            Me.TXT_XFrom.Text = rec(iRec).Trim
                        Case 4
                            Me.TXT_XTo.Text = rec(iRec).Trim
                        Case 5
                            Me.TXT_YFrom.Text = rec(iRec).Trim
                        Case 6
                            Me.TXT_YTo.Text = rec(iRec).Trim
                        Case 7
                            Me.TXT_ZFrom.Text = rec(iRec).Trim
                        Case 8
                            Me.TXT_ZTo.Text = rec(iRec).Trim
                        Case 9
                            Me.TXT_DescFrom.Text = rec(iRec).Trim
                        Case 10
                            Me.TXT_DescTo.Text = rec(iRec).Trim
                        Case 11
                            Me.TXT_CodeFrom.Text = rec(iRec).Trim
                        Case 12
                            Me.TXT_CodeTo.Text = rec(iRec).Trim
                        Case 13
                            Me.TXT_AsciiInOut_DecSepX.Text = rec(iRec).Trim
                        Case 14
                            Me.TXT_AsciiInOut_DecSepY.Text = rec(iRec).Trim
                        Case 15
                            Me.TXT_AsciiInOut_DecSepZ.Text = rec(iRec).Trim

                        Case 16
                            Me.TXT_KGNrFrom.Text = rec(iRec).Trim
                        Case 17
                            Me.TXT_KGNrTo.Text = rec(iRec).Trim
                        Case 18
                            Me.TXT_VHWFrom.Text = rec(iRec).Trim
                        Case 19
                            Me.TXT_VHWTo.Text = rec(iRec).Trim
                        Case 20
                            Me.TXT_LCodeFrom.Text = rec(iRec).Trim
                        Case 21
                            Me.TXT_LCodeTo.Text = rec(iRec).Trim
                        Case 22
                            Me.TXT_IndFrom.Text = rec(iRec).Trim
                        Case 23
                            Me.TXT_IndTo.Text = rec(iRec).Trim

                        Case 24
                            Me.TXT_AsciiInOut_MultiplikatorX.Text = rec(iRec).Trim
                        Case 25
                            Me.TXT_AsciiInOut_MultiplikatorY.Text = rec(iRec).Trim
                        Case 26
                            Me.TXT_AsciiInOut_MultiplikatorZ.Text = rec(iRec).Trim
                        Case 27
                            Me.TXT_AsciiInOut_RemovableLeadingChars.Text = rec(iRec).Trim

                        Case 28
                            Me.TXT_AsciiPntLayerNameFrom.Text = rec(iRec).Trim
                        Case 29
                            Me.TXT_AsciiPntLayerNameTo.Text = rec(iRec).Trim
                        Case 30
                            ' Any value starting with "Y" or "y" turns CSV mode on; everything
                            ' else, including an empty field, turns it off.
                            Me.CHK_AsciiPntImport_IsCSV.Checked = rec(iRec).Trim.ToUpper.StartsWith("Y")
                        Case 31
                            ' An empty separator field keeps the default ";"; a space or tab
                            ' is kept as it is.
                            If rec(iRec).Length > 0 Then
                                Me.TXT_AsciiPntImport_CsvSeparator.Text = If(rec(iRec).Trim.Length > 0, rec(iRec).Trim, rec(iRec))
                            End If

                        Case 32
                            Me.TXT_AsciiPntDatumFrom.Text = rec(iRec).Trim
                        Case 33
                            Me.TXT_AsciiPntDatumTo.Text = rec(iRec).Trim

                        Case Else
                    End Select
                Next

            Else
            End If

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lets through digits, the minus sign and backspace (Chr(8)); setting KeyChar to Chr(0)
    ''' swallows any other key, so these boxes only receive whole numbers.
    ''' </summary>
    Private Sub TXT_NumberOnly_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_AsciiInOut_DecPlacesHeight.KeyPress, TXT_AsciiInOut_DecPlacesCoordiantes.KeyPress
        If ("-0123456789" & Microsoft.VisualBasic.Chr(8)).IndexOf(e.KeyChar) < 0 Then
            e.KeyChar = Microsoft.VisualBasic.Chr(0)
        End If
    End Sub

    ''' <summary>
    ''' Same filter without the minus sign, for column positions and the other integer boxes that
    ''' cannot be negative.
    ''' </summary>
    Private Sub TXT_PositivNumberOnly_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_PNrTo.KeyPress, TXT_PNrFrom.KeyPress, TXT_LCodeTo.KeyPress, TXT_LCodeFrom.KeyPress, TXT_IndTo.KeyPress, TXT_IndFrom.KeyPress, TXT_VHWTo.KeyPress, TXT_VHWFrom.KeyPress, TXT_KGNrTo.KeyPress, TXT_KGNrFrom.KeyPress, TXT_CodeTo.KeyPress, TXT_CodeFrom.KeyPress, TXT_DescTo.KeyPress, TXT_DescFrom.KeyPress, TXT_ZTo.KeyPress, TXT_ZFrom.KeyPress, TXT_YTo.KeyPress, TXT_YFrom.KeyPress, TXT_XTo.KeyPress, TXT_XFrom.KeyPress, TXT_AsciiPntLayerNameFrom.KeyPress, TXT_AsciiPntLayerNameTo.KeyPress, TXT_AsciiPntDatumTo.KeyPress, TXT_AsciiPntDatumFrom.KeyPress
        If ("0123456789" & Microsoft.VisualBasic.Chr(8)).IndexOf(e.KeyChar) < 0 Then
            e.KeyChar = Microsoft.VisualBasic.Chr(0)
        End If
    End Sub

    ''' <summary>
    ''' Lets through digits, minus, point and backspace for the coordinate multipliers. The box text
    ''' is stored with "." so that the Val calls in AsciiPnt can read it.
    ''' </summary>
    Private Sub TXT_DoubleInput_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TXT_AsciiInOut_MultiplikatorZ.KeyPress, TXT_AsciiInOut_MultiplikatorY.KeyPress, TXT_AsciiInOut_MultiplikatorX.KeyPress
        If ("-0123456789." & Microsoft.VisualBasic.Chr(8)).IndexOf(e.KeyChar) < 0 Then
            e.KeyChar = Microsoft.VisualBasic.Chr(0)
        Else
            If (e.KeyChar = "." OrElse e.KeyChar = ",") Then
                ' Commas in the existing text are counted as points here, so a point is refused
                ' once either separator is already present, keeping at most one decimal sign.
                If (CType(sender, TextBox).Text.Replace(",", ".").IndexOf(".") >= 0) Then
                    'Prevent 2 decimal points
                    e.KeyChar = Microsoft.VisualBasic.Chr(0) 'Don't Allow second "."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the largest end-column value among the point number, coordinate, description, code,
    ''' KGNr, VHW, LineCode, indicator and layer-name fields, starting from -1. For example, PNrTo
    ''' 10, XTo 22 and ZTo 40 with all others 0 give 40; with every box at "0" the result is 0.
    ''' </summary>
    Private Function getMaxLineLength() As Integer
        Dim iRet As Integer = -1
        If Val(Me.TXT_PNrTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_PNrTo.Text))
        If Val(Me.TXT_XTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_XTo.Text))
        If Val(Me.TXT_YTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_YTo.Text))
        If Val(Me.TXT_ZTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_ZTo.Text))
        If Val(Me.TXT_DescTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_DescTo.Text))
        If Val(Me.TXT_CodeTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_CodeTo.Text))
        If Val(Me.TXT_KGNrTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_KGNrTo.Text))
        If Val(Me.TXT_VHWTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_VHWTo.Text))
        If Val(Me.TXT_LCodeTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_LCodeTo.Text))
        If Val(Me.TXT_IndTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_IndTo.Text))
        If Val(Me.TXT_AsciiPntLayerNameTo.Text) > iRet Then iRet = CInt(Val(Me.TXT_AsciiPntLayerNameTo.Text))
        getMaxLineLength = iRet
    End Function

    ''' <summary>
    ''' Opens the point selection form on the current ASCII file. Only if Init succeeds and the user
    ''' confirms are the filter flag and filtered content stored on the control, and they are set
    ''' before the AsciiFileImport command is started.
    ''' </summary>
    Private Sub CMD_Filter_Click(sender As Object, e As EventArgs) Handles CMD_Filter.Click
        Dim i As Long = TORTERIOMessaging.MessagesLastID

        Dim FromMain As F_AsciiImport_PntSelect = New F_AsciiImport_PntSelect
        If FromMain.Init(Me.TXT_AsciiFile_Name.Text) Then
            FromMain.ShowDialog()
            If FromMain.pressedOK Then
                Me.pFilteredImport = True
                Me.pFilteredFileContent = FromMain.FilteredFileContent
                AppGlobal.HMapCommandStartFromInternal("AsciiFileImport")
            End If
        End If
        If FromMain IsNot Nothing Then FromMain = Nothing

        If TORTERIOMessaging.MessagesLastID > i Then TORTERIOMessaging.MessagesShow(i)
    End Sub

#End Region

    Partial Friend Class AsciiPnt
        Public Shared KnownCodes() As String = {"PNR", "CODE", "DESC", "KGNR", "DKM_VHW", "DKM_IND", "LCODE"}
        ''' <summary>
        ''' Column names that a FieldOrder value must match exactly, after trimming, to fill a
        ''' property in the line constructor; only the first twelve entries appear in its Select
        ''' Case.
        ''' </summary>
        Public Shared FieldNames() As String = {"Punktnummer", "Rechtswert", "Hochwert", "Hoehe", "Beschreibung", "Code", "KGNr", "VHW", "Indikator", "LineCode", "Layername", "Datum",
                                                 "", "", "", "", "", ""}
        Private pPNr As String = ""
        Private pX As Double = 0
        Private pY As Double = 0
        Private pZ As Double = 0
        Private pDesc As String = ""
        Private pCode As String = ""
        Private pKGNr As String = ""
        Private pVHW As String = ""
        Private pLCode As String = ""
        Private pInd As String = ""
        Private pLayer As String = ""
        Private pDatum As String = ""
        ''' <summary>
        ''' Becomes True only when a line is parsed all the way through without an exception.
        ''' </summary>
        Private pIsOK As Boolean = False


        ''' <summary>
        ''' Splits one ASCII line with the control's separator and fills the properties named in
        ''' FieldOrder. Each entry's key is a 1-based column number and its value is a FieldNames
        ''' entry. Empty lines and lines starting with "#" or "'" yield IsOK False. The CSV checkbox
        ''' is not read here; the separator box is always used.
        ''' </summary>
        Friend Sub New(ByRef UC As UC_HMapAsciiInOut, ByVal AsciiLine As String, ByRef FieldOrder As SortedList(Of Integer, String))
            Try
                If (Not AsciiLine Is Nothing) AndAlso AsciiLine.Length > 0 AndAlso Not AsciiLine.StartsWith("#") AndAlso Not AsciiLine.StartsWith("'") Then
                    ' The separator is trimmed, unless it consists only of whitespace such as a
                    ' space or tab, in which case it is used as entered.
                    Dim sep As String = UC.TXT_AsciiPntImport_CsvSeparator.Text
                    If sep.Trim.Length > 0 Then sep = sep.Trim
                    Dim fields() As String = Split(AsciiLine, sep)
                    Dim iRec As Integer = 0
                    For Each fldorde As KeyValuePair(Of Integer, String) In FieldOrder

                        Dim pvalue As String = fldorde.Value.Trim
                        Dim pvalueindex As Integer = fldorde.Key
                        ' Key 1 reads fields(0). A key larger than the number of split fields
                        ' throws an index exception, which the Catch turns into IsOK False, so a
                        ' short line rejects the whole point.
                        Dim feldwert As String = fields(pvalueindex - 1).Trim 'if target colums are 1-x, but source array is 0-n
                        ' Names that match no FieldNames entry are ignored, so the point still
                        ' counts as OK with those columns unused.
                        Select Case pvalue
                            Case FieldNames(0) ' "Punktnummer"
                                pPNr = feldwert
                            Case FieldNames(1) 'Rechtswert
                                ' Val reads only "." as a decimal sign and stops at the first
                                ' character it cannot use, so the format's decimal separator is
                                ' replaced first. For example "100,5" with a "," separator becomes
                                ' "100.5" and gives 100.5.
                                pX = Val(Replace(feldwert, UC.TXT_AsciiInOut_DecSepX.Text.Trim, "."))
                                ' The multiplier box is read with commas turned into points and is
                                ' applied only when it differs from 1.0. For example, a multiplier
                                ' of 0.001 turns 123456 into 123.456.
                                If Val(UC.TXT_AsciiInOut_MultiplikatorX.Text.Replace(",", ".")) <> 1.0 Then pX *= Val(UC.TXT_AsciiInOut_MultiplikatorX.Text.Replace(",", "."))
                            Case FieldNames(2) ' "Hochwert"
                                ' Y uses its own decimal separator and multiplier boxes, handled
                                ' the same way as X.
                                pY = Val(Replace(feldwert, UC.TXT_AsciiInOut_DecSepY.Text.Trim, "."))
                                If Val(UC.TXT_AsciiInOut_MultiplikatorY.Text.Replace(",", ".")) <> 1.0 Then pY *= Val(UC.TXT_AsciiInOut_MultiplikatorY.Text.Replace(",", "."))
                            Case FieldNames(3) ' "Hoehe"
                                ' Z follows the same rule with its own decimal separator and
                                ' multiplier boxes.
                                pZ = Val(Replace(feldwert, UC.TXT_AsciiInOut_DecSepZ.Text.Trim, "."))
                                If Val(UC.TXT_AsciiInOut_MultiplikatorZ.Text.Replace(",", ".")) <> 1.0 Then pZ *= Val(UC.TXT_AsciiInOut_MultiplikatorZ.Text.Replace(",", "."))
                            Case FieldNames(4) ' "Beschreibung"
                                pDesc = feldwert
                            Case FieldNames(5) '"Code"
                                pCode = feldwert
                            Case FieldNames(6) ' "KGNr"
                                pKGNr = feldwert
                            Case FieldNames(7) '"VHW"
                                pVHW = feldwert
                            Case FieldNames(8) ' "Indikator"
                                pInd = feldwert
                            Case FieldNames(9) '"LineCode"
                                pLCode = feldwert
                            Case FieldNames(10) ' "Layername"
                                pLayer = feldwert
                            Case FieldNames(11) ' "Datum"
                                pDatum = feldwert
                        End Select
                        iRec += 1
                    Next
                    ' Reached only when every mapped column was read without an exception.
                    pIsOK = True
                Else
                    pIsOK = False
                End If
            Catch ex As System.Exception
                pIsOK = False
            End Try
        End Sub


    End Class
End Class
