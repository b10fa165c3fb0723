' Shows the application's persistent settings in a property grid inside a BricsCAD palette, with
' one settings group at a time picked from a combo box. The settings classes hold no data of their
' own. Each property reads and writes My.Settings or the VerkehrDB configuration objects directly,
' checks input in its setter, and shows a message box when it refuses a value or finds it
' doubtful. Picking a combo entry places a fresh group object in the grid, and every accepted grid
' edit is saved at once with My.Settings.Save. HMapAllConfig holds one object per group, so
' XmlSerializer can write all settings to one XML file and read them back, and reading them back
' runs every value through the same checking setters.
Imports Bricscad.Windows
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Globalization
Imports System.Windows.Forms.Design
Imports TORTERIO.HMap.HMapVerkDB

Public Class UC_HMapConfig

    ''' <summary>
    ''' Last size the resize handler acted on. It starts at 0 by 0, so the first real resize always
    ''' differs from it and leads to an update.
    ''' </summary>
    Dim pPrevSize As System.Drawing.Size = New Size(0, 0)

    ''' <summary>
    ''' Designer constructor. It only builds the controls. The grid stays empty until a combo entry
    ''' is selected, for example by setOwnCombos.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Selects the first combo entry. When this changes SelectedIndex, the combo raises its
    ''' selection events and the handler below puts a HMapSettings_allgemein object into the grid.
    ''' If the index is already 0, no event fires and the grid keeps what it shows.
    ''' </summary>
    Public Sub setOwnCombos(ByRef PalSet As PaletteSet)

        COMB_HMapProperties.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Releases the control through the base class's Dispose, which also disposes the child
    ''' controls such as the combo box and the property grid.
    ''' </summary>
    Sub myFinalize()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Resize can fire without a new size. Update repaints the invalidated parts at once, and
    ''' storing the size afterwards makes the next event with the same size do nothing.
    ''' </summary>
    Private Sub UC_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Me.Size <> pPrevSize Then ' einige Überbleibsel wie Moving etc. vermeiden, weil: NUR bei Size Differences
            Me.Update()
            pPrevSize = Me.Size
        End If
    End Sub

    ''' <summary>
    ''' Maps the combo index to a settings group. For example, index 3 places a new
    ''' HMapSettings_Bemassung in the grid. The grid reads each property through to My.Settings, so
    ''' a new object always shows the current stored values; the import handler relies on this to
    ''' refresh the grid. An index outside 0 to 7, such as -1 when nothing is selected, matches no
    ''' case and leaves the grid unchanged.
    ''' </summary>
    Private Sub COMB_HMapProperties_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles COMB_HMapProperties.SelectedValueChanged
        Select Case COMB_HMapProperties.SelectedIndex
            Case 0
                ' A new object is created on every selection. No object is cached, so no stale
                ' copy of a value can remain in the grid.
                PG_HMapProperties.SelectedObject = New HMapSettings_allgemein
            Case 1
                PG_HMapProperties.SelectedObject = New HMapSettings_SymbolDefs
            Case 2
                PG_HMapProperties.SelectedObject = New HMapSettings_Signatur
            Case 3
                PG_HMapProperties.SelectedObject = New HMapSettings_Bemassung
            Case 4
                ' Entry 4 has no settings group, so the grid is cleared and shows nothing to edit.
                PG_HMapProperties.SelectedObject = Nothing
            Case 5
                ' Entries 5 to 7 continue the mapping after the empty entry 4, so the combo's item
                ' order must keep matching these indices.
                PG_HMapProperties.SelectedObject = New HMapSettings_Profile
            Case 6
                PG_HMapProperties.SelectedObject = New HMapSettings_Verkehr
            Case 7
                PG_HMapProperties.SelectedObject = New HMapSettings_VerkehrDBInterface
        End Select
    End Sub

    ''' <summary>
    ''' Runs after the grid has passed an edited value to a setter. By then the setter has written
    ''' to My.Settings, or refused the value with a message. This handler writes the current
    ''' settings to the user settings file at once, so each edit is stored as soon as it is made.
    ''' </summary>
    Private Sub PG_HMapProperties_PropertyValueChanged(s As Object, e As PropertyValueChangedEventArgs) Handles PG_HMapProperties.PropertyValueChanged

        ' Exact type comparison. Only edits in the symbol-definition group lead to
        ' setVlxSettings(-1), and a subclass of that group would not match. SelectedObject is set
        ' whenever this event fires, because an edit needs an object in the grid.
        If PG_HMapProperties.SelectedObject.GetType().Equals(GetType(HMapSettings_SymbolDefs)) Then
            setVlxSettings(-1)
        End If

        ' Saves everything now in My.Settings. This includes values a setter stored before warning
        ' about them, such as a template path that does not exist.
        My.Settings.Save()

    End Sub


    ''' <summary>
    ''' Export: builds HMapAllConfig, asks for a target file, removes any existing file, makes sure
    ''' the folder exists, serializes, and remembers the folder. Every exception ends in the single
    ''' Catch with a message. The Finally closes the stream on every path, including cancel, when
    ''' the stream is still Nothing.
    ''' </summary>
    Private Sub CMD_ConfigExportToFile_Click(sender As Object, e As EventArgs) Handles CMD_ConfigExportToFile.Click
        ' Its constructor creates one group object per field. The values are only read from
        ' My.Settings while Serialize calls the getters, so the file holds the settings as they
        ' are at that moment.
        Dim myHMapSettingsAll As New HMapAllConfig
        Dim myserializer As System.Xml.Serialization.XmlSerializer
        ' Declared before the Try so the Finally can reach it. It stays Nothing until the stream
        ' is opened, so the Finally closes nothing after a cancel or an early error.
        Dim myFile As IO.FileStream = Nothing        ' must use that ELSE  Dim myFile As New IO.FileStream(...)
        Try
            Dim dlg As New SaveFileDialog()

            ' CheckFileExists is False because the export writes a new file. CheckPathExists still
            ' makes the dialog refuse a folder that does not exist.
            dlg.CheckFileExists = False
            dlg.AddExtension = True
            dlg.CheckPathExists = True
            dlg.CreatePrompt = False
            dlg.DefaultExt = "xml"
            dlg.Filter = "XML-files (*.xml)|*.xml"
            ' Opens in the folder last used for export. The same setting also sets the start
            ' folder for import, but only a successful export updates it.
            dlg.InitialDirectory = My.Settings.HMapConfigDirectory_XmlExport
            dlg.OverwritePrompt = True
            Dim res As DialogResult = dlg.ShowDialog
            ' Exit Try jumps straight to the Finally. A cancelled dialog writes nothing and shows
            ' no message.
            If res <> Windows.Forms.DialogResult.OK Then
                Exit Try
            End If
            Dim myFilename As String = dlg.FileName

            ' OverwritePrompt has already asked the user to confirm replacing the file. The old
            ' file is deleted here because FileMode.CreateNew below throws an IOException if the
            ' file still exists.
            If My.Computer.FileSystem.FileExists(myFilename) Then
                My.Computer.FileSystem.DeleteFile(myFilename)
            End If

            ' Continues only if the target is now absent. Otherwise the Else branch reports it and
            ' nothing is written.
            If Not My.Computer.FileSystem.FileExists(myFilename) Then
                ' GetParentPath gives the folder of the chosen file. For example, a name ending in
                ' \Cfg\hmap.xml gives the path up to \Cfg.
                Dim mydir As String = My.Computer.FileSystem.GetParentPath(dlg.FileName)
                ' CreateDirectory also creates any missing intermediate folders. The check after
                ' it catches the case where the folder still does not exist.
                If Not My.Computer.FileSystem.DirectoryExists(mydir) Then
                    My.Computer.FileSystem.CreateDirectory(mydir)
                End If
                If My.Computer.FileSystem.DirectoryExists(mydir) Then
                    ' The serializer writes each public field of HMapAllConfig and, inside each
                    ' group, each public read-write instance property. Shared properties are
                    ' skipped. A property whose value equals its DefaultValue attribute is left
                    ' out of the file.
                    myserializer = New System.Xml.Serialization.XmlSerializer(GetType(HMapAllConfig))
                    ' CreateNew, together with the delete above, ensures this stream starts on an
                    ' empty file.
                    myFile = New IO.FileStream(myFilename, IO.FileMode.CreateNew)

                    ' Serialize calls every getter. When the VerkehrDB module is absent, the
                    ' HMapSettings_VerkehrDBInterface getters return their fallbacks ("", 1 or
                    ' True), and these fallbacks are what ends up in the file.
                    Call myserializer.Serialize(myFile, myHMapSettingsAll)
                    ' The folder is remembered only after Serialize returned without error. It is
                    ' not saved here; it reaches the settings file with the next My.Settings.Save,
                    ' such as the one after a grid edit or an import.
                    My.Settings.HMapConfigDirectory_XmlExport = mydir
                Else
                    ' Shown when CreateDirectory ran without error but the folder still cannot be
                    ' found. Nothing is written.
                    MsgBox("Verzeichnis '" & mydir & "' existiert nicht und kann nicht angelegt werden, Funktion wurde abgebrochen")
                End If
            Else
                ' Reached when the file is still there after the delete step. Nothing is written.
                MsgBox("Datei existiert bereits und kann nicht überschrieben werden, Funktion wurde abgebrochen")
            End If

        Catch ex As Exception
            ' Catches everything: errors from the serializer, the file system and the getters
            ' alike. The exception's message is appended so the user sees the cause.
            MsgBox("Unbekannter Fehler bei Export der HMap-ConfigDaten" & vbCrLf & ex.Message)
        Finally
            ' Releases the file handle on success, error and cancel alike. On cancel and before
            ' the stream is opened, myFile is Nothing and this is skipped.
            If myFile IsNot Nothing Then myFile.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Import: picks an existing XML file and deserializes it into a new HMapAllConfig.
    ''' XmlSerializer assigns each property it finds, so each group's setter writes the value into
    ''' My.Settings, with the same checks and messages as a grid edit. The result's effect lies in
    ''' those setter writes. After that, the settings are saved and the grid is refreshed.
    ''' </summary>
    Private Sub CMD_ConfigImportFromFile_Click(sender As Object, e As EventArgs) Handles CMD_ConfigImportFromFile.Click
        ' This instance is replaced by the result of Deserialize. It matters only as the declared
        ' type.
        Dim myHMapSettingsAll As New HMapAllConfig
        Dim myserializer As System.Xml.Serialization.XmlSerializer
        ' Declared outside the Try for the same reason as in the export handler: the Finally must
        ' be able to close it.
        Dim myFile As IO.FileStream = Nothing        ' must use that ELSE  Dim myFile As New IO.FileStream(...)
        Try
            Dim dlg As New OpenFileDialog()
            ' The dialog refuses names of files that do not exist. The FileExists test below still
            ' guards against a file removed after the dialog closed.
            dlg.CheckFileExists = True
            dlg.AddExtension = True
            dlg.CheckPathExists = True
            dlg.DefaultExt = "xml"
            dlg.Filter = "XML-files (*.xml)|*.xml"
            ' Starts in the folder remembered from the last export. Importing does not change that
            ' setting.
            dlg.InitialDirectory = My.Settings.HMapConfigDirectory_XmlExport
            Dim res As DialogResult = dlg.ShowDialog
            If res <> Windows.Forms.DialogResult.OK Then
                Exit Try
            End If

            Dim myFilename As String = dlg.FileName
            If My.Computer.FileSystem.FileExists(myFilename) Then

                myserializer = New System.Xml.Serialization.XmlSerializer(GetType(HMapAllConfig))
                ' FileMode.Open throws if the file is locked or gone. That exception goes to the
                ' Catch, and no setter has run yet.
                myFile = New IO.FileStream(myFilename, IO.FileMode.Open)
                ' Each element present in the XML leads to one setter call, in the order the
                ' elements appear. Elements left out, for example values that equalled their
                ' DefaultValue at export, leave the current setting unchanged. A setter that
                ' refuses a value shows its message during the import and keeps the old value.
                myHMapSettingsAll = myserializer.Deserialize(myFile)
                ' Saves the values the setters have just written, so the import persists even if
                ' nothing is edited afterwards.
                My.Settings.Save()
                ' Calls the selection handler directly; its arguments are ignored. A fresh object
                ' for the current combo entry is placed in the grid, so the grid shows the
                ' imported values.
                COMB_HMapProperties_SelectedValueChanged(Nothing, Nothing)
            Else
                MsgBox("Datei existiert nicht, Funktion wurde abgebrochen")
            End If

        Catch ex As Exception
            ' Covers malformed XML, which the serializer reports as an exception, as well as file
            ' errors.
            MsgBox("Unbekannter Fehler bei Import der HMap-ConfigDaten" & vbCrLf & ex.Message)
        Finally
            ' Closes the stream on all paths. It is still Nothing if the dialog was cancelled or
            ' the file check failed.
            If myFile IsNot Nothing Then myFile.Close()
        End Try
    End Sub

#Region "CONFIG classes, don't delete this"

    ''' <summary>
    ''' General settings: symbol folders, height format, template and configuration files, DKM
    ''' import, extension switches and grid display options. Every property goes straight through to
    ''' My.Settings, so two instances of this class always show the same values. Several setters
    ''' store the value first and only warn afterwards, so a doubtful path stays saved.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_allgemein

        ''' <summary>
        ''' Stores the value before testing it. Nothing, or a path for which HMapDirName does not
        ''' give an existing folder, leads to a warning, but the value stays stored.
        ''' </summary>
        <DisplayName("Symbolverzeichnis"), Description("Basisverzeichnis aller HMap-Symbole (Unterverzeichnisse erlaubt)"), Category("Symbole")>
        Public Property SymbolDir As String
            Get
                Return My.Settings.HMapSymbolDir
            End Get
            Set(value As String)
                My.Settings.HMapSymbolDir = value
                ' OrElse stops on Nothing, so HMapDirName is not called with Nothing in this
                ' setter.
                If value Is Nothing OrElse Not My.Computer.FileSystem.DirectoryExists(HMapDirName(value)) Then
                    MsgBox("WARNUNG: Angegebenes Verzeichnis existiert nicht")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Blank or whitespace is stored without any check or message. Only a non-blank value is
        ''' tested for an existing folder, and a failed test warns but keeps the value.
        ''' </summary>
        <DisplayName("Symbolverzeichnis vorrangig"), Description("Basisverzeichnis von HMap-Symbolen (vorranging zu obigem 'Symbolverzeichnis'). Bei gleichnamigen Symbolen werden die hier gefundenen Dateinamen verwendet"), Category("Symbole")>
        Public Property SymbolDirPreferred As String
            Get
                Return My.Settings.HMapSymbolDirPreferred
            End Get
            Set(value As String)
                My.Settings.HMapSymbolDirPreferred = value
                If String.IsNullOrWhiteSpace(value) Then
                Else
                    If Not My.Computer.FileSystem.DirectoryExists(HMapDirName(value)) Then
                        MsgBox("WARNUNG: Angegebenes Verzeichnis existiert nicht")
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Negative values are dropped without a message. For example, -1 keeps the previous count,
        ''' while 0 and 3 are stored.
        ''' </summary>
        <DisplayName("HOEHE_Dezimalstellen"), Description("Anzahl der Dezimalstellen für Höhenangaben in der Zeichnung"), Category("Symbole")>
        Public Property Pnt_HeightDecPlaces As Short
            Get
                Return My.Settings.HMapPnt_HeightDecPlaces
            End Get
            Set(value As Short)
                If value >= 0 Then
                    My.Settings.HMapPnt_HeightDecPlaces = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Because the separator is a string, more than one character is allowed. For example, " ,"
        ''' is stored as "," after trimming.
        ''' </summary>
        <DisplayName("HOEHE_Dezimalzeichen"), Description("Dezimaltrennzeichen"), Category("Symbole")>
        Public Property Pnt_HeightDecSep As String
            Get
                Return My.Settings.HMapPnt_HeightDecSep
            End Get
            Set(value As String)
                ' Nothing, "" or only whitespace is refused with a message, and the old separator
                ' is kept. Accepted values are stored trimmed.
                If value IsNot Nothing AndAlso value.Trim.Length > 0 Then
                    My.Settings.HMapPnt_HeightDecSep = value.Trim
                Else
                    MsgBox("Angegebenes Zeichnen als Dezimaltrennung nicht gültig")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Stores the value first. Existence is tested on HMapFileName(value), while the .DWT
        ''' extension is tested on the raw value in upper case. So "Base.dwt" passes the extension
        ''' test, and "Base.dwg" leads to the warning but stays stored.
        ''' </summary>
        <DisplayName("Vorlagendatei"), Description("Startdatei für leere Zeichnung, um mit gewünschten Voreinstellungen beginnen zu können oder Definitionen wie z.B. Bemassungsstil nachladen zu können"), Category("Dateien")>
        Public Property TemplateFile As String
            Get
                Return My.Settings.HMapTemplateFile
            End Get
            Set(value As String)
                My.Settings.HMapTemplateFile = value
                ' OrElse makes Nothing warn before either file test, so neither HMapFileName nor
                ' ToUpper runs on Nothing.
                If value Is Nothing OrElse Not My.Computer.FileSystem.FileExists(HMapFileName(value)) OrElse Not value.ToUpper.EndsWith(".DWT") Then
                    MsgBox("WARNUNG: angegebene Datei existiert nicht oder ist keine Vorlagendatei")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Unlike TemplateFile, both the existence test and the .CFG extension test use the name
        ''' returned by HMapDirName. The value is stored before the test, so a wrong file leads only
        ''' to a warning.
        ''' </summary>
        <DisplayName("Symbol-Funktionsdatei"), Description("HMap-Konfigurationsdatei für spezielles Verhalten von Symbolen (z.b. automatisches Ausrichten an einer Linie)"), Category("Dateien")>
        Public Property SymbCfgFile As String
            Get
                Return My.Settings.HMapConfigFile_AutoRotate
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_AutoRotate = value
                Dim my1name = HMapDirName(value)
                If value Is Nothing OrElse Not My.Computer.FileSystem.FileExists(my1name) OrElse Not my1name.ToUpper.EndsWith(".CFG") Then
                    MsgBox("WARNUNG: angegebene Datei existiert nicht oder ist keine HMap-Konfigurationsdatei")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same rules as the symbol function file, written to its own settings key. The name must
        ''' resolve to an existing .CFG file in any letter case, or a warning is shown after
        ''' storing.
        ''' </summary>
        <DisplayName("Symbol-Rotationsdatei"), Description("HMap-Konfigurationsdatei für Drehungs-Verhalten von Symbolen (z.b. Anpassen an Ansicht, BKS, WKS)"), Category("Dateien")>
        Public Property SymbViewRotate As String
            Get
                Return My.Settings.HMapConfigFile_SymbViewRotate
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_SymbViewRotate = value
                Dim my1name = HMapDirName(value)
                If value Is Nothing OrElse Not My.Computer.FileSystem.FileExists(my1name) OrElse Not my1name.ToUpper.EndsWith(".CFG") Then
                    MsgBox("WARNUNG: angegebene Datei existiert nicht oder ist keine HMap-Konfigurationsdatei")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same store-then-warn pattern as the two .CFG files above, for the text-readable
        ''' configuration file.
        ''' </summary>
        <DisplayName("Text-Lesbar Konfigurationsdatei"), Description("HMap-Konfigurationsdatei für die Einstellungen Texten und Attributen bei Aufruf der Text-Lesbar Funktion"), Category("Dateien")>
        Public Property TextLesbarFile As String
            Get
                Return My.Settings.HMapConfigFile_Textlesbar
            End Get
            Set(value As String)
                My.Settings.HMapConfigFile_Textlesbar = value
                Dim my1name = HMapDirName(value)
                If value Is Nothing OrElse Not My.Computer.FileSystem.FileExists(my1name) OrElse Not my1name.ToUpper.EndsWith(".CFG") Then
                    MsgBox("WARNUNG: angegebene Datei existiert nicht oder ist keine HMap-Konfigurationsdatei")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Plain switch stored as given. No check is needed for a Boolean.
        ''' </summary>
        <DisplayName("DkmImport TempFileReplace"), Description("wenn eine DKM (DXF)-Konvertierung durchgeführt wird, dann temporäre Dxf-Datei (*EntsOnly.DXF) automatisch ersetzen"), Category("DKM-Import")>
        Public Property DKMImport_AutoReplaceFile As Boolean
            Get
                Return My.Settings.HMapDkmImport_AutoReplace
            End Get
            Set(value As Boolean)
                My.Settings.HMapDkmImport_AutoReplace = value
            End Set
        End Property
        ''' <summary>
        ''' The ReadOnly attribute makes the grid show this value without letting the user edit it,
        ''' so the setter runs only from code or from an XML import. It stores only a changed value
        ''' and shows the restart message first. Importing the value already stored does nothing.
        ''' </summary>
        <DisplayName("Valis Interface aktivieren"), Description("ob Valis Interface aktiviert oder deaktiviert sein soll"), Category("X_EXTENSIONS"), [ReadOnly](True)>
        Public Property ValisInterfaceEnable As Boolean
            Get
                Return My.Settings.ModuleUse_Valis
            End Get
            Set(value As Boolean)
                If value <> My.Settings.ModuleUse_Valis Then
                    MsgBox("Neustart von HMap erfolderlich")
                    My.Settings.ModuleUse_Valis = value

                End If
            End Set
        End Property
        ''' <summary>
        ''' Same read-only and change-only behaviour as the Valis switch. Each real change shows the
        ''' restart message once.
        ''' </summary>
        <DisplayName("HMap-Autograf Interface aktivieren"), Description("ob HMap-Autograf Interface aktiviert oder deaktiviert sein soll"), Category("X_EXTENSIONS"), [ReadOnly](True)>
        Public Property AutografInterfaceEnable As Boolean
            Get
                Return My.Settings.ModuleUse_Autograf
            End Get
            Set(value As Boolean)
                If value <> My.Settings.ModuleUse_Autograf Then
                    MsgBox("Neustart von HMap erfolderlich")
                    My.Settings.ModuleUse_Autograf = value

                End If
            End Set
        End Property
        ''' <summary>
        ''' Accepts -1 or any value from 0 up. For example, -2 is refused with a message and the old
        ''' count stays, while 4 is stored.
        ''' </summary>
        <DisplayName("Anzeige Dezimalstellen Rechtswert/Hochwert"), Description("Anzahl der Dezimalstellen fuer Rechts-/Hochwertangaben (nur die Anzeige im Eigenschaftsfenster wird dadurch beeinflußt!)" _
 & vbCrLf & "Die Einstellung '-1' bedeutet gesamte Dezimalstellenanzahl/ungekürzt."), Category("HMap-Eigenschaftsfenster")>
        Public Property PropGrid_XYDecPlaces As Short
            Get
                Return My.Settings.HMapPnt_XYDecPlaces_PropGrid
            End Get
            Set(value As Short)
                ' Short cannot hold values beyond its range, so only negatives other than -1 reach
                ' the Else branch.
                If value >= 0 OrElse value = -1 Then
                    My.Settings.HMapPnt_XYDecPlaces_PropGrid = value
                Else
                    MsgBox("Wert nicht zulässig, -1 oder Anzahl der Dezimalstellen als positive ganze Zahl")
                End If

            End Set
        End Property
        ''' <summary>
        ''' Same range rule as the X/Y display places: -1 or zero and up are stored, any other
        ''' negative number is refused with a message.
        ''' </summary>
        <DisplayName("Anzeige Dezimalstellen Höhe"), Description("Anzahl der Dezimalstellen fuer Punkthöhenangaben (nur die Anzeige im Eigenschaftsfenster wird dadurch beeinflußt!)" _
 & vbCrLf & "Die Einstellung '-1' bedeutet gesamte Dezimalstellenanzahl/ungekürzt."), Category("HMap-Eigenschaftsfenster")>
        Public Property PropGrid_ZDecPlaces As Short
            Get
                Return My.Settings.HMapPnt_ZDecPlaces_PropGrid
            End Get
            Set(value As Short)
                If value >= 0 OrElse value = -1 Then
                    My.Settings.HMapPnt_ZDecPlaces_PropGrid = value
                Else
                    MsgBox("Wert nicht zulässig, -1 oder Anzahl der Dezimalstellen als positive ganze Zahl")
                End If

            End Set
        End Property
        ''' <summary>
        ''' The attached converter limits grid editing to a drop-down of two formats. The grid shows
        ''' the German labels, while the setting holds the .NET format strings; for example,
        ''' "dd.MM.yyyy" is shown as "TT.MM.JJJJ". The setter itself stores any string, including
        ''' one from an XML import.
        ''' </summary>
        <DisplayName("Anzeige Datum"), Description("Formatierung für Datumsfeld, wenn diese in Attribute geschrieben werden"), Category("HMap-Eigenschaftsfenster"), TypeConverter(GetType(DateFormatTypeConverter))>
        Public Property PropGrid_FormatDatum As String
            Get
                Return My.Settings.HMap_DateFormat
            End Get
            Set(value As String)
                My.Settings.HMap_DateFormat = value
            End Set
        End Property
        ''' <summary>
        ''' Converts between the stored date format strings and their display labels for the grid.
        ''' The two arrays are parallel: the same index pairs a format with its label. A new format
        ''' must be added to both arrays at the same position, and both arrays must stay the same
        ''' length, because the loops take their bounds from pValuesToUse.
        ''' </summary>
        Public Class DateFormatTypeConverter
            Inherits StringConverter

            ''' <summary>
            ''' Format strings actually stored in My.Settings.HMap_DateFormat.
            ''' </summary>
            Private pValuesToUse() As String = {"dd.MM.yyyy", "yyyy-MM-dd"}
            ''' <summary>
            ''' Labels the user sees, where T, J and M stand in for day, year and month.
            ''' </summary>
            Private pValuesToShow() As String = {"TT.MM.JJJJ", "JJJJ-MM-TT"}

            Private pColl As Collection


            ''' <summary>
            ''' True makes the grid offer a drop-down list for this property.
            ''' </summary>
            Public Overrides Function GetStandardValuesSupported(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            ''' <summary>
            ''' True limits the property to the listed values; free text cannot be typed in the
            ''' grid.
            ''' </summary>
            Public Overrides Function GetStandardValuesExclusive(context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function

            ''' <summary>
            ''' Returns the stored format strings, not the labels. The grid passes each one through
            ''' ConvertTo to show its label in the drop-down.
            ''' </summary>
            Overloads Overrides Function GetStandardValues(context As ITypeDescriptorContext) As TypeConverter.StandardValuesCollection

                ' Provide a list of standard values.
                GetStandardValues = New TypeConverter.StandardValuesCollection(pValuesToUse)

            End Function

            ''' <summary>
            ''' Turns a label chosen in the grid back into the format string to store. For example,
            ''' "JJJJ-MM-TT" matches index 1 and gives "yyyy-MM-dd".
            ''' </summary>
            Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
                Dim rVal As String = "DefByWidth"
                Dim afound As Boolean = False
                ' The bounds of pValuesToUse also index pValuesToShow, which relies on both arrays
                ' having the same length.
                For i = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(i) = CStr(value) Then
                        rVal = pValuesToUse(i).ToString
                        afound = True
                        Exit For
                    End If
                Next
                Return rVal
            End Function
            ''' <summary>
            ''' Turns a stored format into its label by finding its index in pValuesToUse; for
            ''' example, "dd.MM.yyyy" gives "TT.MM.JJJJ". Value is compared as Object, which leads
            ''' to a late-bound string comparison. A stored format that is not in the list, such as
            ''' one imported from XML, is shown as an empty string.
            ''' </summary>
            Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
                Dim rVal As String = ""
                Dim afound As Boolean = False
                For i = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToUse(i) = value Then
                        rVal = pValuesToShow(i)
                        afound = True
                        Exit For
                    End If
                Next
                Return rVal
            End Function
        End Class
    End Class

    ''' <summary>
    ''' Symbol and layer names for parcel numbers and the hectare grid. Every setter needs at least
    ''' one character: Nothing and "" are refused with a message and the stored name stays.
    ''' Whitespace such as " " is accepted, because only the length is checked. Editing any property
    ''' of this group makes the grid handler also call setVlxSettings.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_SymbolDefs

        ' Symbole des Grundstücks
        <Browsable(True)> <DefaultValue("")> <DisplayName("Symbolname GNR-einzeilig")> <Description("Symbolname für Grundstücksnummer einzeilig")> <Category("Symbol Grundstk")> Public Property SymbName_Gnr1zeilig As String
            Get
                Return My.Settings.HMapSymbName_Gnr1zeilig
            End Get
            Set(value As String)
                ' Nothing is tested before Length, which keeps Length from being read on Nothing;
                ' "A" is stored, "" is refused.
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbName_Gnr1zeilig = value
                Else
                    MsgBox("Symbolname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbName_Gnr1zeilig
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same non-empty rule, for the two-line parcel number symbol.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Symbolname GNR-zweizeilig")> <Description("Symbolname für Grundstücksnummer zweizeilig")> <Category("Symbol Grundstk")> Public Property SymbName_Gnr2zeilig As String
            Get
                Return My.Settings.HMapSymbName_Gnr2zeilig
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbName_Gnr2zeilig = value
                Else
                    MsgBox("Symbolname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbName_Gnr2zeilig
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same non-empty rule, stored under its own key for the boundary cadastre variant of the
        ''' one-line symbol.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Symbolname GNR-einzeilig GK")> <Description("Symbolname für Grundstücksnummer einzeilig - Grenzkataster")> <Category("Symbol Grundstk")> Public Property SymbName_Gnr1zeiligGK As String
            Get
                Return My.Settings.HMapSymbName_Gnr1zeiligGK
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbName_Gnr1zeiligGK = value
                Else
                    MsgBox("Symbolname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbName_Gnr1zeiligGK
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same non-empty rule, for the two-line boundary cadastre symbol.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Symbolname GNR-zweizeilig GK")> <Description("Symbolname für Grundstücksnummer zweizeilig - Grenzkataster")> <Category("Symbol Grundstk")> Public Property SymbName_Gnr2zeiligGK As String
            Get
                Return My.Settings.HMapSymbName_Gnr2zeiligGK
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbName_Gnr2zeiligGK = value
                Else
                    MsgBox("Symbolname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbName_Gnr2zeiligGK
                End If
            End Set
        End Property
        ''' <summary>
        ''' First of the layer names in this group. Its category shows it under "Layer Grundstk",
        ''' apart from the symbol names. The message says layer name, but the rule is the same: at
        ''' least one character.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Layer GNR")> <Description("Layer für Grundstücksnummern")> <Category("Layer Grundstk")> Public Property SymbLayer_Gnr As String
            Get
                Return My.Settings.HMapSymbLayer_Gnr
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbLayer_Gnr = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbLayer_Gnr
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same non-empty rule, for the owner label layer.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Layer Eigentümer")> <Description("Layer für Eigentümerbeschriftung")> <Category("Layer Grundstk")> Public Property SymbLayer_Eigentuemer As String
            Get
                Return My.Settings.HMapSymbLayer_Eigentuemer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbLayer_Eigentuemer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbLayer_Eigentuemer
                End If
            End Set
        End Property

        ' Symbole des Hektarnetzes
        <Browsable(True)> <DefaultValue("")> <DisplayName("Symbolname Hektarnetz-Pkt")> <Description("Symbolname für Hektarnetz-Punkt")> <Category("Symbol Hektarnetz")> Public Property SymbName_HektMark As String
            Get
                ' Hectare-grid settings follow the same pattern. Each get reads My.Settings again,
                ' so a refreshed grid shows imported values at once.
                Return My.Settings.HMapSymbName_HektMark
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbName_HektMark = value
                Else
                    MsgBox("Symbolname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbName_HektMark
                End If
            End Set
        End Property
        ''' <summary>
        ''' Symbol name for the hectare-grid label. At least one character is required.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Symbolname Hektarnetz-Beschriftung")> <Description("Symbolname für Hektarnetz-Beschriftung")> <Category("Symbol Hektarnetz")> Public Property SymbName_HektText As String
            Get
                Return My.Settings.HMapSymbName_HektText
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbName_HektText = value
                Else
                    MsgBox("Symbolname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbName_HektText
                End If
            End Set
        End Property
        ''' <summary>
        ''' Layer for the hectare-grid point symbol. Nothing or "" is refused with a message.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Layer Hektarnetz-Pkt")> <Description("Layer für Hektarnetz-Punkt")> <Category("Layer Hektarnetz")> Public Property SymbLayer_HektMark As String
            Get
                Return My.Settings.HMapSymbLayer_HektMark
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbLayer_HektMark = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbLayer_HektMark
                End If
            End Set
        End Property
        ''' <summary>
        ''' Layer for the hectare-grid label. It is checked like every layer name in this class.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Layer Hektarnetz-Beschriftung")> <Description("Layer für Hektarnetz-Beschriftung")> <Category("Layer Hektarnetz")> Public Property SymbLayer_HektText As String
            Get
                Return My.Settings.HMapSymbLayer_HektText
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSymbLayer_HektText = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSymbLayer_HektText
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Layer settings for the signature lines of embankments, walls, fences and stairs. Each kind
    ''' has a layer name that must not be empty and a layer color that must lie between 1 and 255. A
    ''' refused value shows a message and leaves My.Settings unchanged.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_Signatur
        <Browsable(True)> <DefaultValue("")> <DisplayName("Böschungslinien Layername")> <Description("Layername für Signaturlinien der Böschung")> <Category("Böschung")> Public Property HMapSig_BoeschSigLineLayer As String
            Get
                Return My.Settings.HMapSig_BoeschSigLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSig_BoeschSigLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_BoeschSigLineLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color check: for example, 7 and 255 are stored, while 0, 256 or -5 are refused.
        ''' DefaultValue 0 lies outside the accepted range, so the grid's reset to default is
        ''' refused by this setter.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Böschungslinien Layerfarbe")> <Description("Layerfarbe für Signaturlinien der Böschung")> <Category("Böschung")> Public Property HMapSig_BoeschSigLineLayerColor As Short
            Get
                Return My.Settings.HMapSig_BoeschSigLineLayerColor
            End Get
            Set(value As Short)
                ' Both ends are exclusive: value > 0 and value < 256 together allow exactly 1 to
                ' 255.
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapSig_BoeschSigLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_BoeschSigLineLayerColor
                End If
            End Set
        End Property
        ''' <summary>
        ''' Wall line layer name: at least one character, otherwise a message and no change.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Mauerlinien Layername")> <Description("Layername für Signaturlinien der Mauer")> <Category("Mauer")> Public Property HMapSig_MauerSigLineLayer As String
            Get
                Return My.Settings.HMapSig_MauerSigLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSig_MauerSigLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_MauerSigLineLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Wall line color, with the same 1 to 255 rule as the embankment color.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Mauerlinien Layerfarbe")> <Description("Layerfarbe für Signaturlinien der Mauer")> <Category("Mauer")> Public Property HMapSig_MauerSigLineLayerColor As Short
            Get
                Return My.Settings.HMapSig_MauerSigLineLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapSig_MauerSigLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_MauerSigLineLayerColor
                End If
            End Set
        End Property
        ''' <summary>
        ''' Fence line layer name, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Zaunlinien Layername")> <Description("Layername für Signaturlinien der Zaun")> <Category("Zaun")> Public Property HMapSig_ZaunSigLineLayer As String
            Get
                Return My.Settings.HMapSig_ZaunSigLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSig_ZaunSigLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_ZaunSigLineLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Fence line color: 1 to 255 is stored, anything else shows a message.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Zaunlinien Layerfarbe")> <Description("Layerfarbe für Signaturlinien der Zaun")> <Category("Zaun")> Public Property HMapSig_ZaunSigLineLayerColor As Short
            Get
                Return My.Settings.HMapSig_ZaunSigLineLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapSig_ZaunSigLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_ZaunSigLineLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stair line layer name, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Treppenlinien Layername")> <Description("Layername für Signaturlinien von Treppen")> <Category("Treppe")> Public Property HMapSig_TreppeSigLineLayer As String
            Get
                Return My.Settings.HMapSig_TreppeSigLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapSig_TreppeSigLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_TreppeSigLineLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Stair line color: 1 to 255, the same check as the other signature colors.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Treppenlinien Layerfarbe")> <Description("Layerfarbe für Signaturlinien von Treppen")> <Category("Treppe")> Public Property HMapSig_TreppeSigLineLayerColor As Short
            Get
                Return My.Settings.HMapSig_TreppeSigLineLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapSig_TreppeSigLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapSig_TreppeSigLineLayerColor
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Dimension settings: layer, color, whether dimensions use the active layer, and three
    ''' dimension style names. The style names have non-empty DefaultValue attributes. The grid
    ''' shows a value in bold when it differs from its default, and the XML export leaves out a
    ''' value equal to its default, so an import keeps the target's current style name for that
    ''' entry.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_Bemassung

        ''' <summary>
        ''' Dimension layer name; Nothing or "" is refused and the stored name stays.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Bemassung Layername")> <Description("Bemassung für Bemassung")> <Category("Bemassung")> Public Property HMapDim_Layer As String
            Get
                Return My.Settings.HMapDim_Layer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapDim_Layer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapDim_Layer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Dimension layer color; 1 to 255 is accepted.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Bemassung Layerfarbe")> <Description("Layerfarbe für Bemassung")> <Category("Bemassung")> Public Property HMapDim_LayerColor As Short
            Get
                Return My.Settings.HMapDim_LayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapDim_LayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapDim_LayerColor
                End If
            End Set
        End Property
        ''' <summary>
        ''' Plain switch stored as given, with no check.
        ''' </summary>
        <Browsable(True)> <DefaultValue(False)> <DisplayName("Bemassung auf aktivenLayer")> <Description("Bemassung auf aktiven Layer legen oder auf Bemassungslayer")> <Category("Bemassung")> Public Property HMapDim_OnActiveLayer As Boolean
            Get
                Return My.Settings.HMapDim_OnActiveLayer
            End Get
            Set(value As Boolean)
                My.Settings.HMapDim_OnActiveLayer = value
            End Set
        End Property
        ''' <summary>
        ''' Style name for running dimensions; it must not be empty. When it equals "HMap_Lauf_01",
        ''' the XML export leaves it out.
        ''' </summary>
        <Browsable(True)> <DefaultValue("HMap_Lauf_01")> <DisplayName("BemassungsStil Laufmass")> <Description("BemassungsStil Laufmass")> <Category("Bemassung")> Public Property HMapDim_StyleNameLaufmass As String
            Get
                Return My.Settings.HMapDim_StyleNameLaufmass
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapDim_StyleNameLaufmass = value
                Else
                    MsgBox("Stilname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapDim_StyleNameLaufmass
                End If
            End Set
        End Property
        ''' <summary>
        ''' Style name for "Sperrmass" dimensions; the same rules as above, with default
        ''' "HMap_Sperr_01".
        ''' </summary>
        <Browsable(True)> <DefaultValue("HMap_Sperr_01")> <DisplayName("BemassungsStil Sperrmass")> <Description("BemassungsStil Sperrmass")> <Category("Bemassung")> Public Property HMapDim_StyleNameSperrmass As String
            Get
                Return My.Settings.HMapDim_StyleNameSperrmass
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapDim_StyleNameSperrmass = value
                Else
                    MsgBox("Stilname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapDim_StyleNameSperrmass
                End If
            End Set
        End Property
        ''' <summary>
        ''' Style name for right-angle dimensions; the same rules, with default "HMap_Rechtw_01".
        ''' </summary>
        <Browsable(True)> <DefaultValue("HMap_Rechtw_01")> <DisplayName("BemassungsStil RechtWinkelMass")> <Description("BemassungsStil RechtWinkelMass")> <Category("Bemassung")> Public Property HMapDim_StyleNameRechtWinkelMass As String
            Get
                Return My.Settings.HMapDim_StyleNameRechtWinkelMass
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapDim_StyleNameRechtWinkelMass = value
                Else
                    MsgBox("Stilname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapDim_StyleNameRechtWinkelMass
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Profile and elevation plan settings. This is the largest group, using the same rules: layer,
    ''' block and style names must not be empty, and colors must lie between 1 and 255. Exceptions
    ''' are the section point filter and block name, where blank is allowed and stored as "", and
    ''' the block position and Y offset, which are stored without any range check. Booleans are
    ''' stored as given.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_Profile

        ''' <summary>
        ''' Layer for the X and Y axis lines; the non-empty rule applies.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Achslinien Layername")> <Description("Layername für Achsen X und Y")> <Category("Diagramm-Achse")>
        Public Property HMapPro_AxisLineLayer As String
            Get
                Return My.Settings.HMapPro_AxisLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisLineLayer
                End If
            End Set
        End Property

        ''' <summary>
        ''' Axis line color, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Achslinien Layerfarbe")> <Description("Layerfarbe für Achsen X und Y")> <Category("Diagramm-Achse")> Public Property HMapPro_AxisLineLayerColor As Short
            Get
                Return My.Settings.HMapPro_AxisLineLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_AxisLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisLineLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for the axis scale labels; it must not be empty.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Skala-Beschriftung Layername")> <Description("Layername für Skala")> <Category("Diagramm-Achse")> Public Property HMapPro_AxisTicsLayer As String
            Get
                Return My.Settings.HMapPro_AxisTicsLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisTicsLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisTicsLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color of the scale label layer; 0 or 256 is refused with a message.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Skala-Beschriftung Layerfarbe")> <Description("Layerfarbe für Skala")> <Category("Diagramm-Achse")> Public Property HMapPro_AxisTicsLayerColor As Short
            Get
                Return My.Settings.HMapPro_AxisTicsLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_AxisTicsLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisTicsLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for the X grid lines, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Rasterlinien X Layername")> <Description("Layername für Rasterlinien X")> <Category("Diagramm-Raster")> Public Property HMapPro_PntLineRasterX_Layer As String
            Get
                Return My.Settings.HMapPro_PntLineRasterX_Layer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PntLineRasterX_Layer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntLineRasterX_Layer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color of the X grid lines, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Rasterlinien X Layerfarbe")> <Description("Layerfarbe für Rasterlinien X")> <Category("Diagramm-Raster")> Public Property HMapPro_PntLineRasterX_LayerColor As Short
            Get
                Return My.Settings.HMapPro_PntLineRasterX_LayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_PntLineRasterX_LayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntLineRasterX_LayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for the Y grid lines, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Rasterlinien Y Layername")> <Description("Layername für Rasterlinien Y")> <Category("Diagramm-Raster")> Public Property HMapPro_PntLineRasterY_Layer As String
            Get
                Return My.Settings.HMapPro_PntLineRasterY_Layer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PntLineRasterY_Layer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntLineRasterY_Layer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color of the Y grid lines, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Rasterlinien Y Layerfarbe")> <Description("Layerfarbe für Rasterlinien Y")> <Category("Diagramm-Raster")> Public Property HMapPro_PntLineRasterY_LayerColor As Short
            Get
                Return My.Settings.HMapPro_PntLineRasterY_LayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_PntLineRasterY_LayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntLineRasterY_LayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Block name for labelling DGM points in the band; it needs at least one character.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Punktbeschriftung DGM Blockname")> <Description("Blockname für Punktbeschriftung für DGM Punkte")> <Category("Diagramm-Band")> Public Property HMapPro_AxisPntXBlockName As String
            Get
                Return My.Settings.HMapPro_AxisPntXBlockName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisPntXBlockName = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisPntXBlockName
                End If
            End Set
        End Property
        ''' <summary>
        ''' Layer for the DGM point labels, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Punktbeschriftung DGM Layername")> <Description("Layername für Punktbeschriftung für DGM")> <Category("Diagramm-Band")> Public Property HMapPro_ProfTextLayer As String
            Get
                Return My.Settings.HMapPro_ProfTextLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_ProfTextLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfTextLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color for the DGM point labels, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Punktbeschriftung DGM Layerfarbe")> <Description("Layerfarbe für Punktbeschriftung für DGM")> <Category("Diagramm-Band")> Public Property HMapPro_ProfTextLayerColor As Short
            Get
                Return My.Settings.HMapPro_ProfTextLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_ProfTextLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfTextLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Block name for LTG point labels; it is stored under the settings key
        ''' HMapPro_AxisPntXBlockName2.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Punktbeschriftung LTG Blockname")> <Description("Blockname für Punktbeschriftung X für LTG Punkte")> <Category("Diagramm-Band")> Public Property HMapPro_AxisPntXBlockNameLTG As String
            Get
                Return My.Settings.HMapPro_AxisPntXBlockName2
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisPntXBlockName2 = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisPntXBlockName2
                End If
            End Set
        End Property
        ''' <summary>
        ''' Layer for the LTG point labels; it must not be empty.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Punktbeschriftung LTG Layername")> <Description("Layername für Punktbeschriftung für LTG")> <Category("Diagramm-Band")> Public Property HMapPro_ProfTextLayerLTG As String
            Get
                Return My.Settings.HMapPro_ProfTextLayerLTG
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_ProfTextLayerLTG = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfTextLayerLTG
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color for the LTG point labels, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Punktbeschriftung LTG Layerfarbe")> <Description("Layerfarbe für Punktbeschriftung für LTG")> <Category("Diagramm-Band")> Public Property HMapPro_ProfTextLayerColorLTG As Short
            Get
                Return My.Settings.HMapPro_ProfTextLayerColorLTG
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_ProfTextLayerColorLTG = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfTextLayerColorLTG
                End If
            End Set
        End Property

        ''' <summary>
        ''' Block name for interval labels; it is stored under HMapPro_AxisPntXBlockNameINTERVAL.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Punktbeschriftung INTERVALL Blockname")> <Description("Blockname für Punktbeschriftung X für Intervall_Beschriftung")> <Category("Diagramm-Band")> Public Property HMapPro_AxisPntXBlockNameINT As String
            Get
                Return My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisPntXBlockNameINTERVAL = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisPntXBlockNameINTERVAL
                End If
            End Set
        End Property
        ''' <summary>
        ''' Layer for the interval labels, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Punktbeschriftung INTERVALL Layername")> <Description("Layername für Punktbeschriftung für INTERVALL")> <Category("Diagramm-Band")> Public Property HMapPro_ProfTextLayerINT As String
            Get
                Return My.Settings.HMapPro_ProfTextLayerINT
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_ProfTextLayerINT = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfTextLayerINT
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color for the interval labels, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Punktbeschriftung INTERVALL Layerfarbe")> <Description("Layerfarbe für Punktbeschriftung für INTERVALL")> <Category("Diagramm-Band")> Public Property HMapPro_ProfTextLayerColorINT As Short
            Get
                Return My.Settings.HMapPro_ProfTextLayerColorINT
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_ProfTextLayerColorINT = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfTextLayerColorINT
                End If
            End Set
        End Property

        ''' <summary>
        ''' Browsable(False) hides this property from the grid. XmlSerializer does not use that
        ''' attribute, so the value is still exported and imported like the others.
        ''' </summary>
        <Browsable(False)> <DefaultValue("")> <DisplayName("Punktbeschriftung Y Blockname")> <Description("Blockname für Punktbeschriftung Y")> <Category("ProfilLinie")> Public Property HMapPro_AxisPntYBlockName As String
            Get
                Return My.Settings.HMapPro_AxisPntYBlockName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisPntYBlockName = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisPntYBlockName
                End If
            End Set
        End Property
        ''' <summary>
        ''' Block name for the X scale labels; it needs at least one character.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Skalabeschriftung X Blockname")> <Description("Blockname für Skala X")> <Category("Diagramm-Achse")> Public Property HMapPro_AxisTicsXBlockName As String
            Get
                Return My.Settings.HMapPro_AxisTicsXBlockName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisTicsXBlockName = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisTicsXBlockName
                End If
            End Set
        End Property
        ''' <summary>
        ''' Block name for the Y scale labels; the same non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Skalabeschriftung Y Blockname")> <Description("Blockname für Skala Y")> <Category("Diagramm-Achse")> Public Property HMapPro_AxisTicsYBlockName As String
            Get
                Return My.Settings.HMapPro_AxisTicsYBlockName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_AxisTicsYBlockName = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_AxisTicsYBlockName
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for the lines between profile points and the axis, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("PunktLinien Layername")> <Description("Layername für Linien zwischen Punkt am Profil und Achse")> <Category("Punkt")> Public Property HMapPro_PntLineLayer As String
            Get
                Return My.Settings.HMapPro_PntLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PntLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntLineLayer
                End If
            End Set
        End Property

        ''' <summary>
        ''' Color for those point lines, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("PunktLinien  Layerfarbe")> <Description("Layerfarbe für Linien zwischen Punkt am Profil und Achse")> <Category("Punkt")> Public Property HMapPro_PntLineLayerColor As Short
            Get
                Return My.Settings.HMapPro_PntLineLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_PntLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntLineLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Block name for point labels on the profile line; it must not be empty.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("PunktBeschriftung Blockname")> <Description("Blockname für PunktBeschriftungen auf Profillinie")> <Category("Punkt")> Public Property HMapPro_PLinePntBlockName As String
            Get
                Return My.Settings.HMapPro_PLinePntBlockName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PLinePntBlockName = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PLinePntBlockName
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for points set by hand, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("PunktManuell Layername")> <Description("Layername für manuell gesetzte Punkte")> <Category("Punkt")> Public Property HMapPro_PntManuellLayer As String
            Get
                Return My.Settings.HMapPro_PntManuellLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PntManuellLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntManuellLayer
                End If
            End Set
        End Property

        ''' <summary>
        ''' Color for points set by hand, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("PunktManuell Layerfarbe")> <Description("Layerfarbe für manuell gesetzte Punkte")> <Category("Punkt")> Public Property HMapPro_PntManuellLayerColor As Short
            Get
                Return My.Settings.HMapPro_PntManuellLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_PntManuellLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntManuellLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for point labels along the profile line; it must not be empty.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("PunktBeschriftung Layername")> <Description("Layername für Punktbeschriftungen an der Profillinie")> <Category("Punkt")> Public Property HMapPro_PntTextLayer As String
            Get
                Return My.Settings.HMapPro_PntTextLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PntTextLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntTextLayer
                End If
            End Set
        End Property

        ''' <summary>
        ''' Color for the point labels, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("PunktBeschriftung Layerfarbe")> <Description("Layerfarbe für Punktbeschriftungen an der Profillinie")> <Category("Punkt")> Public Property HMapPro_PntTextLayerColor As Short
            Get
                Return My.Settings.HMapPro_PntTextLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_PntTextLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntTextLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Layer for the profile line itself, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("ProfilLinie Layername")> <Description("Layername für ProfilLinie")> <Category("ProfilLinie")> Public Property HMapPro_ProfLineLayer As String
            Get
                Return My.Settings.HMapPro_ProfLineLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_ProfLineLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfLineLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' The Category attribute places this color under "Punkt", while the matching profile line
        ''' layer name sits under "ProfilLinie". The 1 to 255 rule applies.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("ProfilLinie Layerfarbe")> <Description("Layerfarbe für ProfilLinie")> <Category("Punkt")> Public Property HMapPro_ProfLineLayerColor As Short
            Get
                Return My.Settings.HMapPro_ProfLineLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_ProfLineLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfLineLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Base block name for profile labels; it needs at least one character.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("ProfilBeschriftung Basisblockname")> <Description("Basisblockname für Beschriftungen")> <Category("Beschriftung")> Public Property HMapPro_BaseBlockName As String
            Get
                Return My.Settings.HMapPro_BaseBlockName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_BaseBlockName = value
                Else
                    MsgBox("Blockname muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_BaseBlockName
                End If
            End Set
        End Property

        ''' <summary>
        ''' Plain switch deciding whether height 0 is taken into account; stored as given.
        ''' </summary>
        <Browsable(True)> <DefaultValue(False)> <DisplayName("Elemente H=0 inkludieren")> <Description("ob zur Erstellung des Profils Höhe = 0 mit eingerechnet wird")> <Category("allgemein")> Public Property HMapPro_ShowHeightZero As Boolean
            Get
                Return My.Settings.HMapPro_ShowHeightZero
            End Get
            Set(value As Boolean)
                My.Settings.HMapPro_ShowHeightZero = value
            End Set
        End Property
        ''' <summary>
        ''' Plain switch; its DefaultValue of True means the grid shows False in bold.
        ''' </summary>
        <Browsable(True)> <DefaultValue(True)> <DisplayName("Profil-PunktSymbol aus Vermessungspunkt auswerten")> <Description("aus den Vermessungspunktattributen soll Blockname eines einzusetzenden Symbols ausgewertete werden (z.B. Mast auf Profillinie anzeigen)")> <Category("PunktSymbol")> Public Property HMapPro_PntSymbEval As Boolean
            Get
                Return My.Settings.HMapPro_PntSymbEval
            End Get
            Set(value As Boolean)
                My.Settings.HMapPro_PntSymbEval = value
            End Set
        End Property
        ''' <summary>
        ''' Layer for the profile point symbol, with the non-empty rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Profil-PunktSymbol Layername")> <Description("Layername für Profil-PunktSymbol")> <Category("PunktSymbol")> Public Property HMapPro_PntSymbLayer As String
            Get
                Return My.Settings.HMapPro_PntSymbLayer
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_PntSymbLayer = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntSymbLayer
                End If
            End Set
        End Property
        ''' <summary>
        ''' Color for the profile point symbol, 1 to 255.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0)> <DisplayName("Profil-PunktSymbol Layerfarbe")> <Description("Layerfarbe für Profil-PunktSymbol")> <Category("PunktSymbol")> Public Property HMapPro_PntSymbLayerColor As Short
            Get
                Return My.Settings.HMapPro_PntSymbLayerColor
            End Get
            Set(value As Short)
                If value > 0 AndAlso value < 256 Then
                    My.Settings.HMapPro_PntSymbLayerColor = value
                Else
                    MsgBox("LayerFarbe muß im Bereich zwischen 1 und 255 liegen", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_PntSymbLayerColor
                End If
            End Set
        End Property

        ''' <summary>
        ''' Plain switch for automatic profile updates, stored without a check.
        ''' </summary>
        <Browsable(True)> <DefaultValue(True)> <DisplayName("autom. Aktualisierung")> <Description("Bestimmt, ob Profile automatisch aktualisiert werden sollen, ein händisches Update (über HMap-UI) ist immer möglich")> <Category("Update")> Public Property HMapPro_AutoUpdate As Boolean
            Get
                Return My.Settings.HMapPro_AutoUpdate
            End Get
            Set(value As Boolean)
                My.Settings.HMapPro_AutoUpdate = value
            End Set
        End Property


        ''' <summary>
        ''' Plain switch for the ASCII export line layout, stored as given.
        ''' </summary>
        <Browsable(True)> <DefaultValue(True)> <DisplayName("Beschriftungstext 2-zeilig")> <Description("Bestimmt, ob die beiden Beschriftungswerte des Profils einzeilig (mit ';' getrennt) oder zweizeilig ausgegeben wird")> <Category("Export Ascii")> Public Property HMapPro_AsciiExportOpt_BezAs2Lines As Boolean
            Get
                Return My.Settings.HMapPro_AsciiExportOpt_BezAs2Lines
            End Get
            Set(value As Boolean)
                My.Settings.HMapPro_AsciiExportOpt_BezAs2Lines = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the section point filter below, this filter must not be empty. Nothing or "" is
        ''' refused with a message.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("Projizierte Elemente - Layerfilter")> <Description("Filter für Layername(n) von Objekten, die in den Höhenplan projiziert sind (Gradiente, Leitung, Punkte, ...)")> <Category("Projizierte Elemente")> Public Property HMapPro_ProjGeom_LayerFilter As String
            Get
                Return My.Settings.HMapPro_ProjGeom_LayerFilter
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_ProjGeom_LayerFilter = value
                Else
                    MsgBox("Layerfilter muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProjGeom_LayerFilter
                End If
            End Set
        End Property

        ''' <summary>
        ''' Blank is allowed: Nothing, "" or whitespace is stored as "" without a message. Any other
        ''' text is trimmed, so "  Kanal*;Gas* " is stored as "Kanal*;Gas*".
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("SectionPoints - Layerfilter")> <Description("Filter für Layername(n) von Objekten/Linienzügen, deren Schnittpunkte mit der Achse ausgewertet werden sollen. Wenn kein Layer angegeben, werden keine Punkte gerechnet. Wildchar und ';' für Mehrfachangaben zulässig.")> <Category("Schnittpunkte aus Lageplan")> Public Property HMapPro_SectionPoint_SourceCurveLayer As String
            Get
                Return My.Settings.HMapPro_SectionPoint_SourceCurveLayer
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) Then
                    My.Settings.HMapPro_SectionPoint_SourceCurveLayer = ""
                Else
                    My.Settings.HMapPro_SectionPoint_SourceCurveLayer = value.Trim
                End If
            End Set
        End Property

        ''' <summary>
        ''' Blank is also allowed here and stored as "". A non-blank name is stored untrimmed, so a
        ''' leading space stays part of the name.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("SectionPoints - Blockname")> <Description("Blockname des im Profil einzusetzenden Blocks. Wenn kein Name angegeben, werden keine Punkte ausgewertet.")> <Category("Schnittpunkte aus Lageplan")> Public Property HMapPro_SectionPoint_BlockName As String
            Get
                Return My.Settings.HMapPro_SectionPoint_BlockName
            End Get
            Set(value As String)
                If String.IsNullOrWhiteSpace(value) Then
                    My.Settings.HMapPro_SectionPoint_BlockName = ""
                Else
                    My.Settings.HMapPro_SectionPoint_BlockName = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Any Integer is stored without a range check, including negative numbers. Overridable
        ''' lets a derived settings class change this rule.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0.0)> <DisplayName("SectionPoints - Blockposition")> <Description("Grundposition für die Schnittpunktdarstellung (über/unter dem Diagramm, auf der Linie von DGM oder LTG.")> <Category("Schnittpunkte aus Lageplan")> Public Overridable Property HMapPro_SectionPoint_BlRefPosition As Integer
            Get
                Return My.Settings.HMapPro_SectionPoint_BlockPosition
            End Get
            Set(value As Integer)
                My.Settings.HMapPro_SectionPoint_BlockPosition = value
            End Set
        End Property

        ''' <summary>
        ''' Any Double is stored without a check, including 0 and negative shifts; it is Overridable
        ''' like the block position.
        ''' </summary>
        <Browsable(True)> <DefaultValue(0.0)> <DisplayName("SectionPoints - Blockverschiebung Y")> <Description("dieser Wert bestimmt, ob bzw. um wieviele CAD-Einheiten der Block in Y-Richtung verschoben werden soll.")> <Category("Schnittpunkte aus Lageplan")> Public Overridable Property HMapPro_SectionPoint_AddDistY As Double
            Get
                Return My.Settings.HMapPro_SectionPoint_AddDistY
            End Get
            Set(value As Double)
                My.Settings.HMapPro_SectionPoint_AddDistY = value
            End Set
        End Property

        ''' <summary>
        ''' The non-empty rule applies; a refused value shows a message and My.Settings keeps the
        ''' previous layer name.
        ''' </summary>
        <Browsable(True)> <DefaultValue("")> <DisplayName("SectionPoints - Block-Layername")> <Description("Layername, auf welchem die Blöcke für die Schnittpunkte einzufügen sind")> <Category("Schnittpunkte aus Lageplan")> Public Property SectionPoint_LayerName As String
            Get
                Return My.Settings.HMapPro_SectionPoint_LayerName
            End Get
            Set(value As String)
                If value IsNot Nothing AndAlso value.Length > 0 Then
                    My.Settings.HMapPro_SectionPoint_LayerName = value
                Else
                    MsgBox("Layername muss zumindest ein Zeichen lang sein", MsgBoxStyle.OkOnly, "HMap-Hinweis")
                    value = My.Settings.HMapPro_ProfLineLayer
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Traffic sign settings. They mix values held in My.Settings with values held in
    ''' HMapVerkDB2.VerkehrConfig. The My.Settings.Save call of the grid handler covers only the
    ''' first kind; how the second kind is stored depends on that configuration object. The
    ''' scale-from-map setting depends on whether the VerkehrDB module is installed, as reported by
    ''' HMapSettings_VerkehrDBInterface.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_Verkehr

        ''' <summary>
        ''' Only 1 and 2 are accepted; for example, 3 is refused with a message and the stored
        ''' version stays. Choosing 2 also sets VZScaleFromMassstab to False through its setter,
        ''' which stores the flag only when the module is installed.
        ''' </summary>
        <DisplayName("VerkehrDB-ProgVersion"), DefaultValue(2), Description("Datenbanktyp für Verwaltung/Speichern von Verkehrszeichen und Bodenmarkierungen"), Category("allgemein")>
        Public Property VerkehrProgVersion As Integer
            Get
                Return My.Settings.HMapVerk_UseProgVersion
            End Get
            Set(value As Integer)
                If value = 1 OrElse value = 2 Then
                    My.Settings.HMapVerk_UseProgVersion = value
                    If value = 2 Then
                        ' Goes through the property setter, not My.Settings, so the installed
                        ' check applies. Without the module, choosing version 2 shows a second
                        ' message and the flag keeps its stored value.
                        VZScaleFromMassstab = False
                    End If
                Else
                    MsgBox("Der angegebene Wert darf nur 1 (Skat) oder 2 (HMap-eigene VerkehrDB) sein")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Kept in HMapVerkDB2.VerkehrConfig, not in My.Settings. The folder must exist:
        ''' DirectoryExists is False for Nothing, "" or a missing path, and those are refused with a
        ''' message naming the value.
        ''' </summary>
        <DisplayName("Verzeichnis eigener VZ"), DefaultValue(""), Description("Verzeichnis, in welchem die eigenen/benutzerdefinierten VZ abgelegt sind"), Category("allgemein")>
        Public Property VerkehrDirectoryUserVZ As String
            Get
                Return HMapVerkDB2.VerkehrConfig.DirectoryUserVZ
            End Get
            Set(value As String)
                If My.Computer.FileSystem.DirectoryExists(value) Then
                    HMapVerkDB2.VerkehrConfig.DirectoryUserVZ = value
                Else
                    MsgBox("Das angegebene Verzeichnis '" & value & "' existiert nicht")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same existing-folder rule for the road marking folder, also kept in
        ''' HMapVerkDB2.VerkehrConfig.
        ''' </summary>
        <DisplayName("Verzeichnis eigener BM"), DefaultValue(""), Description("Verzeichnis, in welchem die Bodenmarkierungen abgelegt werden"), Category("allgemein")>
        Public Property VerkehrDirectoryUserBM As String
            Get
                Return HMapVerkDB2.VerkehrConfig.DirectoryUserBM
            End Get
            Set(value As String)
                If My.Computer.FileSystem.DirectoryExists(value) Then
                    HMapVerkDB2.VerkehrConfig.DirectoryUserBM = value
                Else
                    MsgBox("Das angegebene Verzeichnis '" & value & "' existiert nicht")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Shared properties belong to no instance. The grid and XmlSerializer only list instance
        ''' properties, so these three neither appear in the grid nor get exported through this
        ''' class. The grey and colour-only values are also reachable through the VZDatabase_
        ''' properties of HMapSettings_VerkehrDBInterface.
        ''' </summary>
        <DisplayName("Bei Abfragen nach GRAU konvertieren"), Description("TRUE: wenn VZ aus der Datenbank abgerufen werden, dann werden die in der DB in Farbe gespeicherten VZ vorher nach Grau konvertiert und so eingefügt"), Category("Datenbankverbindung")>
        Public Shared Property QueryFromDB_convertToGrey As Boolean
            Get
                Return HMapVerkDB2.VerkehrConfig.QueryFromDB_convertToGrey
            End Get
            Set(value As Boolean)
                HMapVerkDB2.VerkehrConfig.QueryFromDB_convertToGrey = value
            End Set
        End Property
        ''' <summary>
        ''' Shared pass-through to the colour-only save flag of HMapVerkDB2.VerkehrConfig, with no
        ''' check.
        ''' </summary>
        <DisplayName("Bei Speichern nur farbige VZ sichern"), Description("TRUE: Nur farbige VZ werden gesichert, alle grauen (Naturstand) bleiben vom Speichern ausgeschlossen"), Category("Datenbankverbindung")>
        Public Shared Property SaveToDB_onlyColor As Boolean
            Get
                Return HMapVerkDB2.VerkehrConfig.SaveToDB_onlyColor
            End Get
            Set(value As Boolean)
                HMapVerkDB2.VerkehrConfig.SaveToDB_onlyColor = value
            End Set
        End Property
        ''' <summary>
        ''' Shared pass-through to the delete-by-end-date flag. No instance property here offers it
        ''' to the grid.
        ''' </summary>
        <DisplayName("Bei Löschen nur Markierung in DB"), Description("TRUE: in der Datenbank wird nur 'als gelöscht markiert' aber nicht aus der Datenbank gelöscht, FALSE: das VZ wird aus DB entgültig gelöscht"), Category("Datenbankverbindung")>
        Public Shared Property DeleteFromDB_byEndDate As Boolean
            Get
                Return HMapVerkDB2.VerkehrConfig.DeleteFromDB_byEndDate
            End Get
            Set(value As Boolean)
                HMapVerkDB2.VerkehrConfig.DeleteFromDB_byEndDate = value
            End Set
        End Property
        ''' <summary>
        ''' Must be greater than 0. For example, 0.25 is stored, while 0 or -0.1 is refused with a
        ''' message and the old distance stays.
        ''' </summary>
        <DisplayName("Segmentierungsabstand"), DefaultValue(0.25), Description("Abstand der Segmentierung für Bodenmarkierung-Flächenfüllungen (z.b. Schutzweg)"), Category("allgemein")>
        Public Property BoundarySegDist As Double
            Get
                Return My.Settings.HMapVerk_BoundarySegDist
            End Get
            Set(value As Double)
                If value > 0.0 Then
                    My.Settings.HMapVerk_BoundarySegDist = value
                Else
                    MsgBox("der angegebene Wert muß > 0.0 sein")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Without the module, the getter always reports True whatever is stored, and the setter
        ''' only shows a message. With the module, the stored flag is read and written directly. So
        ''' on a machine without the module the grid shows True even after version 2 has been
        ''' chosen.
        ''' </summary>
        <DisplayName("VZ-Skalierung von Maßstab"), DefaultValue(False), Description("TRUE: Die Skalierung vom Zeichnungsmaßstab ermittelt, FALSE: von den Angaben in DB-Interface-Einstellungen" & vbCrLf & "Im Falle der VerkehrDB-ProgVersion = 2 muß dieses auf FALSE stehen"), Category("allgemein")>
        Public Property VZScaleFromMassstab As Boolean
            Get
                If HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled Then
                    Return My.Settings.HMapVerk_VZScaleFromMassstab
                Else
                    Return True
                End If
            End Get
            Set(value As Boolean)
                If HMapSettings_VerkehrDBInterface.HMapVerkDB_IsInstalled Then
                    My.Settings.HMapVerk_VZScaleFromMassstab = value
                Else
                    value = True
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Writes HMapVerkDB2.VerkehrConfig.ScaleVZ. This is a different store from ScaleVZ of
        ''' HMapSettings_VerkehrDBInterface, which writes HMapVerkConfig. The value must be greater
        ''' than 0.
        ''' </summary>
        <DisplayName("Skalierung VerkehrSymbole"), DefaultValue(1.0), Description("Skalierung Verkehr-Symbole (Betrachtung+Verkehrszeichen)"), Category("allgemein")>
        Public Property ScaleVZ As Double
            Get
                Return HMapVerkDB2.VerkehrConfig.ScaleVZ
            End Get
            Set(value As Double)
                ' A zero or negative scale is refused with a message, so VerkehrConfig.ScaleVZ
                ' keeps its previous positive value.
                If value > 0.0 Then
                    HMapVerkDB2.VerkehrConfig.ScaleVZ = value
                Else
                    MsgBox("der angegebene Wert muß > 0.0 sein")
                End If
            End Set
        End Property

    End Class

    ''' <summary>
    ''' VerkehrDB interface settings. Every property first asks HMapVerkDB_IsInstalled. Without the
    ''' module, getters return fallbacks: "" for paths, 1 for scales and True for switches. Most
    ''' setters show a message instead of storing; the two VZDatabase_ setters do nothing without a
    ''' message. With the module, values go to HMapVerkConfig, or for the VZDatabase_ pair to
    ''' HMapVerkDB2.VerkehrConfig.
    ''' </summary>
    <Serializable()> Public Class HMapSettings_VerkehrDBInterface
        ''' <summary>
        ''' Single shared instance, created when the class is first used.
        ''' </summary>
        Public Shared SharedRef As HMapSettings_VerkehrDBInterface = New HMapSettings_VerkehrDBInterface

        ''' <summary>
        ''' Any exception thrown while reading HMapVerkConfig.IsInstalled counts as not installed,
        ''' so callers need no error handling of their own. It is called on every get and set of
        ''' this class, so the grid makes this check again each time it reads a value.
        ''' </summary>
        Public Shared Function HMapVerkDB_IsInstalled() As Boolean
            Dim rVal As Boolean = False
            Try
                rVal = HMapVerkConfig.IsInstalled
            Catch ex As Exception
                rVal = False
            End Try
            Return rVal
        End Function
        ''' <summary>
        ''' Without the module, this returns "" and refuses writes with a message. With it, any
        ''' string is passed on without a check.
        ''' </summary>
        <DisplayName("DBInterface Konfigurationsdatei"), Description("HMap-Konfigurationsdatei für die Übersetzung von CAD-Symbolen zu Datenbank"), Category("allgemein")>
        Public Property ConfigFileName As String
            Get
                Dim rVal As String = ""
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.ConfigFileName
                End If
                Return rVal
            End Get
            Set(value As String)
                If HMapVerkDB_IsInstalled() Then
                    HMapVerkConfig.ConfigFileName = value
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as the configuration file: "" as fallback, passed through unchecked when
        ''' installed.
        ''' </summary>
        <DisplayName("Verzeichnis userbezogene VZ"), Description("Verzeichnis, in welchem userspezifische VZ gespeichert/abgerufen werden"), Category("Symbole")>
        Public Property UserSpecVZ As String
            Get
                Dim rVal As String = ""
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.UserSpecVZ
                End If
                Return rVal
            End Get
            Set(value As String)
                If HMapVerkDB_IsInstalled() Then
                    HMapVerkConfig.UserSpecVZ = value
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' The installed check comes before the range check. Without the module, even a valid value
        ''' such as 2.0 gets the module message. With it, 0 or a negative number is refused with the
        ''' range message, and the getter's fallback is 1.
        ''' </summary>
        <DisplayName("Skalierung Befestigung"), DefaultValue(1.0), Description("Skalierung Befestigungssymbol"), Category("Symbole")>
        Public Property ScaleBef As Double
            Get
                Dim rVal As Double = 1
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.ScaleBef
                End If
                Return rVal
            End Get
            Set(value As Double)
                If HMapVerkDB_IsInstalled() Then
                    If value > 0.0 Then
                        HMapVerkConfig.ScaleBef = value
                    Else
                        MsgBox("der angegebene Wert muß > 0.0 sein")
                    End If
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same order of checks as the fastening scale: installed first, then greater than 0; the
        ''' fallback is 1.
        ''' </summary>
        <DisplayName("Skalierung Betrachtung"), DefaultValue(1.0), Description("Skalierung Betrachtungssymbol"), Category("Symbole")>
        Public Property ScaleBetr As Double
            Get
                Dim rVal As Double = 1
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.ScaleBetr
                End If
                Return rVal
            End Get
            Set(value As Double)
                If HMapVerkDB_IsInstalled() Then
                    If value > 0.0 Then
                        HMapVerkConfig.ScaleBetr = value
                    Else
                        MsgBox("der angegebene Wert muß > 0.0 sein")
                    End If
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Writes HMapVerkConfig.ScaleVZ, separate from the ScaleVZ of HMapSettings_Verkehr, which
        ''' writes HMapVerkDB2.VerkehrConfig. The value must be greater than 0.
        ''' </summary>
        <DisplayName("Skalierung Verkehrszeichen"), DefaultValue(1.0), Description("Skalierung Verkehrszeichen-Symbol"), Category("Symbole")>
        Public Property ScaleVZ As Double
            Get
                Dim rVal As Double = 1
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.ScaleVZ
                End If
                Return rVal
            End Get
            Set(value As Double)
                If HMapVerkDB_IsInstalled() Then
                    If value > 0.0 Then
                        HMapVerkConfig.ScaleVZ = value
                    Else
                        MsgBox("der angegebene Wert muß > 0.0 sein")
                    End If
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Distance factor across the viewing direction. With the module it must be greater than 0;
        ''' without it the fallback is 1 and writes are refused.
        ''' </summary>
        <DisplayName("Verschiebung-Skalierung VZ quer zu Betrachtung"), DefaultValue(1.0), Description("Abstandsmultiplikation der Verkehrszeichenblöcke quer zur Betrachtungsrichtung"), Category("Verschiebung auf Betrachtung")>
        Public Property VZDistScaleOnBetrX As Double
            Get
                Dim rVal As Double = 1
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.VZDistScaleOnBetrX
                End If
                Return rVal
            End Get
            Set(value As Double)
                If HMapVerkDB_IsInstalled() Then
                    If value > 0.0 Then
                        HMapVerkConfig.VZDistScaleOnBetrX = value
                    Else
                        MsgBox("der angegebene Wert muß > 0.0 sein")
                    End If
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Distance factor along the viewing direction, with the same rules as the cross factor.
        ''' </summary>
        <DisplayName("Verschiebung-Skalierung VZ entlang Betrachtung"), DefaultValue(1.0), Description("Abstandsmultiplikation der Verkehrszeichenblöcke entlang der Betrachtung"), Category("Verschiebung auf Betrachtung")>
        Public Property VZDistScaleOnBetrY As Double
            Get
                Dim rVal As Double = 1
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.VZDistScaleOnBetrY
                End If
                Return rVal
            End Get
            Set(value As Double)
                If HMapVerkDB_IsInstalled() Then
                    If value > 0.0 Then
                        HMapVerkConfig.VZDistScaleOnBetrY = value
                    Else
                        MsgBox("der angegebene Wert muß > 0.0 sein")
                    End If
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property
        ''' <summary>
        ''' The fallback is True without the module. With the module, the switch is passed to
        ''' HMapVerkConfig as given.
        ''' </summary>
        <DisplayName("Ausgabe Meldungen"), DefaultValue(True), Description("Meldungen bei Abfrage/Speichern aus/in Vz-Datenbank werden für jedes Detail in der AutoCAD-Befehlszeile erzeugt"), Category("allgemein")>
        Public Property OutputMessages As Boolean
            Get
                Dim rVal As Boolean = True
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkConfig.OutputMessages
                End If
                Return rVal
            End Get
            Set(value As Boolean)
                If HMapVerkDB_IsInstalled() Then
                    HMapVerkConfig.OutputMessages = value
                Else
                    MsgBox("Modul HMapVerkDB nicht installiert, Wert kann nicht gespeichert werden")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same store as the shared QueryFromDB_convertToGrey of HMapSettings_Verkehr, but offered
        ''' as an instance property so the grid and the XML export include it. Without the module, a
        ''' write is silently ignored and the getter returns True.
        ''' </summary>
        <DisplayName("Bei Abfragen nach GRAU konvertieren"), Description("TRUE: wenn VZ aus der Datenbank abgerufen werden, dann werden die in der DB in Farbe gespeicherten VZ vorher nach Grau konvertiert und so eingefügt"), Category("Datenbankverbindung")>
        Public Property VZDatabase_VZQueryasGrey As Boolean
            Get
                Dim rVal As Boolean = True
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkDB2.VerkehrConfig.QueryFromDB_convertToGrey
                End If
                Return rVal
            End Get
            Set(value As Boolean)
                If HMapVerkDB_IsInstalled() Then
                    HMapVerkDB2.VerkehrConfig.QueryFromDB_convertToGrey = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Instance counterpart of SaveToDB_onlyColor, with the same behaviour: fallback True, and
        ''' a silent no-op when the module is absent.
        ''' </summary>
        <DisplayName("Bei Speichern nur farbige VZ sichern"), Description("TRUE: Nur farbige VZ werden gesichert, alle grauen (Naturstand) bleiben vom Speichern ausgeschlossen"), Category("Datenbankverbindung")>
        Public Property VZDatabase_VZSaveColorOnly As Boolean
            Get
                Dim rVal As Boolean = True
                If HMapVerkDB_IsInstalled() Then
                    rVal = HMapVerkDB2.VerkehrConfig.SaveToDB_onlyColor
                End If
                Return rVal
            End Get
            Set(value As Boolean)
                If HMapVerkDB_IsInstalled() Then
                    HMapVerkDB2.VerkehrConfig.SaveToDB_onlyColor = value
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root type for the XML export and import. Each public field becomes one element holding one
    ''' settings group, in the order the fields are listed. On export each group is read live from
    ''' the stores. On import XmlSerializer fills the groups through their setters, so the field
    ''' objects themselves carry no state beyond those side effects.
    ''' </summary>
    <Serializable()> Public Class HMapAllConfig

        ''' <summary>
        ''' Created with a new group object, so Serialize always finds an object to write for every
        ''' field.
        ''' </summary>
        Public ConfigProps_allgemein As New HMapSettings_allgemein
        Public ConfigProps_SymbolDefs As New HMapSettings_SymbolDefs
        Public ConfigProps_Signatur As New HMapSettings_Signatur
        Public ConfigProps_Bemassung As New HMapSettings_Bemassung
        Public ConfigProps_Profile As New HMapSettings_Profile
        Public ConfigProps_Verkehr As New HMapSettings_Verkehr
        ''' <summary>
        ''' Listed last. On an import without the module, each of its elements present in the file
        ''' leads to the "nicht installiert" message from its setter, except the two VZDatabase_
        ''' elements, whose setters stay silent.
        ''' </summary>
        Public ConfigProps_VerkehrDBInterface As New HMapSettings_VerkehrDBInterface

    End Class

#End Region

End Class
