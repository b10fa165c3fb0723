' Labels parcels in the active drawing with their owner data, and provides a drop handler that
' inserts blocks. HMap_GstEigentuemer shows the owner dialog and saves its choices to the
' settings. Inside one locked transaction it then matches each chosen parcel to a parcel-number
' block found by getGnrBlockRefs, inserts a label block beside it and fills the label's attribute
' placeholders from the owner records. After committing, it drives command-line ZOOM and MOVE
' sequences for queued labels and runs ATTSYNC on the label block once. HMapBlockDropTarget turns
' a dropped block payload into a simulated insertion at the drop point.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Bricscad.ApplicationServices
Imports BricscadApp
Imports TORTERIO.TORTERIOAcadConn.TORTERIOAcTools
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOTools
Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports TORTERIO.HMap.HMapObjects
Imports TORTERIO.TORTERIOStringLib.TORTERIOStringLib

Partial Public Class AppGlobal

#Region "Grundstücksbeschriftung/Eigentümer"


    ''' <summary>
    ''' Wird aufgerufen, um Block HMap_GstnrEigentuemer einzufügen
    ''' </summary>
    Public Shared Sub HMap_GstEigentuemer()

        ' The transaction, document lock and dialog are declared outside the Try so the Finally
        ' block can release whichever of them was created, even when an exception stops the
        ' command midway.
        Dim TrActCADVar As Transaction = Nothing
        Dim CurDb As Document = Nothing
        Dim DLockDocExpl As DocumentLock = Nothing
        Dim Frm As F_Eigentuemer = Nothing

        ' Both keep their defaults unless the dialog ends with OK, and they are only read on that
        ' path; there BlockPosRelative must hold at least an X and a Y offset.
        Dim BlockPosReassign As Boolean = False
        Dim BlockPosRelative() As Double = {}

        ' Despite its name this holds the MText paragraph break code. It serves as the line
        ' separator for mixed land-use text and as the split point when empty lines are cleaned
        ' out of attributes.
        Dim BlockNameWithSeparator = "\P"

        ' Event handling of the document handler is off for the whole command. The previous value
        ' is restored after the Try block, which is reached both on success and after any caught
        ' exception.
        Dim OldAcadDocHandlerEnableEvents As Boolean = AcadDocHandler.EnableEvents
        AcadDocHandler.EnableEvents = False

        Try
            ' Without an active document nothing happens and no message is added.
            CurDb = Application.DocumentManager.MdiActiveDocument

            If CurDb IsNot Nothing Then

                Dim Success As Boolean = False
                Try
                    Frm = New F_Eigentuemer
                    Frm.FileName_EzToEigentuemer = My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer
                    Frm.FileName_GstToEZ = My.Settings.HMap_GstBeschriftung_FileName_GstToEz
                    ' The dialog must return OK and also report both isOK and closedWithOK. Only
                    ' then are its choices persisted and Success set, so a cancelled or invalid
                    ' dialog leaves the drawing untouched.
                    If Application.ShowModalDialog(Frm) = DialogResult.OK Then
                        If Frm.isOK AndAlso Frm.closedWithOK Then
                            My.Settings.HMap_GstBeschriftung_FileName_EzToEigentuemer = Frm.FileName_EzToEigentuemer
                            My.Settings.HMap_GstBeschriftung_FileName_GstToEz = Frm.FileName_GstToEZ
                            My.Settings.HMap_GstBeschriftung_LayerName = Frm.LayerName
                            My.Settings.HMap_GstBeschriftung_BlockName = Frm.BlockName
                            My.Settings.HMap_GstBeschriftung_BlockPosReassign = Frm.BlockPosReassign
                            My.Settings.HMap_GstBeschriftung_BlockPosRelative = Frm.BlockPosRelativeStr
                            ' Settings are saved before any drawing work, so the chosen files,
                            ' layer, block and offset persist even if the insertion later fails.
                            My.Settings.Save()

                            BlockPosReassign = Frm.BlockPosReassign
                            BlockPosRelative = Frm.BlockPosRelative

                            Success = True
                        End If
                    End If
                Catch ex As System.Exception
                    ' A failure while reading the dialog leaves Success False, so the whole
                    ' labelling part is skipped.
                    TORTERIOMessaging.MessageAdd("Fehler bei Datenfestlegung für Grundstücksbeschriftung/Eigentümer.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                Finally
                End Try

                If Success Then

                    ' Collects labels that are handed to the command-line MOVE sequence after the
                    ' main transaction is committed.
                    Dim InsertedBlockRefs As New ObjectIdCollection
                    Dim ItemsToLabel As List(Of F_Eigentuemer.GSTitem) = Frm.getItemsToLabel

                    If ItemsToLabel IsNot Nothing AndAlso ItemsToLabel.Count > 0 Then

                        ' The lock and transaction cover only the insertion loop. Both are
                        ' released right after Commit, before the command-line calls below are
                        ' sent; the Finally block releases them on the error path.
                        DLockDocExpl = CurDb.LockDocument
                        TrActCADVar = CurDb.TransactionManager.StartTransaction

                        ' Hole die ID auf die Blockdefinition als Vorlage für die einzufügenden Blöcke
                        Dim BlockVorageFullName As String = BlockNameToFullName(TrActCADVar, CurDb, Frm.BlockName,
                                                                                {Replace(My.Settings.HMapSymbolDirPreferred.ToUpper, "<TORTERIOAcadAppsPath>".ToUpper, My.Settings.TORTERIOAcadAppsPath),
                                                                                 Replace(My.Settings.HMapSymbolDir, "<TORTERIOAcadAppsPath>", My.Settings.TORTERIOAcadAppsPath)}, True)

                        ' BlockNameToFullName gets the preferred symbol directory first and the
                        ' general one second, each with the <TORTERIOAcadAppsPath> token replaced
                        ' by the configured path. An empty or missing result aborts the labelling
                        ' with an error message.
                        If BlockVorageFullName IsNot Nothing AndAlso BlockVorageFullName.Trim.Length > 0 Then
                            Dim Attsync_SRC_BlockName As String = ""
                            Dim Attsync_Done As Boolean = False

                            ' Keys have the form GNR@KGNR or GNR/UNR@KGNR, so a parcel is only
                            ' found when GSTitem.FullIDStr uses the same form. The function
                            ' returns Nothing instead of an empty list, which is why every use
                            ' checks for Nothing.
                            Dim GNRBlockRefs As SortedList(Of String, HMapBlock) = getGnrBlockRefs(CurDb, TrActCADVar)

                            ' Missing parcel-number blocks only produce a warning. The loop still
                            ' runs and then reports each parcel individually.
                            If GNRBlockRefs IsNot Nothing AndAlso GNRBlockRefs.Count > 0 Then

                            Else
                                TORTERIOMessaging.MessageAdd("Keine Grundstücksnummernblöcke in der aktuellen Zeichnung gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                            End If

                            ' Labels always go into model space, which is opened for write once
                            ' for all inserts.
                            Dim BlockTableRecordActLayouts = getModelSpace(TrActCADVar, CurDb.Database, OpenMode.ForWrite)
                            ' Stays Null until the first label is actually inserted, so the layer
                            ' is created at most once and not at all when no parcel can be
                            ' labelled.
                            Dim LayerObjID As ObjectId = ObjectId.Null

                            For Each GSTitem As F_Eigentuemer.GSTitem In ItemsToLabel

                                ' Hole alle Eigentümer zu gewähltem Grundstück
                                Dim ET_in_GST As New SortedList(Of String, F_Eigentuemer.EZitem)
                                ' An owner belongs to the parcel when both EZKGFULL and
                                ' GstNrFull_LINZ match. Keying by NodeStr drops duplicate owner
                                ' entries and sorts the owners, which decides which owner receives
                                ' index 1, 2 and so on in the placeholders below.
                                For Each EZitem As F_Eigentuemer.EZitem In Frm.EZitems
                                    If GSTitem.EZKGFULL = EZitem.EZKGFULL AndAlso EZitem.GstNrFull_LINZ = GSTitem.GstNrFull_LINZ Then
                                        If Not ET_in_GST.ContainsKey(EZitem.NodeStr) Then
                                            ET_in_GST.Add(EZitem.NodeStr, EZitem)
                                        End If
                                    End If
                                Next

                                If ET_in_GST.Count > 0 Then
                                    ' Parcels without owners, or without a parcel-number block in
                                    ' the drawing, are skipped with a warning and get no label.
                                    If GNRBlockRefs IsNot Nothing AndAlso GNRBlockRefs.ContainsKey(GSTitem.FullIDStr) Then
                                        ' The label goes at the parcel-number block's X and Y
                                        ' shifted by the dialog offset, at the block's own Z. A
                                        ' block at (1000, 2000) with offset (5, -3) gives (1005,
                                        ' 1997).
                                        Dim BlockGNR As HMapBlock = GNRBlockRefs(GSTitem.FullIDStr)

                                        ' Einfügepunkt (absolute Koordinaten)
                                        Dim pntIns As Point3d = New Point3d(BlockGNR.PntX + BlockPosRelative(0),
                                                                            BlockGNR.PntY + BlockPosRelative(1),
                                                                            BlockGNR.PntZ)

                                        ' The layer ID from the first createLayer call is reused
                                        ' for every later label in this run.
                                        If Not LayerObjID.IsValid Then
                                            'ID des Layers ermitteln
                                            LayerObjID = createLayer(TrActCADVar, CurDb.Database, Frm.LayerName, 7, -1, 0, "", True, True, 0)
                                        End If
                                        ' Skalierung des Blocks berechnen
                                        Dim scaleInsLG2 As New Scale3d(getDwgScale() / 1000)
                                        ' Drehung berechnen
                                        Dim rotationLG2 As Double = 0
                                        ' oneLineRef as ObjectId
                                        Dim oneLineRef As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(TrActCADVar, BlockTableRecordActLayouts, BlockVorageFullName, pntIns, LayerObjID, scaleInsLG2, rotationLG2, True, TORTERIOMessaging.MsgTypes.Error)

                                        ' Handle das evt. Attribute aktualisieren
                                        Dim oneLineBR As BlockReference = getObjectByObjectID(TrActCADVar, oneLineRef, OpenMode.ForRead)
                                        ' Labels are inserted with no rotation and a uniform scale
                                        ' of the drawing scale divided by 1000, so scale 500 gives
                                        ' 0.5. Only blocks with attributes are filled; a block
                                        ' without attributes is still inserted and may still be
                                        ' queued.
                                        If oneLineBR.AttributeCollection IsNot Nothing AndAlso oneLineBR.AttributeCollection.Count > 0 Then

                                            ' Mark for ATTSYNC after completetion
                                            Attsync_Done = True
                                            ' Only the name of the last block with attributes is
                                            ' kept. Every label comes from the same template
                                            ' block, so a single ATTSYNC on that name after the
                                            ' loop covers all of them.
                                            Attsync_SRC_BlockName = oneLineBR.Name

                                            ' Für jeden Eintrag eine Gruppe in der Beschriftung anlegen
                                            Dim EtCounter As Integer = 0
                                            ' Each owner gets a 1-based index, so <<FAMNAME;2>>
                                            ' receives the second owner's name. Unindexed
                                            ' placeholders such as <<EZ>> or <<KGNREZ>> are
                                            ' already replaced in the first owner's pass, so they
                                            ' show the first owner's values.
                                            For Each ET As F_Eigentuemer.EZitem In ET_in_GST.Values
                                                EtCounter += 1

                                                ' Attributes are re-read on every owner pass, so
                                                ' each pass sees the text written by the previous
                                                ' pass within the same transaction.
                                                For Each OneAttribRef As ObjectId In oneLineBR.AttributeCollection
                                                    Dim AttribRef As AttributeReference = getObjectByObjectID(TrActCADVar, OneAttribRef, OpenMode.ForRead)
                                                    Dim newval As String = AttribRef.TextString
                                                    ' For MText attributes the MText contents replace
                                                    ' TextString as the working text, so codes such as
                                                    ' paragraph breaks are kept during replacement.
                                                    If AttribRef.IsMTextAttribute Then
                                                        newval = AttribRef.MTextAttribute.Contents
                                                    End If

                                                    If newval.Contains("<<FAMNAME;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<FAMNAME;" & EtCounter.ToString & ">>", ET.ET_FamName)
                                                    End If
                                                    If newval.Contains("<<VORNAME;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<VORNAME;" & EtCounter.ToString & ">>", ET.ET_VorName)
                                                    End If
                                                    If newval.Contains("<<TITELVOR;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<TITELVOR;" & EtCounter.ToString & ">>", ET.ET_TitelVor)
                                                    End If
                                                    If newval.Contains("<<TITELNACH;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<TITELNACH;" & EtCounter.ToString & ">>", ET.ET_TitelNach)
                                                    End If
                                                    If newval.Contains("<<GEBDATUM;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<GEBDATUM;" & EtCounter.ToString & ">>", ET.ET_GebDatum)
                                                    End If
                                                    If newval.Contains("<<PLZ;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<PLZ;" & EtCounter.ToString & ">>", ET.ET_Plz)
                                                    End If
                                                    If newval.Contains("<<STRASSE;" & EtCounter.ToString & ">>") Then
                                                        newval = newval.Replace("<<STRASSE;" & EtCounter.ToString & ">>", ET.ET_Strasse)
                                                    End If

                                                    If newval.Contains("<<EZ>>") Then
                                                        newval = newval.Replace("<<EZ>>", ET.EZ)
                                                    End If
                                                    If newval.Contains("<<GNRFULL>>") Then
                                                        newval = newval.Replace("<<GNRFULL>>", GSTitem.GstNrFull)
                                                    End If
                                                    If newval.Contains("<<KGNR>>") Then
                                                        newval = newval.Replace("<<KGNR>>", GSTitem.KGNR)
                                                    End If
                                                    If newval.Contains("<<KGNREZ>>") Then
                                                        newval = newval.Replace("<<KGNREZ>>", ET.ET_KG2)
                                                    End If
                                                    If newval.Contains("<<BACODES>>") Then
                                                        ' getBaNuCode returns an array whose entries 0 to 3
                                                        ' feed BACODES, BATEXT, NUCODES and NUTEXT. It is
                                                        ' called anew for each of these placeholders that is
                                                        ' present.
                                                        newval = newval.Replace("<<BACODES>>", GSTitem.getBaNuCode(My.Settings.HMap_BANUversion)(0))
                                                    End If
                                                    If newval.Contains("<<BATEXT>>") Then
                                                        newval = newval.Replace("<<BATEXT>>", GSTitem.getBaNuCode(My.Settings.HMap_BANUversion)(1))
                                                    End If
                                                    If newval.Contains("<<NUCODES>>") Then
                                                        newval = newval.Replace("<<NUCODES>>", GSTitem.getBaNuCode(My.Settings.HMap_BANUversion)(2))
                                                    End If
                                                    If newval.Contains("<<NUTEXT>>") Then
                                                        newval = newval.Replace("<<NUTEXT>>", GSTitem.getBaNuCode(My.Settings.HMap_BANUversion)(3))
                                                    End If
                                                    If newval.Contains("<<BANU_MIXEDCODES>>") Then
                                                        ' The mixed variant joins items with a slash and
                                                        ' separates lines with the paragraph break. Entry 0
                                                        ' fills BANU_MIXEDCODES and entry 1 fills
                                                        ' BANU_MIXEDTEXT.
                                                        newval = newval.Replace("<<BANU_MIXEDCODES>>", GSTitem.getBaNuMixedCodes(My.Settings.HMap_BANUversion, "/", BlockNameWithSeparator)(0))
                                                    End If
                                                    If newval.Contains("<<BANU_MIXEDTEXT>>") Then
                                                        newval = newval.Replace("<<BANU_MIXEDTEXT>>", GSTitem.getBaNuMixedCodes(My.Settings.HMap_BANUversion, "/", BlockNameWithSeparator)(1))
                                                    End If

                                                    ' Writes only when a replacement changed something.
                                                    ' Plain attributes are compared with TextString,
                                                    ' MText attributes with their MText contents.
                                                    If Not (AttribRef.IsMTextAttribute OrElse newval = AttribRef.TextString) OrElse
                                                       (AttribRef.IsMTextAttribute AndAlso newval <> AttribRef.MTextAttribute.Contents) Then

                                                        ' Empty fields leave stray commas behind, so spaces
                                                        ' before commas are removed and commas at either end
                                                        ' are stripped. For example 'Maier ,  , ' becomes
                                                        ' 'Maier,, ' and, after trimming and stripping,
                                                        ' 'Maier'.
                                                        Do While newval.Contains(" ,")
                                                            newval = newval.Replace(" ,", ",")
                                                        Loop
                                                        newval = newval.Trim
                                                        Do While newval.EndsWith(",")
                                                            newval = Left(newval, newval.Length - 1)
                                                        Loop
                                                        newval = newval.Trim
                                                        Do While newval.StartsWith(",")
                                                            newval = Mid(newval, 2)
                                                        Loop
                                                        newval = newval.Trim

                                                        If AttribRef.IsMTextAttribute Then
                                                            ' The attribute was opened for read, so it is
                                                            ' upgraded before writing. For MText attributes
                                                            ' UpdateMTextAttribute follows the TextString
                                                            ' assignment so the stored MText matches the new
                                                            ' text.
                                                            AttribRef.UpgradeOpen()
                                                            AttribRef.TextString = newval.Trim
                                                            AttribRef.UpdateMTextAttribute()
                                                        Else
                                                            AttribRef.UpgradeOpen()
                                                            AttribRef.TextString = newval.Trim
                                                        End If

                                                    End If

                                                Next
                                            Next

                                            ' Remove Duplicate text blocks
                                            For Each OneAttribRef As ObjectId In oneLineBR.AttributeCollection
                                                ' A second pass over all attributes removes what the
                                                ' first pass could not fill: leftover placeholders
                                                ' and lines that became empty.
                                                Dim AttribRef As AttributeReference = getObjectByObjectID(TrActCADVar, OneAttribRef, OpenMode.ForRead)
                                                Dim newval As String = AttribRef.TextString
                                                If AttribRef.IsMTextAttribute Then
                                                    newval = AttribRef.MTextAttribute.Contents
                                                End If

                                                Dim OneLineNewVal = ""
                                                ' Leftover placeholders, such as those indexed
                                                ' beyond the owner count, are cut out by splitting
                                                ' at '<<' and keeping only what follows each '>>'.
                                                ' 'A<<FAMNAME;2>> B' splits into 'A' and
                                                ' 'FAMNAME;2>> B'. IndexOf returns 9 (0-based), and
                                                ' Mid from 1-based position 12 skips both '>'
                                                ' characters to keep ' B', giving 'A B'.
                                                If newval.Contains("<<") AndAlso newval.Contains(">>") Then
                                                    Dim OneLineCut = Split(newval, "<<")
                                                    For Each OneCut In OneLineCut
                                                        If Not OneCut.Contains(">>") Then
                                                            OneLineNewVal &= OneCut
                                                        Else
                                                            OneLineNewVal &= Mid(OneCut, OneCut.IndexOf(">>") + 3)
                                                        End If
                                                    Next
                                                Else
                                                    OneLineNewVal = newval
                                                End If

                                                ' The text is split into paragraphs at the break
                                                ' code. Paragraphs holding only commas, semicolons,
                                                ' hyphens or spaces are dropped and the rest are
                                                ' rejoined, so 'Maier\P, -\PLinz' becomes
                                                ' 'Maier\PLinz'; doubled and trailing breaks are
                                                ' then removed.
                                                Dim NewTextArr = Split(OneLineNewVal, BlockNameWithSeparator)
                                                OneLineNewVal = ""
                                                For Each OneText In NewTextArr
                                                    If OneText.Replace(",", "").Replace(";", "").Replace("-", "").Trim.Length = 0 Then OneText = ""
                                                    If OneText.Length > 0 Then
                                                        OneLineNewVal = OneLineNewVal & OneText & BlockNameWithSeparator
                                                    End If
                                                Next
                                                Do While OneLineNewVal.Contains(BlockNameWithSeparator & BlockNameWithSeparator)
                                                    OneLineNewVal = OneLineNewVal.Replace(BlockNameWithSeparator & BlockNameWithSeparator, BlockNameWithSeparator)
                                                Loop
                                                Do While OneLineNewVal.EndsWith(BlockNameWithSeparator)
                                                    OneLineNewVal = Left(OneLineNewVal, Len(OneLineNewVal) - Len(BlockNameWithSeparator))
                                                Loop

                                                ' Written only when the cleanup changed the text. A
                                                ' result made only of separators and breaks is
                                                ' cleared entirely.
                                                If newval <> OneLineNewVal Then
                                                    OneLineNewVal = OneLineNewVal.Trim
                                                    If OneLineNewVal.Replace(",", "").Replace(";", "").Replace("-", "").Replace(BlockNameWithSeparator, "").Trim.Length = 0 Then OneLineNewVal = ""
                                                    AttribRef.UpgradeOpen()
                                                    If AttribRef.IsMTextAttribute Then
                                                        AttribRef.TextString = OneLineNewVal.Trim
                                                        AttribRef.UpdateMTextAttribute()
                                                    Else
                                                        AttribRef.TextString = OneLineNewVal.Trim
                                                    End If
                                                End If
                                            Next
                                        End If

                                        ' Labels for parcels that are not unique, or every label
                                        ' when the dialog asked for repositioning, are queued for
                                        ' the MOVE sequence.
                                        If Not GSTitem.isUnique OrElse BlockPosReassign Then InsertedBlockRefs.Add(oneLineRef)

                                    Else
                                        TORTERIOMessaging.MessageAdd("Keinen Grundstücksnummernblock für GST: " & GSTitem.GstNrFull & " in Zeichnung gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                                    End If
                                Else
                                    TORTERIOMessaging.MessageAdd("Keine Eigentümer für GST: " & GSTitem.GstNrFull & " gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Warning, False, Nothing)
                                End If
                            Next

                            ' All inserts and attribute edits become permanent in this one commit.
                            ' The queued ObjectIds are later reopened in fresh transactions.
                            TrActCADVar.Commit()
                            TrActCADVar.Dispose()
                            TrActCADVar = Nothing

                            If DLockDocExpl IsNot Nothing Then
                                DLockDocExpl.Dispose()
                                DLockDocExpl = Nothing
                            End If

                            ' Each queued label is handled on its own; an error on one is reported
                            ' with its handle and the loop continues with the next.
                            If InsertedBlockRefs.Count > 0 Then
                                For Each oneBlock As ObjectId In InsertedBlockRefs
                                    Dim Trans As Transaction = Nothing
                                    Try
                                        Trans = oneBlock.Database.TransactionManager.StartTransaction()
                                        ' The position is read in a short transaction that is
                                        ' disposed before any command is sent.
                                        Dim LastBR As BlockReference = getObjectByObjectID(Trans, oneBlock, OpenMode.ForRead)

                                        Dim Punkt As Point3d = LastBR.Position

                                        Trans.Dispose()
                                        Trans = Nothing

                                        Dim BricscadDoc As BricscadApp.IAcadDocument = TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcadDocCOM
                                        ' The handle is passed as hex to handent so the command
                                        ' line can pick the block. The view zooms to it, MOVE
                                        ' selects it, and its current position is entered as base
                                        ' point with object snap suppressed by _none.
                                        BricscadDoc.Application.RunCommand("_ZOOM" & vbCr & "_OBJECT" & vbCr & "(handent " & Chr(34) & Hex$(oneBlock.Handle.Value) & Chr(34) & ")" & vbCr & vbCr)
                                        BricscadDoc.Application.RunCommand("_MOVE" & vbCr & "(handent " & Chr(34) & Hex$(oneBlock.Handle.Value) & Chr(34) & ")" & vbCr & vbCr)
                                        ' Coordinates use a dot as decimal sign because the comma
                                        ' separates X, Y and Z. A value that a German locale
                                        ' formats as 12,5 is sent as 12.5.
                                        BricscadDoc.Application.RunCommand("_none" & vbCr & Punkt.X.ToString.Replace(",", ".") & "," & Punkt.Y.ToString.Replace(",", ".") & "," & Punkt.Z.ToString.Replace(",", ".") & vbCr)
                                        BricscadDoc.Application.RunCommand("(getpoint)" & vbCr)

                                    Catch ex As System.Exception
                                        TORTERIOMessaging.MessageAdd("Fehler bei manueller Eigentümerbeschriftung, Handle: &h" & Hex$(oneBlock.Handle.Value) & ".", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)

                                    Finally
                                        If Trans IsNot Nothing Then
                                            Trans.Dispose()
                                            Trans = Nothing
                                        End If
                                    End Try
                                Next
                            End If

                            ' Execute ATTSYNC if required
                            If Attsync_Done Then
                                ' ATTSYNC is sent once, after all labels are handled, and only
                                ' when at least one inserted label had attributes; it targets the
                                ' block name recorded last.
                                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommand("_ATTSYNC" & vbCr & "_NAME" & vbCr & Attsync_SRC_BlockName & vbCr)
                            End If

                        Else
                            TORTERIOMessaging.MessageAdd("Block für Eigentümerbeschriftung '" & Frm.BlockName & "' nicht gefunden.", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                        End If
                    Else
                        ' Reached when the dialog returned no parcels; no lock or transaction has
                        ' been taken at this point.
                        TORTERIOMessaging.MessageAdd("Keine Grundstücke/Eigentümer zum Beschriften gewählt", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", Nothing, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
                    End If
                End If
            End If

        Catch ex As System.Exception
            ' Any unexpected error is reported with the exception. Finally then disposes a
            ' still-open transaction, which discards uncommitted inserts, and releases the lock
            ' and the dialog.
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.HMap_GstEigentuemer", ex, TORTERIOMessaging.MsgTypes.Error, False, Nothing)

        Finally
            If TrActCADVar IsNot Nothing Then
                TrActCADVar.Dispose()
                TrActCADVar = Nothing
            End If
            If DLockDocExpl IsNot Nothing Then
                DLockDocExpl.Dispose()
                DLockDocExpl = Nothing
            End If
            If Frm IsNot Nothing Then
                If Not Frm.IsDisposed Then Frm.Dispose()
                Frm = Nothing
            End If
        End Try

        AcadDocHandler.EnableEvents = OldAcadDocHandlerEnableEvents

    End Sub

    ''' <summary>
    ''' Pairs a point with a distance value. Instances order by Dist alone, so two points at the
    ''' same distance compare as equal whatever their coordinates.
    ''' </summary>
    Private Class PntDist
        Implements IComparable(Of PntDist)

        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Dist As Double

        Public Sub New(ByVal NewX As Double, ByVal NewY As Double, ByVal NewZ As Double, ByVal NewDist As Double)
            Me.X = NewX
            Me.Y = NewY
            Me.Z = NewZ
            Me.Dist = NewDist
        End Sub

        ''' <summary>
        ''' Returns -1 when this Dist is smaller, 1 when larger and 0 when equal. other's Dist is
        ''' read directly, so other must not be Nothing.
        ''' </summary>
        Public Function CompareTo(ByVal other As PntDist) As Integer Implements System.IComparable(Of PntDist).CompareTo

            ' Compare the Distance wether the coordinate is unique
            If other.Dist = Dist Then
                Return 0

            ElseIf other.Dist > Dist Then
                Return -1

            Else
                Return 1
            End If

        End Function
    End Class

    ''' <summary>
    ''' Pairs a distance measured along a curve with the station value belonging to it.
    ''' </summary>
    Private Class AchsStationInfo
        Friend DistOnCurve As Double = 0
        Friend Station As Double = 0

        Public Sub New(ByVal NewDistOnCurve As Double, ByVal NewStation As Double)
            DistOnCurve = NewDistOnCurve
            Station = NewStation
        End Sub

    End Class

    ''' <summary>
    ''' Collects the parcel-number blocks of the drawing, keyed by parcel ID, for lookup by
    ''' HMap_GstEigentuemer. It reads each block's data through the caller's transaction.
    ''' </summary>
    Private Shared Function getGnrBlockRefs(ByRef AcadDoc As Bricscad.ApplicationServices.Document, ByRef TrAct As Transaction) As SortedList(Of String, HMapBlock)

        Dim RetVal As New SortedList(Of String, HMapBlock)

        Try
            ' Selects block references whose names are in HMapSymbols.BlockNames_GNR; the
            ' remaining arguments are passed as given.
            Dim SelSet As Bricscad.EditorInput.SelectionSet = getSelectionSet_ByBlockNames(AcadDoc.Editor, HMapSymbols.BlockNames_GNR, "*", True, False, "")

            If SelSet IsNot Nothing AndAlso SelSet.GetObjectIds.Length > 0 Then
                For Each ObjID As ObjectId In SelSet.GetObjectIds
                    If ObjID.IsValid AndAlso Not ObjID.IsErased Then
                        Dim OneGstNrBlock As New HMapBlock(ObjID)
                        If OneGstNrBlock IsNot Nothing Then
                            ' Blocks whose cached data cannot be read are skipped.
                            If OneGstNrBlock.getCacheData(TrAct) Then
                                Dim KGNR As String = OneGstNrBlock("KGNR").ToString.Trim
                                Dim GNR As String = OneGstNrBlock("GNR").ToString.Trim
                                Dim UNR As String = ""
                                If OneGstNrBlock.includes_GNRUNR Then UNR = OneGstNrBlock("GNRUNR").ToString.Trim
                                ' The key is GNR, plus '/UNR' when the block has a non-empty
                                ' GNRUNR attribute, then '@KGNR'. GNR 123, UNR 4 and KGNR 45001
                                ' give '123/4@45001', while an empty UNR gives '123@45001'.
                                Dim KeyValue = GNR
                                If UNR.Length > 0 Then KeyValue &= "/" & UNR
                                KeyValue &= "@" & KGNR

                                ' When several blocks carry the same key, only the first one
                                ' selected is kept.
                                If Not RetVal.ContainsKey(KeyValue) Then
                                    RetVal.Add(KeyValue, OneGstNrBlock)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As System.Exception
            TORTERIOMessaging.MessageAdd("Unbekannter Fehler beim Einlesen der bestehenden Grundstücksnummernblöcke aufgetreten", "TORTERIO.HMap.HMapLoad.HMapCommands.getGnrBlockRefs", ex, TORTERIOMessaging.MsgTypes.Error, False, Nothing)
        End Try

        ' An empty result, including one left after an exception, is returned as Nothing.
        If RetVal.Count = 0 Then RetVal = Nothing

        Return RetVal

    End Function
#End Region

End Class

''' <summary>
''' Drop handler that inserts a block when a Type2Block payload is dropped onto the drawing window.
''' </summary>
Public Class HMapBlockDropTarget
    Inherits Bricscad.Windows.DropTarget

    Public Overrides Sub OnDrop(ByVal e As System.Windows.Forms.DragEventArgs)
        ' Any failure during the drop is swallowed without a message, so a failed drop simply
        ' inserts nothing.
        Try
            ' Other payload types yield Nothing and are ignored.
            Dim FoundData As Type2Block = e.Data.GetData(GetType(Type2Block))
            If FoundData IsNot Nothing Then
                ' The drop position in screen pixels is converted to world coordinates, which
                ' become the insertion point handed to AcadInsertSimulate.
                Dim NewPos As Teigha.Geometry.Point3d = TORTERIOAcadConn.TORTERIOAcConn.getWorldCoordsFromScreenCoords(e.X, e.Y)
                AppGlobal.AcadInsertSimulate(FoundData.BlockFullName, True, NewPos, False, "")
            End If

        Catch ex As System.Exception
            ' No Message...
        End Try
    End Sub
End Class
