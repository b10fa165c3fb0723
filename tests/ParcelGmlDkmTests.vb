' Parcels and imports: owner labels for parcels (HMap_GstEigentuemer and its form), GML terrain
' files to 3D faces in a DXF, a DKM DXF read in after conversion (the drop's insert), the boundary
' and catenary polylines and the drawing query. Settings and the symbol library that a test
' changes are put back when it ends.
Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports WinForms = System.Windows.Forms

''' <summary>
''' xUnit creates a new instance for each fact and disposes it afterwards. The constructor therefore
''' snapshots the listed settings and Dispose writes them back after every fact.
''' </summary>
Public Class ParcelGmlDkmTests
    Implements IDisposable

    ''' <summary>
    ''' The shared settings object that all facts write to and that the commands read.
    ''' </summary>
    Private Shared ReadOnly S As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
    ''' <summary>
    ''' The settings that some fact changes. A fact that changes a setting missing from this list
    ''' leaves it changed for the facts after it.
    ''' </summary>
    Private Shared ReadOnly Kept As String() = {
        "HMap_GstBeschriftung_FileName_EzToEigentuemer", "HMap_GstBeschriftung_FileName_GstToEz", "HMap_GstBeschriftung_LayerName",
        "HMap_GstBeschriftung_BlockName", "HMap_GstBeschriftung_BlockPosReassign", "HMap_GstBeschriftung_BlockPosRelative",
        "HMap_GstBeschriftung_ReplaceOESTERREICH", "HMap_BANUversion", "GMLImport_SourceFolder", "GMLImport_DestDxfFile",
        "TORTERIOAcadAppsPath", "HMapSymbolDir", "HMapSymbolDirPreferred", "HMapDkmImport_AutoReplace"}
    ''' <summary>
    ''' The values the settings had when this fact began, keyed by setting name.
    ''' </summary>
    Private ReadOnly pOld As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Set by ParcelDrawing, so that Dispose reloads the symbol library once the symbol folder
    ''' settings are back.
    ''' </summary>
    Private pSymbolsChanged As Boolean

    Public Sub New()
        For Each n As String In Kept
            ' Reading by name throws if a listed name is not a setting.
            pOld(n) = S(n)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each kv In pOld
            S(kv.Key) = kv.Value
        Next
        ' The settings are restored first, so the reload reads the symbol folders that were in
        ' place before the fact.
        If pSymbolsChanged Then HMapLoad.HMapCommands.HMapReinitSymbols()
    End Sub

    Private Shared Function NewDir(prefix As String) As String
        ' The GUID in N format (32 hex digits, no hyphens) makes each folder unique. The folders
        ' are not deleted.
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), prefix & Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <summary>A fresh drawing with the palette and the document handler.</summary>
    Private Shared Function Start() As Document
        Dim doc As Document = TestHost.NewDrawing()
        ' The palette is built on every call, because the owner label form and the commands use
        ' it.
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' The document handler is created only when missing, so one handler serves all later
        ' facts.
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        Return doc
    End Function

    ''' <summary>The block references of model space with their attribute values by tag.</summary>
    Private Shared Function Inserts(doc As Document) As List(Of (Name As String, Layer As String, Pos As Point3d, Atts As Dictionary(Of String, String)))
        Dim res As New List(Of (String, String, Point3d, Dictionary(Of String, String)))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "INSERT")
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                Dim atts As New Dictionary(Of String, String)
                For Each aid As ObjectId In br.AttributeCollection
                    Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                    ' Multi-line attributes are read from their MText contents, so \P line breaks
                    ' stay in the value. A repeated tag keeps its last value.
                    atts(ar.Tag) = If(ar.IsMTextAttribute, ar.MTextAttribute.Contents, ar.TextString)
                Next
                res.Add((br.Name, br.Layer, br.Position, atts))
            Next
        End Using
        Return res
    End Function

    ' ------------------------------------------------------------------ owner labels

    ''' <summary>
    ''' A symbol library with a parcel number symbol (GNR) and the label block EIG; a drawing with
    ''' the parcel number block of 123/4 in KG 45001 at (100,200); the two register files (CSV).
    ''' </summary>
    Private Function ParcelDrawing(ByRef gstFile As String, ByRef ezFile As String) As Document
        Dim doc As Document = Start()
        Dim dir As String = SymbolLibrary.NewFolder()
        ' The flag is set as soon as the symbol folder changes, so Dispose reloads the symbols
        ' even if a later step fails.
        pSymbolsChanged = True
        ' The GNR symbol has three attributes: parcel number, sub-number and cadastral community.
        SymbolLibrary.WriteSymbol(dir, "GNR", "GROUP:DKM" & vbLf & "ATT:GNR{V}{GNR}{<GNR>}" & vbLf & "ATT:GNRUNR{V}{GNRUNR}{<GNRUNR>}" & vbLf & "ATT:KGNR{V}{KGNR}{<KGNR>}", "GNR", "GNRUNR", "KGNR")
        ' This is a separate drawing with its default objects and no document. It becomes the
        ' label block EIG.
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForWrite)
                Dim i As Integer = 0
                For Each tagText In {("OWNERS", "<<FAMNAME;1>> <<VORNAME;1>>\P<<FAMNAME;2>> <<VORNAME;2>>\P<<FAMNAME;3>> <<VORNAME;3>>"), ("EZ", "EZ <<EZ>> GST <<GNRFULL>>"), ("USE", "<<BATEXT>>"), ("ADR", "<<STRASSE;1>>\P<<PLZ;1>>")}
                    ' Four attribute definitions stacked 1 unit apart downwards, at y = 0, −1, −2
                    ' and −3, with height 0.5. Each text is a template whose <<NAME;n>>
                    ' placeholders are filled per owner slot.
                    Dim ad As New AttributeDefinition(New Point3d(0, -i, 0), tagText.Item2, tagText.Item1, tagText.Item1, ObjectId.Null) With {.Height = 0.5}
                    ms.AppendEntity(ad)
                    tr.AddNewlyCreatedDBObject(ad, True)
                    i += 1
                Next
                tr.Commit()
            End Using
            ' Saving the drawing as EIG.dwg in the symbol folder is what makes EIG available as
            ' the label block.
            db.SaveAs(Path.Combine(dir, "EIG.dwg"), DwgVersion.Current)
        End Using
        ' The symbols are reloaded so that both GNR and EIG are known before the GNR reference is
        ' placed.
        HMapLoad.HMapCommands.HMapReinitSymbols()
        ' The parcel 123/4 is made from GNR 123 and sub-number 4, in cadastral community 45001.
        SymbolLibrary.AddReference(doc, "GNR", New Point3d(100, 200, 0), {"GNR", "GNRUNR", "KGNR"}, {"123", "4", "45001"})

        Dim data As String = NewDir("gst_")
        gstFile = Path.Combine(data, "gst.csv")
        ' The parcel register is semicolon-separated with a header row. Parcels 123/4 and 88 both
        ' belong to EZ 12. The use text the first fact expects comes from the BA and NU columns of
        ' 123/4.
        File.WriteAllLines(gstFile, {"KG-NR;GST-NR;GK;BA;NU;TA;FL;FLAECHE;EMZ;VHW;GFT;KG-EZ;EZ",
                                     "45001;123/4;;0;51;;;500;;;;45001;12",
                                     "45001;88;;3;;;;300;;;;45001;12"})
        ezFile = Path.Combine(data, "ez.csv")
        ' The owner register holds two owners of EZ 12, numbered 1 and 2 in the LFD column.
        File.WriteAllLines(ezFile, {"KG-NR;KG-EZ;EZ;LFD;Z;N;TV;FAM;VOR;TN;GEB;VERTR;JUR;BEZ;ART;CODE;ADRESSE",
                                    "45001;45001;12;1;1;2;Dr.;Maier;Hans;;1960-01-01;;NEIN;;;;Hauptstraße 1, 4020 Linz",
                                    "45001;45001;12;2;1;2;;Huber;Anna;;1970-02-02;;NEIN;;;;Weg 2, 4020 Linz"})
        S.HMap_GstBeschriftung_LayerName = "EIGENTUEMER"
        S.HMap_GstBeschriftung_BlockName = "EIG"
        ' The offset from the parcel number block: (100,200) + (2,−3) puts the label at (102,197).
        S.HMap_GstBeschriftung_BlockPosRelative = "2,-3"
        ' With reassign off, labels go to the relative position and no point is asked for.
        S.HMap_GstBeschriftung_BlockPosReassign = False
        Return doc
    End Function

    <Fact>
    Public Sub OwnerLabels_FormChoosesTheRegisters_LabelsTheParcelWithItsOwners()
        Dim gst As String = Nothing, ez As String = Nothing
        Dim doc As Document = ParcelDrawing(gst, ez)
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        ' The parcel register name is left empty, so the form starts with an empty tree until the
        ' file is chosen.
        S.HMap_GstBeschriftung_FileName_GstToEz = ""
        S.HMap_BANUversion = 2
        ' The −1 and True start values make the assertions fail if the form handler never ran.
        Dim nodesBefore As Integer = -1, nodes As Integer = -1, okUnchecked As Boolean = True
        Dim warnId As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Warning)
        ' WhileModal runs the command and calls the handler with each modal form that opens.
        SymbolLibrary.WhileModal(Sub() HMapLoad.HMapCommands.HMap_GstEigentuemer(),
                   Sub(f)
                       Dim fe As F_Eigentuemer = TryCast(f, F_Eigentuemer)
                       ' Any form other than the owner form is the file dialog opened by the
                       ' select button, and it is accepted with the parcel register path.
                       If fe Is Nothing Then ProfileDrawTests.FileDialogAccept(f, gst) : Return
                       nodesBefore = fe.TREE_GstEzEigentuemer.Nodes.Count
                       fe.CMD_FileSelect_GstToEZ.PerformClick()
                       ' Loading the register fills the tree with the two parcels of EZ 12.
                       nodes = fe.TREE_GstEzEigentuemer.Nodes.Count
                       fe.CMD_UncheckAll.PerformClick()
                       ' With every item unchecked the form reports not OK, so nothing would be
                       ' labelled.
                       okUnchecked = fe.isOK
                       fe.CMD_CheckAll.PerformClick()
                       ' Index 0 of the list stands for version 1, which replaces the 2 set above
                       ' once OK is pressed.
                       fe.COMB_BANUVersion.SelectedIndex = 0
                       fe.CMD_OK.PerformClick()
                   End Sub)
        Assert.Equal({0, 2}, {nodesBefore, nodes})
        Assert.False(okUnchecked)
        ' The file chosen in the dialog is stored as the parcel register setting.
        Assert.Equal(gst, S.HMap_GstBeschriftung_FileName_GstToEz)
        Assert.Equal(1, S.HMap_BANUversion)
        Dim labels = Inserts(doc).Where(Function(b) b.Name = "EIG").ToList()
        Dim lbl = Assert.Single(labels)
        Assert.Equal("EIGENTUEMER", lbl.Layer)
        ' This is the relative placement: (100 + 2, 200 − 3).
        Assert.Equal(New Point3d(102, 197, 0), lbl.Pos)
        ' owners in the order of their texts; the empty third slot is cut out
        Assert.Equal("Huber Anna\PMaier Hans", lbl.Atts("OWNERS"))
        Assert.Equal("EZ 12 GST 123/4", lbl.Atts("EZ"))
        Assert.Equal("Bauflächen", lbl.Atts("USE"))
        ' the first owner's street, and the postcode and town after the comma that ends it
        Assert.Equal("Weg 2\P 4020 Linz", lbl.Atts("ADR"))
        ' parcel 88 has owners but no parcel number block in the drawing
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Warning) > warnId)
    End Sub

    <Fact>
    Public Sub OwnerLabels_ManualPosition_MovesEachLabelToThePickedPoint()
        Dim gst As String = Nothing, ez As String = Nothing
        Dim doc As Document = ParcelDrawing(gst, ez)
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        S.HMap_GstBeschriftung_FileName_GstToEz = gst
        ' A second parcel number block, for parcel 88, with an empty sub-number, so there are two
        ' labels to place.
        SymbolLibrary.AddReference(doc, "GNR", New Point3d(300, 400, 0), {"GNR", "GNRUNR", "KGNR"}, {"88", "", "45001"})
        ' typed: the MOVE text that the command sends waits till it ends; the user picks the place
        TestHost.Answer(New Point3d(150, 250, 0))
        TestHost.Answer(New Point3d(350, 450, 0))
        SymbolLibrary.WhileModal(Sub() CommandLine.Execute(doc, "HMap_GstEigentuemer"),
                   Sub(f)
                       Dim fe As F_Eigentuemer = CType(f, F_Eigentuemer)
                       ' Choosing manual placement in the form is stored in BlockPosReassign.
                       fe.CHK_ReplaceToManualPosition.Checked = True
                       fe.CMD_OK.PerformClick()
                   End Sub)
        Assert.True(S.HMap_GstBeschriftung_BlockPosReassign)
        ' each (getpoint) asks the user, not the next label's text queued after it
        Assert.Equal({New Point3d(150, 250, 0), New Point3d(350, 450, 0)}, Inserts(doc).Where(Function(b) b.Name = "EIG").Select(Function(b) b.Pos).OrderBy(Function(p) p.X).ToArray)
    End Sub

    <Fact>
    Public Sub OwnerLabels_MultiLineAttribute_TakesTheOwners()
        Dim gst As String = Nothing, ez As String = Nothing
        Dim doc As Document = ParcelDrawing(gst, ez)
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        S.HMap_GstBeschriftung_FileName_GstToEz = gst
        ' the label block's owner attribute is a multi-line one (its text in the drawing's own form)
        Dim eig As String = Path.Combine(S.TORTERIOAcadAppsPath, "Symbols", "HMap", "EIG.dwg")
        ' The saved drawing is read and written as text. The count of 1 changes only the first
        ' "mMText = ~", turning that attribute into a multi-line one with two owner slots.
        File.WriteAllText(eig, New Text.RegularExpressions.Regex("mMText = ~").Replace(File.ReadAllText(eig), "mMText = @Teigha.DatabaseServices.MText<mContents=""<<FAMNAME;1>> <<VORNAME;1>>\\P<<FAMNAME;2>> <<VORNAME;2>>"">", 1))
        SymbolLibrary.WhileModal(Sub() HMapLoad.HMapCommands.HMap_GstEigentuemer(), Sub(f) CType(f, F_Eigentuemer).CMD_OK.PerformClick())
        ' The multi-line attribute is filled the same way as the single-line one.
        Assert.Equal("Huber Anna\PMaier Hans", Inserts(doc).Single(Function(b) b.Name = "EIG").Atts("OWNERS"))
    End Sub

    ''' <summary>Text at 1-based columns of a fixed-width line.</summary>
    Private Shared Function Fixed(ParamArray fields As (Col As Integer, Text As String)()) As String
        ' Eighty spaces, into which each text is copied at its 1-based column. For example, (7,
        ' "123") fills indexes 6 to 8. Text reaching past column 80 throws, and TrimEnd drops the
        ' trailing blanks.
        Dim c As Char() = New String(" "c, 80).ToCharArray()
        For Each f In fields
            f.Text.CopyTo(0, c, f.Col - 1, f.Text.Length)
        Next
        Return New String(c).TrimEnd()
    End Function

    <Fact>
    Public Sub OwnerRegisters_OldFixedFormat_WrappedOwnerLinesAndCountryNameDropped()
        Start()
        Dim dir As String = NewDir("gsttxt_")
        Dim gst As String = Path.Combine(dir, "gst.txt"), ez As String = Path.Combine(dir, "ez.txt")
        ' The parcel number is split into 123 at column 7 and 4 at column 12, giving 123/4. The
        ' VHW key sits at column 52, and the EZ with its community at columns 62 and 68.
        File.WriteAllLines(gst, {Fixed((1, "45001"), (7, "123"), (12, "4"), (30, "0"), (32, "51"), (52, "VHW1"), (62, "45001"), (68, "12"))})
        ' an owner over two lines: the second continues at column 47
        Dim head As String = "45001" & "45001" & "   12" & "   1" & " " & "1".PadLeft(13) & "2".PadLeft(13)
        ' The second line's 46 spaces make it a continuation of the owner above it, from column 47
        ' onwards.
        File.WriteAllLines(ez, {head & "Maier_Hans_1960-01-01", New String(" "c, 46) & "_Hauptstraße 1_4020 Linz, Österreich_"})
        S.HMap_GstBeschriftung_FileName_GstToEz = gst
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        S.HMap_GstBeschriftung_ReplaceOESTERREICH = True
        Using fe As New F_Eigentuemer
            ' The protected OnLoad is called through reflection, so the form reads the registers
            ' as on load without being shown.
            GetType(WinForms.Form).GetMethod("OnLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fe, {EventArgs.Empty})
            Dim parcel As WinForms.TreeNode = Assert.Single(fe.TREE_GstEzEigentuemer.Nodes.Cast(Of WinForms.TreeNode))
            Assert.Equal("123/4@45001 (EZ:12)", parcel.Text)
            ' Owners hang under a child node keyed by the parcel's VHW value. With the country
            ' name setting on, the trailing country text is removed.
            Assert.Equal("Maier Hans (1960-01-01), 4020 Linz, , Hauptstraße 1", parcel.Nodes("VHW1").Nodes(0).Text)
            ' Items to label are identified as parcel number @ community.
            Assert.Equal("123/4@45001", Assert.Single(fe.getItemsToLabel).FullIDStr)
        End Using
    End Sub

    <Fact>
    Public Sub OwnerRegisters_OldFixedFormat_OwnerWithoutFamilyName_StillShown()
        Start()
        Dim dir As String = NewDir("gsttxt_")
        Dim gst As String = Path.Combine(dir, "gst.txt"), ez As String = Path.Combine(dir, "ez.txt")
        File.WriteAllLines(gst, {Fixed((1, "45001"), (7, "123"), (12, "4"), (30, "0"), (32, "51"), (52, "VHW1"), (62, "45001"), (68, "12"))})
        ' the family name (from column 47 to the first underscore) is empty
        Dim head As String = "45001" & "45001" & "   12" & "   1" & " " & "1".PadLeft(13) & "2".PadLeft(13)
        ' The line begins with an underscore right at column 47, which leaves the family name
        ' empty.
        File.WriteAllLines(ez, {head & "_Hans_1960-01-01_Hauptstraße 1_4020 Linz_"})
        S.HMap_GstBeschriftung_FileName_GstToEz = gst
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        Using fe As New F_Eigentuemer
            GetType(WinForms.Form).GetMethod("OnLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fe, {EventArgs.Empty})
            Dim parcel As WinForms.TreeNode = Assert.Single(fe.TREE_GstEzEigentuemer.Nodes.Cast(Of WinForms.TreeNode))
            ' The text starts with a space, where the empty family name would stand.
            Assert.Equal(" Hans (1960-01-01), 4020 Linz, Hauptstraße 1", Assert.Single(parcel.Nodes("VHW1").Nodes.Cast(Of WinForms.TreeNode)).Text)
        End Using
    End Sub

    <Fact>
    Public Sub OwnerRegisters_OldQuotedCommaFormat_OwnersJoinTheirParcel()
        Start()
        Dim dir As String = NewDir("gsttxt_")
        Dim gst As String = Path.Combine(dir, "gst.txt"), ez As String = Path.Combine(dir, "ez.txt")
        ' parcel: KG, parcel number, EZ, KG of the EZ, area, map sheet, VHW, boundary index
        File.WriteAllLines(gst, {"""KG"",""GSTNR"",""EZ"",""KGEZ"",""FLAECHE"",""MBL"",""VHW"",""GK""",
                                 """45001"",""123/4"",""12"",""45001"",""500"","""",""VHW1"","""""})
        ' owner: KG, KG of the EZ, parcel number, EZ, name, street, postcode and town, share
        File.WriteAllLines(ez, {"""KG"",""KGEZ"",""GSTNR"",""EZ"",""NAME"",""STRASSE"",""POSTLEITZAHL"",""ANTEIL""",
                                """45001"",""45001"",""123/4"",""12"",""Maier Hans"",""Hauptstraße 1"",""4020 Linz"",""1/2"""})
        S.HMap_GstBeschriftung_FileName_GstToEz = gst
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        Using fe As New F_Eigentuemer
            GetType(WinForms.Form).GetMethod("OnLoad", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fe, {EventArgs.Empty})
            Dim parcel As WinForms.TreeNode = Assert.Single(fe.TREE_GstEzEigentuemer.Nodes.Cast(Of WinForms.TreeNode))
            Assert.Equal("123/4@45001 (EZ:12)", parcel.Text)
            ' This format has no birth date, so its brackets stay empty after the name.
            Assert.Equal("Maier Hans  (), 4020 Linz, Hauptstraße 1", Assert.Single(parcel.Nodes("VHW1").Nodes.Cast(Of WinForms.TreeNode)).Text)
        End Using
    End Sub

    <Fact>
    Public Sub OwnerLabels_LabelBlockMissing_ReportsAndInsertsNothing()
        Dim gst As String = Nothing, ez As String = Nothing
        Dim doc As Document = ParcelDrawing(gst, ez)
        S.HMap_GstBeschriftung_FileName_EzToEigentuemer = ez
        S.HMap_GstBeschriftung_FileName_GstToEz = gst
        ' No symbol of this name exists in the library.
        S.HMap_GstBeschriftung_BlockName = "NOLABEL"
        Dim errId As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
        SymbolLibrary.WhileModal(Sub() HMapLoad.HMapCommands.HMap_GstEigentuemer(), Sub(f) CType(f, F_Eigentuemer).CMD_OK.PerformClick())
        ' The missing label block is logged as an error after the ID taken before the run.
        Assert.True(TORTERIOMessaging.MessagesErrOccured(errId))
        ' The only block reference left is the GNR one from ParcelDrawing.
        Assert.Single(Inserts(doc))
    End Sub

    ' ------------------------------------------------------------------ GML to 3D faces

    ''' <summary>A GML file with one position list per ring; the points of a ring are given as "x y z;x y z;...".</summary>
    Private Shared Sub WriteGml(fileName As String, ParamArray rings As String())
        ' srsDimension 3 means each position has three coordinates: x y z.
        Dim sb As New Text.StringBuilder("<?xml version=""1.0""?>" & vbCrLf & "<gml:FeatureCollection xmlns:gml=""http://www.opengis.net/gml"">" & vbCrLf)
        For Each r As String In rings
            ' The semicolons between points become line breaks inside the position list.
            sb.Append("<gml:featureMember><gml:LinearRing><gml:posList srsDimension=""3"">").Append(r.Replace(";", vbCrLf)).Append("</gml:posList></gml:LinearRing></gml:featureMember>" & vbCrLf)
        Next
        File.WriteAllText(fileName, sb.Append("</gml:FeatureCollection>").ToString())
    End Sub

    ''' <summary>The 3D faces of a DXF (the stand-in's drawing form): layer and corners.</summary>
    Private Shared Function DxfEntities(fileName As String) As List(Of (Type As String, Layer As String, Pts As Point3d()))
        Dim res As New List(Of (String, String, Point3d()))
        ' An empty database, without default objects, which the DXF is read into.
        Using db As New Database(False, True)
            db.DxfIn(fileName, Nothing)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                For Each id As ObjectId In TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForRead)
                    Dim e As Entity = tr.GetObject(id, OpenMode.ForRead)
                    Dim fc As Face = TryCast(e, Face)
                    ' Every model-space entity is listed with its DXF name and layer. Pts holds
                    ' the four corners for faces only, and Nothing for anything else.
                    res.Add((id.ObjectClass.DxfName, e.Layer, If(fc Is Nothing, Nothing, {fc.GetVertexAt(0), fc.GetVertexAt(1), fc.GetVertexAt(2), fc.GetVertexAt(3)})))
                Next
            End Using
        End Using
        Return res
    End Function

    <Fact>
    Public Sub GmlImport_FormWritesTheFacesOfEachFileOnItsLayer()
        Start()
        Dim src As String = NewDir("gml_")
        ' Both rings have four positions with the last equal to the first, so each one gives a
        ' single face.
        WriteGml(Path.Combine(src, "tile_01.gml"), "0 0 1;10 0 2;0 10 3;0 0 1", "10 0 2;10 10 4;0 10 3;10 0 2")
        Dim dxf As String = Path.Combine(NewDir("gmlout_"), "terrain.dxf")
        ' The source folder comes from the setting, while the target file is picked in the save
        ' dialog.
        S.GMLImport_SourceFolder = src
        SymbolLibrary.WhileModal(Sub() HMapLoad.HMapCommands.TORTERIOGeomToTriangles_importFromGML(),
                   Sub(f)
                       Dim fg As F_GmlToDXF = TryCast(f, F_GmlToDXF)
                       ' The form that is not the import form is the save dialog, and it is given
                       ' the target DXF.
                       If fg Is Nothing Then ProfileDrawTests.FileDialogAccept(f, dxf) : Return
                       fg.CMD_DestDxfFilename_Select.PerformClick()
                       fg.CMD_Execute.PerformClick()
                   End Sub)
        Dim faces = DxfEntities(dxf)
        Assert.Equal(2, faces.Count)
        ' Both faces sit on a layer named after the file, without extension and upper-cased:
        ' tile_01 becomes TILE_01.
        Assert.All(faces, Sub(x) Assert.Equal(("3DFACE", "TILE_01"), (x.Type, x.Layer)))
        ' The fourth corner repeats the ring's closing point.
        Assert.Equal({New Point3d(0, 0, 1), New Point3d(10, 0, 2), New Point3d(0, 10, 3), New Point3d(0, 0, 1)}, faces(0).Pts)
        ' The target file is stored in the setting once the import has run.
        Assert.Equal(dxf, S.GMLImport_DestDxfFile)
    End Sub

    <Fact>
    Public Sub GmlImport_IntoExistingDxf_ReplacesOnlyTheLayersOfTheFiles()
        Start()
        Dim src As String = NewDir("gml_")
        ' the second ring has three points only: no face
        WriteGml(Path.Combine(src, "Tile_01.gml"), "0 0 0;1 0 0;0 1 0;0 0 0", "0 0 0;1 0 0;0 0 0")
        Dim dxf As String = Path.Combine(NewDir("gmlout_"), "terrain.dxf")
        ' This is an existing DXF with one 5-unit face on TILE_01 and one on OTHER.
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, db, OpenMode.ForWrite)
                For Each lay As String In {"TILE_01", "OTHER"}
                    Dim lid As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(tr, db, lay, 7, -1, 0, "", True, True, 0)
                    Dim fc As New Face(Point3d.Origin, New Point3d(5, 0, 0), New Point3d(0, 5, 0), Point3d.Origin, True, True, True, True) With {.LayerId = lid}
                    ms.AppendEntity(fc)
                    tr.AddNewlyCreatedDBObject(fc, True)
                Next
                tr.Commit()
            End Using
            db.DxfOut(dxf, 16, DwgVersion.Current)
        End Using
        ' The form is only used to hold the two paths; the conversion is called directly, without
        ' showing it.
        Using fg As New F_GmlToDXF
            fg.TXT_SourceFilesFolder.Text = src
            fg.TXT_DestDxfFilename.Text = dxf
            TORTERIOGeomConvert.TORTERIOGeomToTriangles_importFromGML(fg)
        End Using
        Dim ents = DxfEntities(dxf)
        ' OTHER keeps its face, and TILE_01 ends with exactly one face.
        Assert.Equal({"OTHER", "TILE_01"}, ents.Select(Function(x) x.Layer).OrderBy(Function(l) l))
        ' The corner is (1,0,0), from the new ring, not the old face's (5,0,0), so the layer's old
        ' content was replaced.
        Assert.Equal(New Point3d(1, 0, 0), ents.Single(Function(x) x.Layer = "TILE_01").Pts(1))
    End Sub

    <Fact>
    Public Sub GmlImport_FolderWithoutGml_ReportsAndWritesNothing()
        Start()
        Dim dxf As String = Path.Combine(NewDir("gmlout_"), "terrain.dxf")
        ' A marker value that must survive a failed import.
        S.GMLImport_DestDxfFile = "keep.dxf"
        ' The ID across every message kind is taken, since any report will do.
        Dim id As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        Using fg As New F_GmlToDXF
            ' A new folder, so it contains no GML file.
            fg.TXT_SourceFilesFolder.Text = NewDir("gml_")
            fg.TXT_DestDxfFilename.Text = dxf
            TORTERIOGeomConvert.TORTERIOGeomToTriangles_importFromGML(fg)
        End Using
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > id)
        Assert.False(File.Exists(dxf))
        ' The destination setting is not updated when the import writes nothing.
        Assert.Equal("keep.dxf", S.GMLImport_DestDxfFile)
    End Sub

    ' ------------------------------------------------------------------ DKM DXF read in after conversion

    ''' <summary>A DXF (the stand-in's drawing form) with a line on layer DKM_GRENZE and a block reference.</summary>
    Private Shared Function DkmDxf() As String
        Dim dxf As String = Path.Combine(NewDir("dkm_"), "plan.dxf")
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                ' An empty block definition is enough to give the DXF a block reference to drop.
                Dim def As New BlockTableRecord With {.Name = "FIG041"}
                bt.Add(def)
                tr.AddNewlyCreatedDBObject(def, True)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim lid As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(tr, db, "DKM_GRENZE", 1, -1, 0, "", True, True, 0)
                ' A line on DKM_GRENZE from (0,0) to (30,40), 50 long, and a reference of FIG041
                ' at (5,5).
                For Each ent As Entity In {CType(New Line(New Point3d(0, 0, 0), New Point3d(30, 40, 0)) With {.LayerId = lid}, Entity), New BlockReference(New Point3d(5, 5, 0), def.ObjectId)}
                    ms.AppendEntity(ent)
                    tr.AddNewlyCreatedDBObject(ent, True)
                Next
                tr.Commit()
            End Using
            db.DxfOut(dxf, 16, DwgVersion.Current)
        End Using
        Return dxf
    End Function

    <Fact>
    Public Sub DkmDxfDrop_Yes_ReadsInTheEntitiesWithoutBlockReferences()
        Dim doc As Document = Start()
        Dim dxf As String = DkmDxf()
        Dim ok As Boolean
        ' The modal question that the read-in raises is answered Yes.
        SymbolLibrary.WhileModal(Sub() ok = AppGlobal.AcadInsertSimulate(dxf, False, Nothing, True, ""), Sub(f) f.DialogResult = WinForms.DialogResult.Yes)
        Assert.True(ok)
        ' The entities arrive but the block reference does not.
        Assert.Empty(TestHost.ModelSpaceIds(doc, "INSERT"))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ln As Line = tr.GetObject(Assert.Single(TestHost.ModelSpaceIds(doc, "LINE")), OpenMode.ForRead)
            ' The line keeps its layer and its length, √(30² + 40²) = 50.
            Assert.Equal(("DKM_GRENZE", 50.0), (ln.Layer, ln.Length))
        End Using
    End Sub

    <Fact>
    Public Sub DkmDxfDrop_No_ReadsNothing()
        Dim doc As Document = Start()
        Dim dxf As String = DkmDxf()
        ' ok starts True, so a False result proves that the call itself returned False.
        Dim ok As Boolean = True
        SymbolLibrary.WhileModal(Sub() ok = AppGlobal.AcadInsertSimulate(dxf, False, Nothing, True, ""), Sub(f) f.DialogResult = WinForms.DialogResult.No)
        Assert.False(ok)
        ' Answering No leaves model space entirely empty.
        Assert.Empty(TestHost.ModelSpaceIds(doc))
    End Sub

    ' ------------------------------------------------------------------ boundary polyline (the catenary: LibraryRulesTests)

    Private Shared Sub AddLines(doc As Document, ParamArray pts As Double())
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
            ' Each group of four numbers, x1 y1 x2 y2, becomes one line at z = 0.
            For i As Integer = 0 To pts.Length - 1 Step 4
                Dim ln As New Line(New Point3d(pts(i), pts(i + 1), 0), New Point3d(pts(i + 2), pts(i + 3), 0))
                ms.AppendEntity(ln)
                tr.AddNewlyCreatedDBObject(ln, True)
            Next
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub BPoly_PointInArea_DrawsItsClosedOutline()
        Dim doc As Document = Start()
        ' a square split by a line at x = 5
        AddLines(doc, 0, 0, 10, 0, 10, 0, 10, 10, 10, 10, 0, 10, 0, 10, 0, 0, 5, 0, 5, 10)
        ' The picked point (2,5) lies in the left half.
        TestHost.Answer(New Point3d(2, 5, 0))
        CommandLine.Execute(doc, "HMapBPoly")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim pl As Polyline = tr.GetObject(Assert.Single(TestHost.ModelSpaceIds(doc, "LWPOLYLINE")), OpenMode.ForRead)
            Assert.True(pl.Closed)
            ' The left half, 5 × 10, has area 50 and four corners.
            Assert.Equal(50.0, pl.Area, 6)
            Assert.Equal(4, pl.NumberOfVertices)
        End Using
    End Sub

    <Fact>
    Public Sub BPoly_PointBesideAnIsland_DrawsTheSurroundingOutline()
        Dim doc As Document = Start()
        AddLines(doc, 0, 0, 10, 0, 10, 0, 10, 10, 10, 10, 0, 10, 0, 10, 0, 0)
        ' A circle of radius 1 around (7,5) lies inside the square; the picked point is outside
        ' it.
        SymbolLibrary.AddEntity(doc, New Circle(New Point3d(7, 5, 0), Vector3d.ZAxis, 1))
        TestHost.Answer(New Point3d(2, 5, 0))
        CommandLine.Execute(doc, "HMapBPoly")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The area is 100, the full square, with the circle's area not taken off.
            Assert.Equal(100.0, CType(tr.GetObject(Assert.Single(TestHost.ModelSpaceIds(doc, "LWPOLYLINE")), OpenMode.ForRead), Polyline).Area, 6)
        End Using
    End Sub

    ' ------------------------------------------------------------------ drawing query

    <Fact>
    Public Sub DwgQuery_CountsTheSelectedObjectsByTypeAndLayer()
        Dim doc As Document = Start()
        ' Two lines, both on layer 0.
        AddLines(doc, 0, 0, 1, 1, 2, 2, 3, 3)
        Dim out As New StringWriter()
        Dim old As TextWriter = Bricscad.EditorInput.Editor.Output
        Bricscad.EditorInput.Editor.Output = out
        Try
            ' ALL selects everything, and the empty reply ends the selection.
            TestHost.Answer("ALL", "")
            CommandLine.Execute(doc, "TORTERIODwgQuery")
        Finally
            Bricscad.EditorInput.Editor.Output = old
        End Try
        ' The count is right-aligned ahead of the type and layer.
        Assert.Contains("     2  Line / 0", out.ToString())
        Assert.Contains("2 Objekte abgefragt", out.ToString())
    End Sub

End Class
