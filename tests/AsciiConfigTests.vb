' Jobs of the AsciiInOut tab (point import/export, format definitions), the settings tab
' (Einstellungen) and the DevEnv tab, and the commands of the small tools (owners, GML, DKM drop,
' boundary polylines, drawing query). The symbol "APKT" is a symbol drawing with its .cfg in a
' symbol folder, read by HMapSymbols.
Imports System.IO
Imports Control = System.Windows.Forms.Control
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports HSettings = TORTERIO.HMap.My.MySettings

''' <summary>
''' Drives the point import/export tab, the settings tab and the developer tab through their real
''' controls. Each test builds a fresh drawing with AsciiDrawing, fills the tab's text fields, then
''' invokes the control's protected OnClick or OnLoad by reflection, so the handlers run as they
''' would for a user. Results are read from model-space block references (Points), from the files
''' written, or from the shared settings object S. TORTERIOMessaging's last message id is compared
''' before and after a click to tell whether the handler reported anything. File dialogs are
''' answered by SymbolLibrary.WhileModal together with ChooseFile.
''' </summary>
Public Class AsciiConfigTests

    ''' <summary>
    ''' HSettings.Default is one shared instance, so values written here stay in place for every
    ''' later test in the process unless a test sets them again.
    ''' </summary>
    Private Shared ReadOnly Property S As HSettings
        Get
            Return HSettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Attribute tags of the APKT symbol. The same list feeds the .cfg lines and the symbol
    ''' drawing, and Points reads the imported values back by these tags.
    ''' </summary>
    Private Shared ReadOnly Tags As String() = {"PNR", "HOEHE", "CODE"}

    ''' <summary>A fresh drawing with the palette, its document handler and the symbol APKT.</summary>
    Private Shared Function AsciiDrawing() As Document
        Dim doc As Document = TestHost.NewDrawing()
        ' Creates the tab controls that HMapLoad exposes, such as HMapAsciiInOut, before any test
        ' reads them.
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' Created only on the first call, so later tests reuse the same handler.
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_symbols")
        Directory.CreateDirectory(dir)
        ' One ATT line per tag follows the group and output lines, e.g. "ATT:PNR{V}{PNR}{<PNR>}"
        ' for PNR.
        SymbolLibrary.WriteSymbol(dir, "APKT", "GROUP:Punkte" & vbLf & "OUTPUTTOASCII:1" & vbLf & String.Join(vbLf, Tags.Select(Function(t) $"ATT:{t}{{V}}{{{t}}}{{<{t}>}}")), Tags)
        ' Points the library at the temp folder and empties the preferred folder before
        ' InitSymbols loads it.
        S.HMapSymbolDir = dir
        S.HMapSymbolDirPreferred = ""
        Assert.True(HMapSymbols.InitSymbols())
        ' The import inserts this symbol, which is why imported points come back as blocks
        ' carrying PNR, HOEHE and CODE attributes.
        S.AppForm_AsciiInOut_DefaultSymbolName = "APKT"
        Return doc
    End Function

    Private Shared Sub Click(c As Control)
        Raise(c, "OnClick")
    End Sub

    ''' <summary>Raises an event of a control as WinForms does (Load when a tab is shown, Click).</summary>
    Private Shared Sub Raise(c As Control, onEvent As String)
        ' Looks up the non-public instance method On<Event>(EventArgs) on the control's runtime
        ' type and calls it with EventArgs.Empty, the same path WinForms takes when the event
        ' fires.
        c.GetType().GetMethod(onEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>Sets the tab's column fields: PNr 1-6, X 8-17, Y 19-28, Z 30-36, Code 38-42.</summary>
    Private Shared Sub FixedColumns(ui As UC_HMapAsciiInOut)
        ' Columns are 1-based and inclusive. For "000101 1000.50    2000.25    345.60  BAUM", PNr
        ' 1-6 is "000101", X 8-17 is "1000.50" plus padding, Z 30-36 is "345.60" and Code 38-42 is
        ' "BAUM". Decimal separator "." and multiplier 1 keep the values unscaled.
        For Each f In {(ui.TXT_PNrFrom, "1"), (ui.TXT_PNrTo, "6"), (ui.TXT_XFrom, "8"), (ui.TXT_XTo, "17"), (ui.TXT_YFrom, "19"), (ui.TXT_YTo, "28"),
                       (ui.TXT_ZFrom, "30"), (ui.TXT_ZTo, "36"), (ui.TXT_CodeFrom, "38"), (ui.TXT_CodeTo, "42"), (ui.TXT_AsciiInOut_DecSepX, "."),
                       (ui.TXT_AsciiInOut_DecSepY, "."), (ui.TXT_AsciiInOut_DecSepZ, "."), (ui.TXT_AsciiInOut_MultiplikatorX, "1"),
                       (ui.TXT_AsciiInOut_MultiplikatorY, "1"), (ui.TXT_AsciiInOut_MultiplikatorZ, "1")}
            f.Item1.Text = f.Item2
        Next
        ' Fixed-column mode; the CSV test turns this back on after calling the helper.
        ui.CHK_AsciiPntImport_IsCSV.Checked = False
    End Sub

    <Fact>
    Public Sub ImportPoints_FixedColumns_CreatesSymbolsWithAttributes()
        Dim doc As Document = AsciiDrawing()
        Dim ui As UC_HMapAsciiInOut = HMapLoad.HMapAsciiInOut
        FixedColumns(ui)
        Dim file As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_in.txt")
        ' Three lines: a coded point, a line starting with "#", and a point whose code field is
        ' blank. Two points are expected, so the "#" line produces no point.
        IO.File.WriteAllText(file, "000101 1000.50    2000.25    345.60  BAUM" & vbCrLf & "# comment" & vbCrLf & "000102 1010.00    2010.00    346.00  " & vbCrLf)
        ui.TXT_AsciiFile_Name.Text = file
        ui.COMB_LayerSourceToUseForImport.SelectedIndex = 0
        Dim before As Long = TORTERIOMessaging.MessagesLastID()
        Click(ui.CMD_AsciiFile_Import)
        ' An unchanged message id means neither the "#" line nor the blank code was reported.
        Assert.Equal(before, TORTERIOMessaging.MessagesLastID())
        Dim pts = Points(doc)
        Assert.Equal(2, pts.Count)
        ' The insertion's Z stays 0 although the line holds 345.60; the height is stored only in
        ' the HOEHE attribute.
        Assert.Equal(New Point3d(1000.5, 2000.25, 0), pts(0).Item1)
        Assert.Equal("000101", pts(0).Item2("PNR"))
        ' Compared numerically with Val, because the attribute's text formatting of the height is
        ' not under test.
        Assert.Equal(345.6, Val(pts(0).Item2("HOEHE")), 3)
        Assert.Equal("BAUM", pts(0).Item2("CODE"))
        Assert.Equal(New Point3d(1010, 2010, 0), pts(1).Item1)
    End Sub

    <Fact>
    Public Sub ImportPoints_CsvWithTabSeparator_SplitsTheLinesIntoFields()
        Dim doc As Document = AsciiDrawing()
        Dim ui As UC_HMapAsciiInOut = HMapLoad.HMapAsciiInOut
        FixedColumns(ui)
        ' In CSV mode each From and To pair holds the same 1-based field number, so PNr is field
        ' 1, X field 2, and so on up to Code in field 5.
        For Each f In {(ui.TXT_PNrFrom, ui.TXT_PNrTo, "1"), (ui.TXT_XFrom, ui.TXT_XTo, "2"), (ui.TXT_YFrom, ui.TXT_YTo, "3"),
                       (ui.TXT_ZFrom, ui.TXT_ZTo, "4"), (ui.TXT_CodeFrom, ui.TXT_CodeTo, "5")}
            f.Item1.Text = f.Item3
            f.Item2.Text = f.Item3
        Next
        ui.CHK_AsciiPntImport_IsCSV.Checked = True
        ui.TXT_AsciiPntImport_CsvSeparator.Text = vbTab
        Dim file As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_tab.txt")
        IO.File.WriteAllText(file, "000101" & vbTab & "1000.50" & vbTab & "2000.25" & vbTab & "345.60" & vbTab & "BAUM" & vbCrLf)
        ui.TXT_AsciiFile_Name.Text = file
        ui.COMB_LayerSourceToUseForImport.SelectedIndex = 0
        Click(ui.CMD_AsciiFile_Import)
        Dim pts = Points(doc)
        Assert.Single(pts)
        Assert.Equal(New Point3d(1000.5, 2000.25, 0), pts(0).Item1)
        Assert.Equal("000101", pts(0).Item2("PNR"))
        Assert.Equal("BAUM", pts(0).Item2("CODE"))
    End Sub

    <Fact>
    Public Sub ExportPoints_WritesTheSelectedSymbolsInTheTabColumns()
        Dim doc As Document = AsciiDrawing()
        Dim ui As UC_HMapAsciiInOut = HMapLoad.HMapAsciiInOut
        FixedColumns(ui)
        Dim src As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_src.txt")
        ' One line in the fixed columns without a code. It is imported first, so the drawing holds
        ' exactly one APKT symbol to export.
        File.WriteAllText(src, "7      12.5       34.25      5.5     " & vbCrLf)
        ui.TXT_AsciiFile_Name.Text = src
        ui.COMB_LayerSourceToUseForImport.SelectedIndex = 0
        Click(ui.CMD_AsciiFile_Import)
        Dim out As String = Path.Combine(Path.GetTempPath(), "hmap_ascii_out.txt")
        ' Deleted first so the lines read back come from this export only.
        File.Delete(out)
        ui.TXT_AsciiFile_Name.Text = out
        ' Two decimals for coordinates turn 12.5 into "12.50"; one decimal for the height keeps
        ' 5.5 as "5.5".
        ui.TXT_AsciiInOut_DecPlacesCoordiantes.Text = "2"
        ui.TXT_AsciiInOut_DecPlacesHeight.Text = "1"
        ' Queues the answers to the export's prompts: "ALL", then an empty answer.
        TestHost.Answer("ALL", "")
        Click(ui.CMD_AsciiFile_Export)
        Dim lines As String() = File.ReadAllLines(out)
        Assert.Single(lines)
        ' Substring offsets are zero-based: columns 1-6 are Substring(0, 6), 8-17 are Substring(7,
        ' 10), 19-28 are Substring(18, 10), and 30-36 are Substring(29, 7).
        Assert.Equal("7", lines(0).Substring(0, 6).Trim)
        Assert.Equal("12.50", lines(0).Substring(7, 10).Trim)
        Assert.Equal("34.25", lines(0).Substring(18, 10).Trim)
        Assert.Equal("5.5", lines(0).Substring(29, 7).Trim)
        ' Although the source line had no code, the code column holds the symbol name APKT.
        Assert.Equal("APKT", lines(0).Substring(37).Trim)
    End Sub

    <Fact>
    Public Sub SaveFormat_AddsALineThatTheFormatComboLoadsBack()
        AsciiDrawing()
        Dim ui As UC_HMapAsciiInOut = HMapLoad.HMapAsciiInOut
        ' AsciiFormats.dat is looked up in the folder above the tab's assembly.
        Dim dat As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(UC_HMapAsciiInOut).Assembly.Location), "..", "AsciiFormats.dat"))
        ' A comment line and one 16-field format named OTHER, with no trailing line break.
        File.WriteAllText(dat, "# formats" & vbCrLf & "OTHER|1|2|3|4|5|6|7|8|0|0|0|0|.|.|.")
        ' Loading the tab reads the file into the format combo.
        Raise(ui, "OnLoad")
        FixedColumns(ui)
        ui.CHK_AsciiPntImport_IsCSV.Checked = True
        ui.TXT_AsciiPntImport_CsvSeparator.Text = ","
        ' The padding tests that the stored name is trimmed to "Mine".
        ui.TXT_AsciiInOut_FormatName.Text = " Mine "
        Click(ui.CMD_AsciiInOut_FormatSave)
        Dim lines As String() = File.ReadAllText(dat).Split({vbCrLf}, StringSplitOptions.None)
        ' After saving, the file holds the comment, OTHER and the new format line.
        Assert.Equal(3, lines.Length)
        Dim f As String() = lines(2).Split("|"c)
        ' The saved line has 34 pipe-separated fields. The name and the PNr, X, Y and Z ranges
        ' come first, the code range is at fields 11-12, and the CSV flag "Y" with its separator
        ' is at fields 30-31.
        Assert.Equal(34, f.Length)
        Assert.Equal({"Mine", "1", "6", "8", "17", "19", "28", "30", "36"}, f.Take(9))
        Assert.Equal({"38", "42"}, f.Skip(11).Take(2))
        Assert.Equal({"Y", ","}, f.Skip(30).Take(2))
        Assert.Equal("Mine", S.AppForm_AsciiFormatName)
        ' Sorted before comparing because the combo's item order is not under test.
        Assert.Equal({"Mine", "OTHER"}, ui.COMB_AsciiInOut_FileFormat.Items.Cast(Of Object).Select(Function(o) o.ToString).OrderBy(Function(n) n))

        ' Selecting OTHER loads its fields: its fourth field, "3", becomes X-from. Its line has no
        ' field 30, and the CSV box ends unchecked.
        ui.COMB_AsciiInOut_FileFormat.SelectedItem = "OTHER"
        Assert.Equal("3", ui.TXT_XFrom.Text)
        Assert.False(ui.CHK_AsciiPntImport_IsCSV.Checked)
        ui.COMB_AsciiInOut_FileFormat.SelectedItem = "Mine"
        Assert.Equal("17", ui.TXT_XTo.Text)
        Assert.True(ui.CHK_AsciiPntImport_IsCSV.Checked)
        Assert.Equal(",", ui.TXT_AsciiPntImport_CsvSeparator.Text)

        Dim before As Long = TORTERIOMessaging.MessagesLastID()
        ' A blank name must add exactly one message and leave the file at its three lines.
        ui.TXT_AsciiInOut_FormatName.Text = "  "
        Click(ui.CMD_AsciiInOut_FormatSave)
        Assert.Equal(before + 1, TORTERIOMessaging.MessagesLastID())
        Assert.Equal(3, File.ReadAllText(dat).Split({vbCrLf}, StringSplitOptions.None).Length)
    End Sub

    <Fact>
    Public Sub ConfigExportImport_WritesTheSettingsAsXmlAndReadsThemBack()
        AsciiDrawing()
        ' Reads the private shared field pHMapConfigUI of HMapLoad to reach the settings tab.
        Dim ui As UC_HMapConfig = TestHost.SharedField(GetType(HMapLoad), "pHMapConfigUI")
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmap_cfg_xml")
        ' A fresh empty folder, so the XML read back is the one this export wrote.
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        S.HMapConfigDirectory_XmlExport = dir
        Dim xml As String = Path.Combine(dir, "export.xml")
        S.HMapPnt_HeightDecPlaces = 4
        ' While the click runs, each modal form it shows (the save dialog) is handed to ChooseFile
        ' with the target path.
        SymbolLibrary.WhileModal(Sub() Click(ui.CMD_ConfigExportToFile), Sub(f) ChooseFile(f, xml))
        Dim doc As New Xml.XmlDocument()
        doc.Load(xml)
        Assert.Equal("4", doc.SelectSingleNode("/HMapAllConfig/ConfigProps_allgemein/Pnt_HeightDecPlaces").InnerText)

        ' Changed to 1 before the import, so reading 4 afterwards shows that the import restored
        ' the value.
        S.HMapPnt_HeightDecPlaces = 1
        SymbolLibrary.WhileModal(Sub() Click(ui.CMD_ConfigImportFromFile), Sub(f) ChooseFile(f, xml))
        Assert.Equal(4S, S.HMapPnt_HeightDecPlaces)
    End Sub

    <Fact>
    Public Sub EditSettings_GridShowsTheGroupAndStoresAcceptedValues()
        AsciiDrawing()
        Dim ui As UC_HMapConfig = TestHost.SharedField(GetType(HMapLoad), "pHMapConfigUI")
        ' Moving to index 1 and back to 0 raises the selection change even if 0 was already
        ' selected, which puts the general group into the grid.
        ui.COMB_HMapProperties.SelectedIndex = 1
        ui.COMB_HMapProperties.SelectedIndex = 0
        Dim grid As System.Windows.Forms.PropertyGrid = ui.PG_HMapProperties
        Assert.IsType(Of UC_HMapConfig.HMapSettings_allgemein)(grid.SelectedObject)
        Dim prop As ComponentModel.PropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(grid.SelectedObject)("Pnt_HeightDecPlaces")
        Assert.Equal("HOEHE_Dezimalstellen", prop.DisplayName)
        S.HMapPnt_HeightDecPlaces = 2
        ' The grid object reads the live setting, so a value written to S shows through the
        ' descriptor.
        Assert.Equal(2S, prop.GetValue(grid.SelectedObject))
        ' as the grid does it: the value goes through the property, then PropertyValueChanged
        For Each v As Short In {5S, -1S}
            prop.SetValue(grid.SelectedObject, v)
            grid.GetType().GetMethod("OnPropertyValueChanged", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New System.Windows.Forms.PropertyValueChangedEventArgs(grid.SelectedGridItem, 2S)})
        Next
        Assert.Equal(5S, S.HMapPnt_HeightDecPlaces)
    End Sub

    <Fact>
    Public Sub EditSettings_FolderUnderTheAppsPath_WarnsOnlyWhenMissing()
        AsciiDrawing()
        SymbolLibrary.NewFolder()
        Dim ui As UC_HMapConfig = TestHost.SharedField(GetType(HMapLoad), "pHMapConfigUI")
        ui.COMB_HMapProperties.SelectedIndex = 1
        ui.COMB_HMapProperties.SelectedIndex = 0
        Dim grid As System.Windows.Forms.PropertyGrid = ui.PG_HMapProperties
        Dim prop As ComponentModel.PropertyDescriptor = ComponentModel.TypeDescriptor.GetProperties(grid.SelectedObject)("SymbolDir")
        Dim warnings As New List(Of String)
        ' Both paths use the <TORTERIOAcadAppsPath> placeholder. Only the first is expected to
        ' bring up a modal form, which is the warning.
        For Each dir As String In {"<TORTERIOAcadAppsPath>\Symbols\Fehlt", "<TORTERIOAcadAppsPath>\Symbols\HMap"}
            ' Any modal form shown while setting the value records that folder as warned.
            SymbolLibrary.WhileModal(Sub() prop.SetValue(grid.SelectedObject, dir), Sub(f) warnings.Add(dir))
        Next
        Assert.Equal({"<TORTERIOAcadAppsPath>\Symbols\Fehlt"}, warnings)
    End Sub

    <Fact>
    Public Sub DevEnvTab_ShowsTheProgramNameAndVersion()
        AsciiDrawing()
        Dim ui As UC_HMapDevEnv = TestHost.SharedField(GetType(HMapLoad), "pHMapDevEnvUI")
        Raise(ui, "OnLoad")
        ' My.Application.Info names the entry program; BricsCAD's is native, a managed host (here
        ' the test runner) names itself
        Dim entry As Reflection.AssemblyName = If(Reflection.Assembly.GetEntryAssembly(), GetType(UC_HMapDevEnv).Assembly).GetName()
        Dim v As Version = entry.Version
        Assert.Equal(entry.Name, ui.TXT_DevEnv_AppName.Text)
        ' The version is shown as Major.Minor.Revision; the build number is left out.
        Assert.Equal($"{v.Major}.{v.Minor}.{v.Revision}", ui.TXT_DevEnv_AppVersion.Text)
    End Sub

    ''' <summary>Answers a file dialog of WinForms on Mono: types the file name and presses Save/Open.</summary>
    Private Shared Sub ChooseFile(f As System.Windows.Forms.Form, fileName As String)
        ' The file-name box is a plain ComboBox in DropDown style. Derived combo types are skipped
        ' by the exact type check.
        Dim name = f.Controls.OfType(Of System.Windows.Forms.ComboBox).FirstOrDefault(Function(c) c.GetType() Is GetType(System.Windows.Forms.ComboBox) AndAlso c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown)
        ' With no such box the form is left as it is.
        If name Is Nothing Then Return
        name.Text = fileName
        ' First throws if the form has neither a Save nor an Open button.
        f.Controls.OfType(Of System.Windows.Forms.Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
    End Sub

    ''' <summary>The block references of model space: position and attribute values by tag.</summary>
    Private Shared Function Points(doc As Document) As List(Of (Point3d, Dictionary(Of String, String)))
        ' Entries follow the order of TestHost.ModelSpaceIds, which the import tests rely on when
        ' reading pts(0) as the first imported line.
        Dim res As New List(Of (Point3d, Dictionary(Of String, String)))
        ' A read-only transaction; it is disposed without a commit.
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "INSERT")
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                Dim atts As New Dictionary(Of String, String)
                For Each aid As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                    atts(ar.Tag) = ar.TextString
                Next
                res.Add((br.Position, atts))
            Next
        End Using
        Return res
    End Function

End Class
