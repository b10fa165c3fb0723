' Provides the property-grid command objects for point blocks: resetting draw order, setting point
' Z, a point-number coordinate input page, and exporting selected survey point blocks to an XLSX
' coordinate list. Each class loads its options from My.Settings in its constructors, exposes them
' as grid properties, and writes them back in saveAsDefaults. setPropertyGridContent binds the
' instance to the grid. startCommand does the work on the active drawing. The commands that run
' work record the last message ID first, so only messages added during the run are shown
' afterwards. The export goes through these steps in order: resolve the file name, handle an
' existing file, collect and sort the selected blocks, write the sheet, and optionally open Excel.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools
Imports TORTERIO.TORTERIOAcadConn
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Bricscad.EditorInput
Imports Teigha.Geometry


Partial Public Class HMapClassesAG


#Region "Punkt"

#Region "alle Punktfunktionen"

#Region "Block: P_DRAWORDER"
    Partial Public Class AGPunktDrawOrder
        Inherits HMapClassesAG.HMapClassBaseAG

        ''' <summary>
        ''' Runs the draw-order command on the active drawing. The reordering itself is done by
        ''' AppGlobal.setHMapSymbDrawOrder; this method wraps it with error capture, a screen
        ''' refresh and the message display.
        ''' </summary>
        Function startCommand() As Boolean

            ' The message ID taken here marks where this run starts. For example, a start ID of 40
            ' and a final ID of 42 means exactly the two messages added by this run are shown.
            Dim StartMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
            Dim apDoc As Bricscad.ApplicationServices.Document = Nothing
            Dim lock As DocumentLock = Nothing
            Dim acTransi As Transaction = Nothing
            Try
                apDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                AppGlobal.setHMapSymbDrawOrder()

                ' Redraws the editor so the changed order is visible without the user forcing a
                ' regeneration.
                apDoc.Editor.UpdateScreen()
            Catch ex As Exception
                ' Any failure ends up here as a message instead of propagating into the CAD host,
                ' including a null active document reaching apDoc.Editor.
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                'abschalten der Transaction
                If acTransi IsNot Nothing Then
                    acTransi.Dispose()
                    acTransi = Nothing
                End If

                'entsperren des Dokuments
                If lock IsNot Nothing Then
                    lock.Dispose()
                    lock = Nothing
                End If
            End Try
            'wenn neue Meldungen => dann zeigen
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > StartMsg Then
                ' MessagesShow receives the start ID, so the list begins after the messages that
                ' existed before the command.
                TORTERIOMessaging.MessagesShow(StartMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            End If
        End Function
        Function saveAsDefaults() As Boolean
            Dim returnFalse As Boolean = False
            Try
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Binds this instance to the property grid unless only the command name needs refreshing.
        ''' setCommandName runs in both cases.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                           Optional ByVal NewBlockName As String = "") As Boolean
            'PropertieGrid füllen
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            '-----------------------------
            setCommandName()
        End Function
    End Class
#End Region

#Region "Block: P_POINTTOZ"
    ''' <summary>
    ''' Command object that sets the CAD Z of height-bearing point blocks either to their point
    ''' height or to 0, depending on ActionType. The choice is remembered across sessions in
    ''' My.Settings.
    ''' </summary>
    Public Class AGPunktZtoH
        Inherits HMapClassesAG.HMapClassBaseAG

        Const thisCommandName As String = "AG_PUNKTZTOH"

        ''' <summary>
        ''' Holds the internal action value ("PointToZ" or "PointTo0") as produced by
        ''' ActionTypeConverter. Both constructors load it from settings, and saveAsDefaults writes
        ''' it back.
        ''' </summary>
        Private pToElevAction As String

        ''' <summary>
        ''' Both constructors load the last saved action, so the grid opens with the user's previous
        ''' choice. They differ only in whether a calledFrom source is passed to the base class.
        ''' </summary>
        Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pToElevAction = My.Settings.HMapAG_PunktZtoH_Action

        End Sub

        Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox,
                            ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pToElevAction = My.Settings.HMapAG_PunktZtoH_Action
        End Sub


        ''' <summary>
        ''' The grid shows the German display texts through ActionTypeConverter, but the property
        ''' itself stores the internal value. Setting it from code therefore needs "PointToZ" or
        ''' "PointTo0", not the display text.
        ''' </summary>
        <DisplayName("Punkt-Z zu ..."),
        Description("Blöcke mit Höhenangaben auf CAD-Z von Punkthöhe oder CAD-Z auf 0 setzen"),
        Category("Punkt CAD-Z"),
        TypeConverterAttribute(GetType(ActionTypeConverter))>
        Public Property ActionType() As String
            Get
                Return pToElevAction
            End Get
            Set(ByVal Value As String)
                pToElevAction = Value
            End Set
        End Property



        ''' <summary>
        ''' Saves the chosen action, then lets AppGlobal.setPointsZtoHeight change the point blocks
        ''' in the active drawing, and finally redraws and shows any new messages.
        ''' </summary>
        Function startCommand() As Boolean

            Dim StartMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
            Dim apDoc As Bricscad.ApplicationServices.Document = Nothing
            Dim lock As DocumentLock = Nothing
            Dim acTransi As Transaction = Nothing
            Try
                'Defaults speichern
                saveAsDefaults()

                apDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                ' Only the exact string "PointToZ" passes True. Any other value, including
                ' "PointTo0", passes False.
                Dim moveToFilename As Boolean = pToElevAction = "PointToZ"
                AppGlobal.setPointsZtoHeight(moveToFilename)

                ' Redraws so the moved blocks appear at their new elevation right away.
                apDoc.Editor.UpdateScreen()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                'abschalten der Transaction
                If acTransi IsNot Nothing Then
                    acTransi.Dispose()
                    acTransi = Nothing
                End If

                'entsperren des Dokuments
                If lock IsNot Nothing Then
                    lock.Dispose()
                    lock = Nothing
                End If
            End Try
            'wenn neue Meldungen => dann zeigen
            If TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > StartMsg Then
                TORTERIOMessaging.MessagesShow(StartMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            End If
        End Function
        ''' <summary>
        ''' Writes the current action into the user settings and persists them at once. A failure
        ''' only adds a message, so startCommand carries on.
        ''' </summary>
        Function saveAsDefaults() As Boolean
            Dim returnFalse As Boolean = False
            Try
                My.Settings.HMapAG_PunktZtoH_Action = pToElevAction
                My.Settings.Save()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                           Optional ByVal NewBlockName As String = "") As Boolean
            'PropertieGrid füllen
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            '-----------------------------
            setCommandName()
        End Function


        ''' <summary>
        ''' Maps between the internal action values and the German texts shown in the grid. The two
        ''' arrays are parallel: index i of pValuesToUse belongs to index i of pValuesToShow. Adding
        ''' an action means adding to both arrays at the same position.
        ''' </summary>
        Public Class ActionTypeConverter
            Inherits StringConverter
            Private pValuesToUse() As String = {"PointToZ", "PointTo0"}
            Private pValuesToShow() As String = {"Punkt-Z auf Höhe", "Punkt-Z auf 0"}
            Private pColl As Collection

            ''' <summary>
            ''' Returning True here and in GetStandardValuesExclusive makes the grid show a
            ''' drop-down and reject free text.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                    As StandardValuesCollection
                ' The list holds internal values. The grid turns each one into its display text
                ' through ConvertTo.
                Return New StandardValuesCollection(pValuesToUse)
            End Function

            ''' <summary>
            ''' Turns a chosen display text back into its internal value by position; for example,
            ''' "Punkt-Z auf 0" at index 1 gives "PointTo0". Text that matches no entry falls back
            ''' to "PointToZ" rather than failing.
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As _
                    System.ComponentModel.ITypeDescriptorContext,
                   ByVal culture As System.Globalization.CultureInfo,
                   ByVal value As Object) As Object
                Dim returnValue As String = "PointToZ"
                Dim blnNewOK As Boolean = False
                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CStr(value) Then
                        returnValue = pValuesToUse(i).ToString
                        blnNewOK = True
                        Exit For
                    End If
                Next
                Return returnValue
            End Function


            ''' <summary>
            ''' Reverse lookup: "PointTo0" gives "Punkt-Z auf 0", and an unknown internal value
            ''' gives an empty string. destinationType is not consulted, so the result is always a
            ''' string from pValuesToShow or the empty string.
            ''' </summary>
            Public Overrides Function ConvertTo( _
                    ByVal context As System.ComponentModel.ITypeDescriptorContext,
                    ByVal culture As System.Globalization.CultureInfo,
                    ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim returnValue As String = ""
                Dim blnNewOK As Boolean = False

                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(i) = value Then
                        returnValue = pValuesToShow(i)
                        blnNewOK = True
                        Exit For
                    End If
                Next

                Return returnValue
            End Function
        End Class


    End Class
#End Region

#Region "Block: P_PNrToCoord"
    ''' <summary>
    ''' Grid page for coordinate input by point number. It has no editable options and only shows
    ''' the Info text, which points the user to the 'PN and 'PN3 command-line entries.
    ''' </summary>
    Public Class AGPunktUseForCoordinateInput
        Inherits HMapClassesAG.HMapClassBaseAG
        ''' <summary>
        ''' The leading apostrophe follows the CAD convention for commands that can be entered
        ''' transparently while another command is active.
        ''' </summary>
        Const thisCommandName As String = "'PN"

        ''' <summary>
        ''' Both constructors load this from settings, and saveAsDefaults writes it back. No grid
        ''' property exposes it, so the stored value passes through unchanged.
        ''' </summary>
        Private pUse2D As Boolean

        Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pUse2D = My.Settings.HMapAG_PNrToCoord_as2D

        End Sub

        Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox,
                            ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pUse2D = My.Settings.HMapAG_PNrToCoord_as2D
        End Sub


        ''' <summary>
        ''' Read-only, so the grid shows the hint as information without allowing edits.
        ''' </summary>
        <DisplayName("Info"),
        Description("Keine Eigenschaften, Anwendung über Befehlszeile 'PN oder 'PN3"),
        Category("Info")>
        Public ReadOnly Property Info() As String
            Get
                Return "Anwendung über Befehlszeile 'PN oder 'PN3"
            End Get
        End Property

        Function startCommand() As Boolean
            Dim apDoc As Bricscad.ApplicationServices.Document = Nothing
            Try
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function
        Function saveAsDefaults() As Boolean
            Dim returnFalse As Boolean = False
            Try
                ' Persists the 2D flag immediately; a save failure only becomes a message.
                My.Settings.HMapAG_PNrToCoord_as2D = pUse2D
                My.Settings.Save()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                           Optional ByVal NewBlockName As String = "") As Boolean
            'PropertieGrid füllen
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            '-----------------------------
            setCommandName()
        End Function

    End Class
#End Region

#Region "Block: P_PointsList"
    ''' <summary>
    ''' Exports selected survey point blocks to an XLSX coordinate list. The file name, overwrite
    ''' mode, auto-open, rounding digits and column order are grid properties, loaded from and saved
    ''' to My.Settings.
    ''' </summary>
    Public Class AGPunktListe
        Inherits HMapClassesAG.HMapClassBaseAG
        Const thisCommandName As String = "AG_POINTSLIST"

        ''' <summary>
        ''' May contain the placeholder &lt;&lt;DrawingName&gt;&gt;, which the export replaces with
        ''' the drawing path minus its extension.
        ''' </summary>
        Private pFileName As String
        Private pFileOverwrite As Boolean
        Private pFileOpenAfterExport As Boolean
        ''' <summary>
        ''' Decimal places used both in Math.Round and to build the cell number format for X and Y.
        ''' pElevRound does the same for Z.
        ''' </summary>
        Private pCoordRound As Integer
        Private pElevRound As Integer
        ''' <summary>
        ''' Holds one of the ColumnOrderTypeConverter strings, which decides whether X goes into
        ''' column 2 or column 3.
        ''' </summary>
        Private pColumnOrder As String

        ''' <summary>
        ''' Both constructors load the same six settings, so adding an option means updating both,
        ''' plus saveAsDefaults.
        ''' </summary>
        Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
            pFileName = My.Settings.HMapAG_PunktListe_FileName
            pFileOverwrite = My.Settings.HMapAG_PunktListe_FileOverwrite
            pFileOpenAfterExport = My.Settings.HMapAG_PunktListe_FileOpen
            pCoordRound = My.Settings.HMapAG_PunktListe_CoordRoundDigits
            pElevRound = My.Settings.HMapAG_PunktListe_ElevRoundDigits
            pColumnOrder = My.Settings.HMapAG_BlockList_ColumnOrder
        End Sub 'New


        Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox,
                            ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
            pFileName = My.Settings.HMapAG_PunktListe_FileName
            pFileOverwrite = My.Settings.HMapAG_PunktListe_FileOverwrite
            pFileOpenAfterExport = My.Settings.HMapAG_PunktListe_FileOpen
            pCoordRound = My.Settings.HMapAG_PunktListe_CoordRoundDigits
            pElevRound = My.Settings.HMapAG_PunktListe_ElevRoundDigits
            pColumnOrder = My.Settings.HMapAG_BlockList_ColumnOrder

        End Sub


        ''' <summary>
        ''' The editor attribute makes the grid offer a file dialog for creating an XLSX file
        ''' instead of a plain text box.
        ''' </summary>
        <DisplayName("Dateiname"),
         Description("Excel-Dateiname für Export"),
         Category("Punktliste"),
         System.ComponentModel.Editor(GetType(HMapClassesAG.HMapClassBaseAG.FileSelectTypeEditor_XLSX_CREATE), GetType(System.Drawing.Design.UITypeEditor))>
        Public Property FileName() As String
            Get
                Return pFileName
            End Get
            Set(ByVal Value As String)
                pFileName = Value
            End Set
        End Property


        ''' <summary>
        ''' When False, startCommand asks with a Yes/No box before deleting an existing file.
        ''' </summary>
        <DisplayName("Datei überschreiben"),
        Description("Datei ohne Rückfrage überschreiben, wenn diese schon existiert"),
        Category("Punktliste")>
        Public Property FileOverwrite() As Boolean
            Get
                Return pFileOverwrite
            End Get
            Set(ByVal Value As Boolean)
                pFileOverwrite = Value
            End Set
        End Property


        <DisplayName("Datei öffnen"),
        Description("Datei nach export automatisch öffnen"),
        Category("Punktliste")>
        Public Property FileOpenAfterExport() As Boolean
            Get
                Return pFileOpenAfterExport
            End Get
            Set(ByVal Value As Boolean)
                pFileOpenAfterExport = Value
            End Set
        End Property


        ''' <summary>
        ''' Example: with 2 digits, an X of 1234.5678 is written as 1234.57 and displayed with
        ''' format "0.00". Math.Round accepts 0 to 15 digits; other values throw, and the export's
        ''' Try turns that into a message.
        ''' </summary>
        <DisplayName("Rundung Koordinaten"),
        Description("Anzahl Dezimalstellen für Koordinatenwerte"),
        Category("Punktliste")>
        Public Property CoordRound() As Integer
            Get
                Return pCoordRound
            End Get
            Set(ByVal Value As Integer)
                pCoordRound = Value
            End Set
        End Property


        <DisplayName("Rundung Höhe"),
        Description("Anzahl Dezimalstellen für Höhenwerte"),
        Category("Punktliste")>
        Public Property ElevRound() As Integer
            Get
                Return pElevRound
            End Get
            Set(ByVal Value As Integer)
                pElevRound = Value
            End Set
        End Property

        <DisplayName("Spaltenreihenfolge"),
         Description("Reihenfolge der Spalten in der Ausgabedatei"),
         Category("Punktliste"),
         TypeConverterAttribute(GetType(ColumnOrderTypeConverter))>
        Public Property ColumnOrder() As String
            Get
                Return pColumnOrder
            End Get
            Set(ByVal Value As String)
                pColumnOrder = Value
            End Set
        End Property


        ''' <summary>
        ''' Resolves the target file, clears or keeps an existing file, collects the selected point
        ''' blocks sorted by point number, writes them with EPPlus, and optionally opens Excel. Each
        ''' stage runs only while blnOK is still True.
        ''' </summary>
        Function startCommand() As Boolean

            Dim StartMsg As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
            Dim apDoc As Bricscad.ApplicationServices.Document = Nothing
            Dim lock As DocumentLock = Nothing
            Dim acTransi As Transaction = Nothing
            ' blnOK gates every later stage. Once it is False, nothing further is written or
            ' opened, and at the end it forces the message list to open.
            Dim blnOK As Boolean = True
            Try
                'Defaults speichern
                saveAsDefaults()

                apDoc = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument

                'Transaktion starten
                acTransi = apDoc.Database.TransactionManager.StartTransaction

                'Prüfen der Filename, ggf. Platzhalter ersetzen und auf Existenz prüfen
                Dim tester As String = apDoc.Database.Filename
                Dim testDatei As String = tester
                Dim acadDateiName As String = pFileName

                'prüfen, ob im Dateinamen Platzhalter vorhanden sind
                If acadDateiName.ToUpper.Contains("<<DrawingName>>".ToUpper) Then
                    'dann diese ersetzen durch den Namen der aktuellen Zeichnung, ohne Dateiendung
                    If testDatei.ToUpper.EndsWith(".DWG") OrElse
                       testDatei.ToUpper.EndsWith(".DWT") OrElse
                       testDatei.ToUpper.EndsWith(".DXF") Then
                        ' Strips the four-character extension, so "C:\Plan\A.dwg" becomes
                        ' "C:\Plan\A".
                        testDatei = Left(testDatei, testDatei.Length - 4)
                    End If
                    ' The template is upper-cased before the replacement, so only the inserted
                    ' drawing path keeps its case. For example, "<<DrawingName>>_Punkte.xlsx" with
                    ' "C:\Plan\A" gives "C:\Plan\A_PUNKTE.XLSX".
                    acadDateiName = acadDateiName.ToUpper.Replace("<<DrawingName>>".ToUpper, testDatei)
                End If

                'prüfen, ob die Datei schon existiert,
                If My.Computer.FileSystem.FileExists(acadDateiName) Then
                    'dann prüfen, ob überschreiben
                    Dim blnOK1 As Boolean = pFileOverwrite
                    ' With FileOverwrite off, the user decides. Answering No leaves the file in
                    ' place, and the next check turns that into an abort.
                    If blnOK1 = False Then
                        If MsgBox("Bestehende Datei überschreiben?", vbYesNo) = vbYes Then
                            blnOK1 = True
                        End If
                    End If
                    If blnOK1 = True Then
                        Try
                            ' Deleting first lets the Excel package below start as a new file.
                            My.Computer.FileSystem.DeleteFile(acadDateiName)
                        Catch ex As Exception
                            ' A failed delete stops the export. The following existence check is
                            ' then skipped through blnOK, so only this message is added.
                            TORTERIOMessaging.MessageAdd2("Datei kann nicht gelöscht werden ('" & acadDateiName & "')", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            blnOK = False
                        End Try
                    End If
                End If
                ' Catches the case where the user declined to overwrite: the file still exists and
                ' blnOK is still True.
                If blnOK = True AndAlso My.Computer.FileSystem.FileExists(acadDateiName) Then
                    TORTERIOMessaging.MessageAdd2("Datei existiert bereits, Dateiexport abgebrochen.", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                    blnOK = False
                End If

                ' Keyed by the block's point-number sort string, so rows come out in key order
                ' whatever the selection order. A later block with an already used key is dropped;
                ' the first one met in the selection is kept.
                Dim srtListPunkt As New SortedList(Of String, HMapObjects.HMapBlock)

                If blnOK = True Then
                    Dim ed As Editor = apDoc.Editor
                    ' Prompts for a selection limited to the block names in
                    ' HMapSymbols.BlockNames_ASCIIOUT. A Nothing or empty selection set leaves the
                    ' list empty, which later ends in the "no exportable blocks" message.
                    Dim ssetAuswahl As SelectionSet = TORTERIOAcTools.getSelectionSet_ByBlockNames(ed,
                                                                                   HMapSymbols.BlockNames_ASCIIOUT, Nothing,
                                                                                   True, True,
                                                                                   vbCrLf & "Punkte zum Exportieren wählen (Vermessungpunkte): ")
                    If ssetAuswahl IsNot Nothing AndAlso
                       ssetAuswahl.GetObjectIds.Length > 0 Then
                        For Each selObj As SelectedObject In ssetAuswahl
                            Dim aktPunkt As HMapObjects.HMapBlock
                            aktPunkt = New HMapObjects.HMapBlock(selObj.ObjectId)
                            If aktPunkt IsNot Nothing Then
                                'Cache füllen
                                If aktPunkt.getCacheData(acTransi) = True Then
                                    'in Liste übertragen
                                    If srtListPunkt.ContainsKey(aktPunkt.PNrSortStr) = False Then
                                        srtListPunkt.Add(aktPunkt.PNrSortStr, aktPunkt)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
                '###########################################################
                'Export in Datei ...
                '###########################################################


                If blnOK = True Then
                    If srtListPunkt IsNot Nothing AndAlso srtListPunkt.Count > 0 Then
                        Dim pak As OfficeOpenXml.ExcelPackage = Nothing
                        Dim mySheet As OfficeOpenXml.ExcelWorksheet = Nothing
                        Try

                            ' EPPlus opens the file if it exists and otherwise starts a new
                            ' package for that path. Because an existing file was deleted or the
                            ' export aborted, this is normally a new workbook that gets one
                            ' "Punktliste" sheet.
                            pak = New OfficeOpenXml.ExcelPackage(New System.IO.FileInfo(acadDateiName))

                            If pak.Workbook.Worksheets.Count > 0 Then
                                mySheet = pak.Workbook.Worksheets(0)
                            Else
                                mySheet = pak.Workbook.Worksheets.Add("Punktliste")
                            End If

                            'Spaltenbreite
                            Dim y As Integer = 1
                            Dim x As Integer = 1
                            ' By default X goes in column 3 and Y in column 2. "Pnr/Rechts/Hoch/Z"
                            ' swaps them to X in 2 and Y in 3, and a value matching neither entry
                            ' keeps the default.
                            Dim colPntX As Integer = 3
                            Dim colPntY As Integer = 2
                            If pColumnOrder = ColumnOrderTypeConverter.pValuesToShow(0) Then
                                colPntX = 2
                                colPntY = 3
                            ElseIf pColumnOrder = ColumnOrderTypeConverter.pValuesToShow(1) Then
                                colPntX = 3
                                colPntY = 2
                            End If
                            mySheet.Column(colPntX).Width = 14
                            mySheet.Column(colPntY).Width = 14
                            mySheet.Column(4).Width = 14

                            ' Header layout: title on row 1, drawing path on row 3, date on row 5.
                            ' Each step adds 2, leaving a blank row between them, so data starts
                            ' at row 7.
                            mySheet.Cells(y, x).Value = "Koordiantenverzeichnis"
                            y += 2

                            mySheet.Cells(y, x).Value = "Zeichnung:"
                            mySheet.Cells(y, x + 1).Value = tester
                            y += 2

                            mySheet.Cells(y, x).Value = "Datum"
                            ' The date is formatted with the HMap_DateFormat setting and written
                            ' as text, not as an Excel date value.
                            mySheet.Cells(y, x + 1).Value = Format(Now, My.Settings.HMap_DateFormat)
                            y += 2
                            Dim yData As Integer = y

                            'Koordinaten ausgeben
                            For Each points As HMapObjects.HMapBlock In srtListPunkt.Values
                                ' Each row holds the point number in column 1, X and Y in columns
                                ' 2 and 3 by column order, the rounded Z in column 4 and the block
                                ' name in column 5.
                                mySheet.Cells(y, colPntX).Value = Math.Round(points.PntX, pCoordRound)
                                mySheet.Cells(y, colPntY).Value = Math.Round(points.PntY, pCoordRound)
                                mySheet.Cells(y, 4).Value = Math.Round(points.PntZ, pElevRound)
                                mySheet.Cells(y, 1).Value = points.PNrSingle
                                mySheet.Cells(y, 5).Value = points.BlockName
                                y += 1
                            Next

                            ' After the loop, y is one past the last data row, so the formatted
                            ' range also covers that empty row. For example, three points fill
                            ' rows 7 to 9 and the formatting spans rows 7 to 10. Min and Max keep
                            ' the range valid for either column order.
                            With mySheet.Cells(yData, Math.Min(colPntX, colPntY), y, Math.Max(colPntX, colPntY))
                                ' Builds the number format from the digit count; 3 gives "0.000",
                                ' so Excel shows as many decimals as the value was rounded to.
                                .Style.Numberformat.Format = "0." & Space(pCoordRound).Replace(" ", "0")
                                .Style.HorizontalAlignment = OfficeOpenXml.Style.ExcelHorizontalAlignment.Right
                            End With
                            With mySheet.Cells(yData, 4, y, 4)
                                .Style.Numberformat.Format = "0." & Space(pElevRound).Replace(" ", "0")
                            End With
                            'alleWerte vorhanden, Datei entsprechend anlegen
                            pak.Save()
                            pak.Dispose()
                            pak = Nothing
                        Catch ex As Exception
                            TORTERIOMessaging.MessageAdd2("Fehler beim Anlegen/Schreiben der XLSX-Datei ('" & acadDateiName & "')", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                            If pak IsNot Nothing Then
                                pak.Dispose()
                                pak = Nothing
                            End If
                            blnOK = False
                        End Try
                    Else
                        ' Reached when the selection produced no block with readable data.
                        TORTERIOMessaging.MessageAdd2("Keine exportierbaren Blöcke gewählt, Export abgebrochen", Nothing, TORTERIOMessaging.MsgTypes.All, False, Nothing)
                        blnOK = False
                    End If
                End If

                If blnOK = True AndAlso pFileOpenAfterExport = True Then
                    Dim strValue As String = acadDateiName
                    ' Starts Excel with the path in quotes so spaces in it survive. This runs only
                    ' when every earlier stage succeeded.
                    System.Diagnostics.Process.Start("Excel.exe", """" & strValue & """")
                End If

            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            Finally
                'abschalten der Transaction
                If acTransi IsNot Nothing Then
                    acTransi.Dispose()
                    acTransi = Nothing
                End If

                'entsperren des Dokuments
                If lock IsNot Nothing Then
                    lock.Dispose()
                    lock = Nothing
                End If
            End Try
            'wenn blnOK <> true oder Messages neue Meldungen => dann zeigen
            If blnOK = False OrElse TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > StartMsg Then
                TORTERIOMessaging.MessagesShow(StartMsg, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            Else
                'alles OK
                'zum Abschluss die neuen defaults speichern
                saveAsDefaults()
            End If
        End Function 'startCommand

#Region "class ColumnOrderTypeConverter"
        ''' <summary>
        ''' Both arrays hold the same strings, so conversion is an identity for known values and
        ''' maps unknown input to the first entry. The arrays are Friend Shared because startCommand
        ''' compares ColumnOrder with pValuesToShow to place X and Y, so changing these strings
        ''' changes the export layout.
        ''' </summary>
        Class ColumnOrderTypeConverter
            Inherits StringConverter
            Private pColl As Collection
            Friend Shared pValuesToUse() As String = {"Pnr/Rechts/Hoch/Z",
                                                       "Pnr/Hoch/Rechts/Z"}
            Friend Shared pValuesToShow() As String = {"Pnr/Rechts/Hoch/Z",
                                                       "Pnr/Hoch/Rechts/Z"}

            Public Overrides Function GetStandardValuesSupported(
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(
                    ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                    As StandardValuesCollection
                Return New StandardValuesCollection(pValuesToUse)
            End Function

            Public Overrides Function ConvertFrom(ByVal context As _
                    System.ComponentModel.ITypeDescriptorContext,
                   ByVal culture As System.Globalization.CultureInfo,
                   ByVal value As Object) As Object
                ' Text matching no entry becomes "Pnr/Rechts/Hoch/Z".
                Dim returnValue As String = pValuesToUse(0).ToString
                Dim blnNewOK As Boolean = False
                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CStr(value) Then
                        returnValue = pValuesToUse(i).ToString
                        blnNewOK = True
                        Exit For
                    End If
                Next
                Return returnValue
            End Function

            Public Overrides Function ConvertTo( _
                    ByVal context As System.ComponentModel.ITypeDescriptorContext,
                    ByVal culture As System.Globalization.CultureInfo,
                    ByVal value As Object, ByVal destinationType As System.Type) As Object
                ' Unknown values display as the first entry rather than as an empty string, unlike
                ' in ActionTypeConverter.
                Dim returnValue As String = pValuesToShow(0)
                Dim blnNewOK As Boolean = False

                For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(i) = value Then
                        returnValue = pValuesToShow(i)
                        blnNewOK = True
                        Exit For
                    End If
                Next

                Return returnValue
            End Function


        End Class
#End Region

        ''' <summary>
        ''' Writes all six export options and saves them. It is called before the export and again
        ''' after a successful one, and errors only add a message.
        ''' </summary>
        Function saveAsDefaults() As Boolean
            Dim returnFalse As Boolean = False
            Try
                My.Settings.HMapAG_PunktListe_FileName = pFileName
                My.Settings.HMapAG_PunktListe_FileOverwrite = pFileOverwrite
                My.Settings.HMapAG_PunktListe_FileOpen = pFileOpenAfterExport
                My.Settings.HMapAG_PunktListe_CoordRoundDigits = pCoordRound
                My.Settings.HMapAG_PunktListe_ElevRoundDigits = pElevRound
                My.Settings.HMapAG_BlockList_ColumnOrder = pColumnOrder
                My.Settings.Save()
            Catch ex As Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Shows this object's export options in the grid unless only the command name needs
        ''' refreshing.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                           Optional ByVal NewBlockName As String = "") As Boolean
            'PropertieGrid füllen
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            '-----------------------------
            setCommandName()
        End Function
    End Class
#End Region

#Region "Block: P_PointInterpolate"
    Partial Public Class AGPunktInterpolate
        Inherits HMapClassesAG.HMapClassBaseAG
        ''' <summary>
        ''' Both constructors only forward the grid, the text box and this command name to the base
        ''' class.
        ''' </summary>
        Const thisCommandName As String = "AG_PUNKTINTERPOLATE"

        Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub

        Public Sub New(ByRef PG As System.Windows.Forms.PropertyGrid,
                            ByRef TxtBox As System.Windows.Forms.TextBox,
                            ByVal calledFrom As HMapClassesAG.ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

    End Class
#End Region


#End Region

#End Region

End Class
