' Traffic jobs: road markings, traffic points, signs and their database (PostgreSQL
' hmap_verkehr on 127.0.0.1, see db/verkehr.sql).
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap

''' <summary>
''' Tests of the traffic jobs, called the way the palette, its command relay and the HMapCommands
''' run them, with every prompt answered beforehand from the editor's queue and every result read
''' back from model space or the traffic database. Start prepares the shared ground once per
''' process, guarded by pReady: symbol drawings and a marking config in one temp folder, the
''' settings and symbol library pointed at it, and the database module's login data. Each later call
''' of Start only opens a fresh drawing and rebuilds a missing palette or document handler; Start2
''' adds more symbols under its own flag. The database tests go through Login, which empties the
''' traffic tables first, so they share one local PostgreSQL database and read back the rows they
''' wrote. Helpers draw test geometry (symbol drawings, polylines, parking curves) and read results
''' (block names with layers, attributes, scalar SQL queries).
''' </summary>
Public Class TrafficTests

    ''' <summary>
    ''' One folder under the temp path serves as symbol folder, preferred symbol folder, home of the
    ''' marking config and of the database module's config file, and parent of the BM folder; Symbol
    ''' saves every test symbol here and SymbolOf most of them.
    ''' </summary>
    Private Shared ReadOnly SymDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "hmap_verk_sym")
    ''' <summary>
    ''' Set only at the end of Start's first full run, so a run that throws on the way repeats the
    ''' whole set-up on the next call; shared by every test of the class.
    ''' </summary>
    Private Shared pReady As Boolean

    ''' <summary>
    ''' A fresh drawing with the palette built, the document handler attached, the marking types of a
    ''' small config file, the traffic symbols in one folder (standing for the CARLO folders) and the
    ''' login data of the local traffic database.
    ''' </summary>
    Private Shared Function Start() As Document
        ' Each test gets a new current drawing and an empty answer queue, so answers a failed test
        ' left unread can't feed the next job.
        Dim doc As Document = TestHost.NewDrawing()
        ' First call only: a palette from an earlier test is unloaded, the library connected again
        ' and the traffic module switched on before the palette is built below.
        If Not pReady Then
            ' a palette shown by an earlier HMapLoad ran its Load without the CARLO folders, which
            ' switched the traffic module and its panel off: this class builds its own palette
            HMapLoad.HMapCommands.HMapUnLoad()
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
            M_Declaration.ModuleEnabled_VerkehrDB = True
        End If
        ' Checked on every call rather than once, so a palette or document handler missing since
        ' the last test is built again.
        If AppGlobal.HMapMainUI Is Nothing Then HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        ' Later calls stop here: the symbol files, config file, settings and login data below are
        ' written once per process.
        If pReady Then Return doc
        IO.Directory.CreateDirectory(SymDir)
        ' Each name is the block name the jobs insert and the name Blocks reports. The attributes
        ' carry the parent IDs and the $BlInsLine tags, so a view holds its mast's ID and a sign
        ' both its view's and its mast's, which the link, save and scale jobs read.
        Symbol("AL_AL_MAST", 0.3, "MAST_ID")
        Symbol("VT_VZ_MASTSICHT", 0.2, "MASTSICHT_ID", "MAST_ID", "$BlInsLine_MAST;1")
        Symbol("VT_VZ_101", 0.5, "DB_ID", "MASTSICHT_ID", "MAST_ID", "$BlInsLine_MAST;1", "$BlInsLine_MASTSICHT;1")
        ' With half size 50 the fill symbol is 100 units wide, far larger than the 10 by 10
        ' boundary of the area test, so it has to be clipped to fit.
        Symbol("VT_BM_FILL", 50)
        Symbol("VT_BM_PFEIL", 1)
        Symbol("VT_VZ_VZ00_BackGround", 1)
        Symbol("VT_VZ_VZ00_GROUP", 1)
        Symbol("VT_VZ_VZ00_Group_ZoneEnd", 1)
        Dim cfg As String = IO.Path.Combine(SymDir, "VerkehrFormats.dat")
        ' One line per marking type, fields split by semicolons, after a header starting with a
        ' semicolon. The Leitlinie row holds 0.12 and the marking line test expects its edges at y
        ' -0.06 and 0.06, half of that either side; the Sperrflaeche row names the fill and arrow
        ' blocks and the layers VT_F0 to VT_F3, the P rows the mast, view and road text blocks
        ' with their layers, and the PPL row puts parking lines on VT_PP.
        IO.File.WriteAllText(cfg, "; Typ;ID;Name;Beschreibung;..." & vbCrLf &
            "L;1;Leitlinie;Leitlinie 12cm;0;0.12;0;0;0;0;VT_BM_L;1;VT_BM_L1;2;VT_BM_L2;3" & vbCrLf &
            "F;10;Sperrflaeche;Sperrflaeche;VT_BM_FILL;VT_BM_PFEIL;1;1;VT_F0;1;VT_F1;2;VT_F2;3;VT_F3;4" & vbCrLf &
            "P;300;Mast;Befestigung;AL_AL_MAST;1;VT_MAST;1" & vbCrLf &
            "P;301;Sicht;Betrachtung;VT_VZ_MASTSICHT;1;VT_BETRACHTUNG;2" & vbCrLf &
            "P;302;Text;Bodentext;VT_BM_TEXT;1;VT_TEXT;3" & vbCrLf &
            "PPL;400;Parken;Parkstreifen;0;0;0;0;0;0;VT_PP;2;VT_PP;2;VT_PP;2" & vbCrLf)
        ' The settings must name the config file and symbol folders before the config is read
        ' below and before any job looks up a symbol.
        Dim st As Global.TORTERIO.HMap.My.MySettings = Global.TORTERIO.HMap.My.MySettings.Default
        st.HMapConfigFile_Verkehr = cfg
        st.HMapSymbolDir = SymDir
        st.HMapSymbolDirPreferred = SymDir
        Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
        ' Fills the palette's three marking combo boxes from the config file, so the tests can
        ' pick a type by setting a combo's Text to Leitlinie, Sperrflaeche or Parken.
        HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData(ui.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ, ui.COMB_Verkehr_BodenMarkierungen_Linien_Typ, ui.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ)
        ' as the palette's start does when the traffic symbol folders exist
        HMapVerkDB2.VerkehrObjFunctions.init(New Collection From {SymDir}, FileIO.SearchOption.SearchAllSubDirectories)
        ' Set again after the palette is built and the symbol library initialised, so the database
        ' module counts as enabled whatever the palette's start did with the flag.
        M_Declaration.ModuleEnabled_VerkehrDB = True
        ' The database module is given the temp folder for both of its folders.
        HMapVerkDB.HMapVerkDBMain.InititalizeValues(SymDir, SymDir, 1)
        ' The folder DirectoryUserBM points to below; the marking-to-block test expects the
        ' block's drawing file to be written here.
        IO.Directory.CreateDirectory(IO.Path.Combine(SymDir, "BM"))
        ' the module's config is read once per process (maybe already by an earlier test's palette):
        ' the login data go in through its own properties, which write them to this file
        Environment.SetEnvironmentVariable("HMAPVERK_CONFIG", IO.Path.Combine(SymDir, "verkdb.cfg"))
        ' Host, port and database only; user name and password go in through their own properties
        ' on the next lines.
        HMapVerkDB2.VerkehrConfig.DBConn_ConnectionString = "Host=127.0.0.1;Port=5432;Database=hmap_verkehr"
        HMapVerkDB2.VerkehrConfig.DBConn_UserName = "hmap"
        HMapVerkDB2.VerkehrConfig.DBConn_UserPWD = "hmap"
        HMapVerkDB2.VerkehrConfig.DirectoryUserBM = IO.Path.Combine(SymDir, "BM")
        ' Set last, once every step above has run without an exception.
        pReady = True
        Return doc
    End Function

    ''' <summary>A symbol drawing: a square of the given half size and attribute definitions beside it.</summary>
    Private Shared Sub Symbol(name As String, half As Double, ParamArray tags As String())
        ' Database(True, True) builds a default drawing that belongs to no open document; it is
        ' filled in one transaction and saved as name.dwg in SymDir.
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                ' Centred on the origin, so the insertion point lies in the middle of the square:
                ' half 0.3 gives a 0.6 by 0.6 square from (-0.3,-0.3) to (0.3,0.3).
                Dim sq As Polyline = Pline(-half, -half, half, -half, half, half, -half, half)
                sq.Closed = True
                Dim ents As New List(Of Entity) From {sq}
                For i As Integer = 0 To tags.Length - 1
                    ' One attribute definition per tag, at x half + 1 and y equal to its index,
                    ' with an empty default and the tag as prompt: for the mast, MAST_ID sits at
                    ' (1.3, 0).
                    ents.Add(New AttributeDefinition(New Point3d(half + 1, i, 0), "", tags(i), tags(i), ObjectId.Null))
                Next
                For Each e As Entity In ents
                    ms.AppendEntity(e)
                    tr.AddNewlyCreatedDBObject(e, True)
                Next
                tr.Commit()
            End Using
            ' Saved after the commit and before the database is disposed; the file name without
            ' extension becomes the block name once the symbol is inserted.
            db.SaveAs(IO.Path.Combine(SymDir, name & ".dwg"), DwgVersion.Current)
        End Using
    End Sub

    ''' <summary>
    ''' Takes flat x,y pairs and adds one vertex per pair, so it needs an even count of numbers:
    ''' Pline(0,0,10,0) gives the open two-vertex line from (0,0) to (10,0), not yet in any
    ''' database.
    ''' </summary>
    Private Shared Function Pline(ParamArray xy As Double()) As Polyline
        Dim pl As New Polyline()
        For i As Integer = 0 To xy.Length - 1 Step 2
            ' i \ 2 turns the position of the x value into the vertex number: i = 4 is the third
            ' vertex.
            pl.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return pl
    End Function

    ''' <summary>"block@layer" of each block reference in model space.</summary>
    Private Shared Function Blocks(doc As Document) As List(Of String)
        ' Lists name@layer in model space order, the same order ModelSpaceIds gives, so an index
        ' into this list also picks the matching id; the transaction only reads and ends without a
        ' commit.
        Dim res As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "INSERT")
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                ' The name comes from the block definition the reference points to, giving e.g.
                ' AL_AL_MAST@VT_MAST for the mast on its layer.
                res.Add(CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name & "@" & br.Layer)
            Next
        End Using
        Return res
    End Function

    Private Shared Function Sql(text As String, ParamArray values As Object()) As Object
        Using conn As New Npgsql.NpgsqlConnection("Host=127.0.0.1;Database=hmap_verkehr;Username=hmap;Password=hmap")
            conn.Open()
            Using cmd As New Npgsql.NpgsqlCommand(text, conn)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i.ToString, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A mast and a view inserted as the palette does, and a sign block beside them.</summary>
    Private Shared Function DrawMastViewSign(doc As Document) As ObjectId()
        ' The mast at (10,10) and the view at (12,10) come from the palette jobs, each answered
        ' with its point and two further values; the sign at (14,12) is inserted straight from its
        ' file on layer VT_VZ, so it has no parent links until Link runs.
        TestHost.Answer("10,10", "0", "1")
        AppGlobal.addVerkehrObj_Befestigung()
        TestHost.Answer("12,10", "0", "1")
        AppGlobal.addVerkehrObj_Betrachtung()
        ' In a fresh drawing these are the mast and the view in that order; the sign is appended
        ' last, so callers take index 0, 1 and 2 as mast, view and sign.
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite)
            Dim layer As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(tr, doc.Database, "VT_VZ", 1)
            ids.Add(TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, ms, IO.Path.Combine(SymDir, "VT_VZ_101.dwg"), New Point3d(14, 12, 0), layer, New Scale3d(1), 0, True))
            tr.Commit()
        End Using
        Return ids.ToArray
    End Function

    ''' <summary>A line marking of the type "Leitlinie" drawn along a polyline (0,0)-(10,0); returns the polyline.</summary>
    Private Shared Function MarkingLine(doc As Document) As ObjectId
        ' Adds the base polyline, picks the type by its name and answers the job's selection
        ' prompt with that polyline and an empty answer to end it. The job leaves the base
        ' polyline and two edge curves, three entities in all, which the dissolve test counts on.
        Dim id As ObjectId = SymbolLibrary.AddEntity(doc, Pline(0, 0, 10, 0))
        AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Text = "Leitlinie"
        TestHost.Answer(New ObjectId() {id}, "")
        AppGlobal.addVerkehrObj_Linie()
        Return id
    End Function

    <Fact>
    Public Sub MarkingLine_DrawsBothEdgesOfTheLineType()
        Dim doc As Document = Start()
        MarkingLine(doc)
        ' Start Y of every curve on the edge layer VT_BM_L; the base polyline lies on another
        ' layer and is not counted.
        Dim lines As New List(Of Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each eid As ObjectId In TestHost.ModelSpaceIds(doc)
                Dim c As Curve = TryCast(tr.GetObject(eid, OpenMode.ForRead), Curve)
                If c IsNot Nothing AndAlso c.Layer = "VT_BM_L" Then lines.Add(c.StartPoint.Y)
            Next
        End Using
        ' Sorted so the lower edge comes first: half the 0.12 width either side of y 0 gives -0.06
        ' and 0.06, compared to six decimals.
        lines.Sort()
        Assert.Equal(2, lines.Count)
        Assert.Equal(-0.06, lines(0), 6)
        Assert.Equal(0.06, lines(1), 6)
    End Sub

    <Fact>
    Public Sub MarkingArea_ArrowThenFillClippedToTheBoundary()
        Dim doc As Document = Start()
        AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Text = "Sperrflaeche"
        ' The arrow is placed at (5,5) with 30 for its angle; both come back below on the fill,
        ' which takes position and rotation from the arrow chosen for it.
        TestHost.Answer("5,5", "30")
        AppGlobal.addVerkehrObj_Richtungspfeil()
        Assert.Equal({"VT_BM_PFEIL@VT_F3"}, Blocks(doc))
        Dim arrow As ObjectId = TestHost.ModelSpaceIds(doc, "INSERT").Single
        Dim sq As Polyline = Pline(0, 0, 10, 0, 10, 10, 0, 10)
        sq.Closed = True
        Dim border As ObjectId = SymbolLibrary.AddEntity(doc, sq)
        ' The boundary first, then the arrow, in the order the area job asks for them.
        TestHost.Answer(border, arrow)
        AppGlobal.addVerkehrObj_Flaeche()
        Assert.Contains("VT_BM_FILL@VT_F2", Blocks(doc))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim fill As BlockReference = TestHost.ModelSpaceIds(doc, "INSERT").Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), BlockReference)).First(Function(b) b.Layer = "VT_F2")
            ' Rotation is stored in radians: 30 degrees is about 0.5236, turned back into degrees
            ' for the check.
            Assert.Equal(30.0, fill.Rotation * 180 / Math.PI, 6)
            Assert.Equal(New Point3d(5, 5, 0), fill.Position)
            ' The clip is checked by the SPATIAL filter in the ACAD_FILTER dictionary of the
            ' fill's extension dictionary, not by its outline.
            Dim filters As DBDictionary = tr.GetObject(CType(tr.GetObject(fill.ExtensionDictionary, OpenMode.ForRead), DBDictionary).GetAt("ACAD_FILTER"), OpenMode.ForRead)
            Assert.True(filters.Contains("SPATIAL"))
        End Using
    End Sub

    <Fact>
    Public Sub TrafficPoints_MountAndViewInsertTheirSymbols()
        Dim doc As Document = Start()
        DrawMastViewSign(doc)
        ' Each palette job puts its symbol on the layer of its config row: the mast on VT_MAST,
        ' the view on VT_BETRACHTUNG.
        Dim b As List(Of String) = Blocks(doc)
        Assert.Contains("AL_AL_MAST@VT_MAST", b)
        Assert.Contains("VT_VZ_MASTSICHT@VT_BETRACHTUNG", b)
    End Sub

    ''' <summary>Mast -> view and view -> sign, as the palette's link button does.</summary>
    Private Shared Sub Link(ids As ObjectId())
        ' Two rounds, each a parent, a child and an empty answer to end it (mast then view, view
        ' then sign), then one more empty answer to leave the job.
        TestHost.Answer(ids(0), ids(1), "", ids(1), ids(2), "", "")
        AppGlobal.zuweisenVerkehr_VZMastBetrachtung()
    End Sub

    <Fact>
    Public Sub Link_MastViewSign_DrawsReferenceLinesToTheParents()
        Dim doc As Document = Start()
        Dim ids As ObjectId() = DrawMastViewSign(doc)
        Link(ids)
        Dim ends As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each lid As ObjectId In TestHost.ModelSpaceIds(doc, "LINE")
                Dim ln As Line = tr.GetObject(lid, OpenMode.ForRead)
                ' Coordinates are formatted under the en-US culture TestHost sets, so the comma
                ' only separates x and y and the dash separates the two ends.
                ends.Add(ln.StartPoint.X & "," & ln.StartPoint.Y & "-" & ln.EndPoint.X & "," & ln.EndPoint.Y)
            Next
        End Using
        ends.Sort()
        ' Each reference line runs from a parent's insertion point to the child's: mast (10,10) to
        ' view (12,10), view to sign (14,12), and mast to sign, which the sign gets through its
        ' view's mast.
        Assert.Equal({"10,10-12,10", "10,10-14,12", "12,10-14,12"}, ends)
    End Sub

    ''' <summary>Logs in (as the palette's login button) to an emptied traffic database.</summary>
    Private Shared Sub Login()
        ' TRUNCATE empties all five tables in one statement, so each database test starts from no
        ' rows and its counts are its own.
        Sql("TRUNCATE verk_mast, verk_betrachtung, verk_vz, verk_attribut, verk_bm")
        AppGlobal.HMapVerkDB2_Login()
        ' without a login the jobs end in a message box, which would block the run
        Assert.True(HMapVerkDB2.DBConn.LoginActive)
    End Sub

    <Fact>
    Public Sub Db_LoginEnablesThePanelLogoutDisablesIt()
        ' No Login helper here: the tables stay as they are, since this test reads only the login
        ' state and the palette's Save button that follows it.
        Start()
        AppGlobal.HMapVerkDB2_Login()
        Assert.True(HMapVerkDB2.DBConn.LoginActive)
        Assert.True(AppGlobal.HMapMainUI.CMD_SkatInt_VzSave.Enabled)
        AppGlobal.HMapVerkDB2_LogOut()
        Assert.False(HMapVerkDB2.DBConn.LoginActive)
        Assert.False(AppGlobal.HMapMainUI.CMD_SkatInt_VzSave.Enabled)
    End Sub

    ''' <summary>Mast, view and sign, linked and saved to the emptied database (as the palette does).</summary>
    Private Shared Function SavedMastViewSign(doc As Document) As ObjectId()
        ' Link must run before the save, which finds each child's parents by its reference lines;
        ' Login comes after drawing and linking and empties the tables just before the save.
        Dim ids As ObjectId() = DrawMastViewSign(doc)
        Link(ids)
        Login()
        AppGlobal.HMapVerkDB2_VzSave()
        Return ids
    End Function

    <Fact>
    Public Sub Db_SaveGivesIdsAndLinksChildrenByTheirReferenceLines()
        Dim doc As Document = Start()
        Dim ids As ObjectId() = SavedMastViewSign(doc)
        ' The save writes the new IDs into the attributes: the mast's MAST_ID, copied into the
        ' view, and the view's MASTSICHT_ID, copied into the sign.
        Dim mastId As String = SymbolLibrary.Att(doc, ids(0), "MAST_ID")

        Dim viewId As String = SymbolLibrary.Att(doc, ids(1), "MASTSICHT_ID")
        Dim signId As String = SymbolLibrary.Att(doc, ids(2), "DB_ID")
        Assert.NotEqual("", mastId)
        Assert.Equal(mastId, SymbolLibrary.Att(doc, ids(1), "MAST_ID"))
        Assert.Equal(viewId, SymbolLibrary.Att(doc, ids(2), "MASTSICHT_ID"))
        ' One verk_vz row ties the sign to both parents: vz_id the sign, bt_id the view, vs_id the
        ' mast.
        Assert.Equal(CLng(1), Sql("SELECT count(*) FROM verk_vz WHERE vz_id = @p0 AND bt_id = @p1 AND vs_id = @p2", signId, viewId, mastId))
        Assert.Equal("VT_VZ_101", Sql("SELECT block_name FROM verk_vz WHERE vz_id = @p0", signId))
    End Sub

    <Fact>
    Public Sub Db_QueryDrawsTheSavedObjectsWithTheirIds()
        Dim doc As Document = Start()
        Dim ids As ObjectId() = SavedMastViewSign(doc)
        Dim signId As String = SymbolLibrary.Att(doc, ids(2), "DB_ID")
        ' A second, empty drawing; the tables still hold the rows saved from the first.
        Dim doc2 As Document = Start()
        AppGlobal.HMapVerkDB2_VZQueryFromDB()
        Dim b As List(Of String) = Blocks(doc2)
        ' The mast, view and sign come back; the sign, found by its DB_ID, carries the same
        ' MAST_ID, and its three reference lines are redrawn.
        Assert.Equal(3, b.Count)
        Assert.Contains("VT_VZ_101@VT_VZ", b)
        Dim sign As ObjectId = TestHost.ModelSpaceIds(doc2, "INSERT").Single(Function(i) SymbolLibrary.Att(doc2, i, "DB_ID") = signId)
        Assert.Equal(SymbolLibrary.Att(doc, ids(2), "MAST_ID"), SymbolLibrary.Att(doc2, sign, "MAST_ID"))
        Assert.Equal(3, TestHost.ModelSpaceIds(doc2, "LINE").Count)
    End Sub

    <Fact>
    Public Sub Db_DeleteRemovesTheSelectedSign()
        Dim doc As Document = Start()
        Dim ids As ObjectId() = SavedMastViewSign(doc)
        ' A selection holding only the sign, then an empty answer to end the prompt.
        TestHost.Answer(New ObjectId() {ids(2)}, "")
        AppGlobal.HMapVerkDB2_VZDelete()
        ' Only the sign's row goes; the mast row stays.
        Assert.Equal(CLng(0), Sql("SELECT count(*) FROM verk_vz"))
        Assert.Equal(CLng(1), Sql("SELECT count(*) FROM verk_mast"))
    End Sub

    ''' <summary>A palette route as the HMapCommand relay runs it: the AppGlobal method called by name.</summary>
    Private Shared Sub Route(name As String)
        ' Reads the private shared instance pAppGlobal through TestHost.SharedField and calls the
        ' named method on it late-bound; a name that doesn't exist throws a
        ' MissingMemberException.
        CallByName(TestHost.SharedField(GetType(AppGlobal), "pAppGlobal"), name, CallType.Method)
    End Sub

    <Fact>
    Public Sub Db_MarkingRoutes_SaveSelectAndDeleteTheMarking()
        Dim doc As Document = Start()
        MarkingLine(doc)
        Login()
        Route("HMapVerkDB_BmSave")
        ' The line marking's two edges are saved as two rows of kind HMapVerkehrLinie and type 1,
        ' the ID of the Leitlinie row in the config.
        Assert.Equal(CLng(2), Sql("SELECT count(*) FROM verk_bm WHERE bm_kind = 'HMapVerkehrLinie' AND type_id = '1'"))
        Route("HMapVerkDB_selectSkatElements")
        ' The select route leaves the saved parts as the implied selection, and the delete route
        ' is called with that selection still in place.
        Dim sel As ObjectId() = doc.Editor.SelectImplied().Value.GetObjectIds()
        Assert.Equal(2, sel.Length)
        Route("HMapVerkDB_BmDelete")
        Assert.Equal(CLng(0), Sql("SELECT count(*) FROM verk_bm"))
        ' markings alone: a mast is neither saved nor deleted by these routes
        Dim mast As ObjectId = DrawMastViewSign(doc)(0)
        Route("HMapVerkDB_BmSave")
        Assert.Equal(CLng(0), Sql("SELECT count(*) FROM verk_mast"))
        ' VZSave stores the mast, so the delete below has a mast row it could remove; the count of
        ' 1 after it shows the marking delete left that row.
        Route("HMapVerkDB_VZSave")
        doc.Editor.SetImpliedSelection({mast})
        Route("HMapVerkDB_BmDelete")
        Assert.Equal(CLng(1), Sql("SELECT count(*) FROM verk_mast"))
    End Sub

    <Fact>
    Public Sub WrongLayer_SelectsTheBlockOffItsLayer()
        Dim doc As Document = Start()
        Dim ids As ObjectId() = DrawMastViewSign(doc)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The view is moved onto the mast's layer VT_MAST; the wrong-layer job must select it
            ' and nothing else.
            CType(tr.GetObject(ids(1), OpenMode.ForWrite), Entity).Layer = "VT_MAST"
            tr.Commit()
        End Using
        ' Login first, as the database jobs end in a message box without one.
        Login()
        AppGlobal.HMapVerkDB2_getObjsWithWrongLayerFilters()
        Assert.Equal({ids(1)}, doc.Editor.SelectImplied().Value.GetObjectIds())
    End Sub

    <Fact>
    Public Sub GreyColour_SwapsTheSymbolBlocksBackAndForth()
        Dim doc As Document = Start()
        DrawMastViewSign(doc)
        AppGlobal.HMapVerkehr_ColorToGrey()
        ' Each symbol is swapped for the block of its name plus _SW on its own layer; the names
        ' are sorted because the check compares a fixed order.
        Assert.Equal({"AL_AL_MAST_SW@VT_MAST", "VT_VZ_101_SW@VT_VZ", "VT_VZ_MASTSICHT_SW@VT_BETRACHTUNG"}, Blocks(doc).OrderBy(Function(x) x))
        AppGlobal.HMapVerkehr_GreyToColor()
        Assert.Equal({"AL_AL_MAST@VT_MAST", "VT_VZ_101@VT_VZ", "VT_VZ_MASTSICHT@VT_BETRACHTUNG"}, Blocks(doc).OrderBy(Function(x) x))
    End Sub

    <Fact>
    Public Sub GreyColour_AShippedGreySignTurnsToColourAndBack()
        Dim doc As Document = Start()
        ' The shipped CARLO folder under the install root, colour symbols in CO and grey ones in
        ' SW.
        Dim carlo As String = IO.Path.Combine(SymbolLibrary.ShippedInstallRoot(), "Symbols", "HMap", "CARLO")
        ' the sign folders as the palette's start registers them on the shipped install root
        HMapVerkDB2.VerkehrObjFunctions.init(New Collection From {IO.Path.Combine(carlo, "CO"), IO.Path.Combine(carlo, "SW")}, FileIO.SearchOption.SearchAllSubDirectories)
        Try
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim layer As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(tr, doc.Database, "VT_VZ", 1)
                ' A grey sign from the shipped SW folder at the origin; GreyToColor has to find
                ' its colour twin in CO.
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite), IO.Path.Combine(carlo, "SW", "VT_VZ_101_SW.dwg"), Point3d.Origin, layer, New Scale3d(1), 0, True)
                tr.Commit()
            End Using
            AppGlobal.HMapVerkehr_GreyToColor()
            Assert.Equal({"VT_VZ_101@VT_VZ"}, Blocks(doc))
            AppGlobal.HMapVerkehr_ColorToGrey()
            Assert.Equal({"VT_VZ_101_SW@VT_VZ"}, Blocks(doc))
        Finally
            ' The library state is shared by all tests, so the temp symbol folder is registered
            ' again even when an assertion above fails.
            HMapVerkDB2.VerkehrObjFunctions.init(New Collection From {SymDir}, FileIO.SearchOption.SearchAllSubDirectories)
        End Try
    End Sub

    <Fact>
    Public Sub SignBlocks_BackgroundGroupAndZoneEndFitTheSign()
        Dim doc As Document = Start()
        Dim sign As ObjectId = DrawMastViewSign(doc)(2)
        ' Background: the sign; group: an empty answer, the sign, an empty answer; zone end: the
        ' group block.
        TestHost.Answer(sign)
        Route("drawVzBackgroundBlock")
        TestHost.Answer("", sign, "")
        Route("drawVzGroupBlock")
        ' Last relies on the group block being the newest block reference in model space order.
        Dim group As ObjectId = TestHost.ModelSpaceIds(doc, "INSERT").Last
        TestHost.Answer(group)
        Route("drawVzGroupEndBlock")
        Dim b As List(Of String) = Blocks(doc)
        Assert.Contains("VT_VZ_VZ00_BackGround@VT_VZ", b)
        Assert.Contains("VT_VZ_VZ00_GROUP@VT_VZ", b)
        Assert.Contains("VT_VZ_VZ00_Group_ZoneEnd@VT_VZ", b)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim s As Extents3d = CType(tr.GetObject(sign, OpenMode.ForRead), Entity).GeometricExtents
            Dim g As Extents3d = CType(tr.GetObject(group, OpenMode.ForRead), Entity).GeometricExtents
            ' The group block fits the sign: same left edge and same top, to six decimals.
            Assert.Equal(s.MinPoint.X, g.MinPoint.X, 6)
            Assert.Equal(s.MaxPoint.Y, g.MaxPoint.Y, 6)
        End Using
    End Sub

    <Fact>
    Public Sub MarkingToBlock_ReplacesThePartsByOneBlockAndWritesItsFile()
        Dim doc As Document = Start()
        MarkingLine(doc)
        AppGlobal.convertBM2BLOCK()
        ' Single: exactly one block reference results, named BM_HMapVerkehrLinie followed by more
        ' characters.
        Dim name As String = Blocks(doc).Single.Split("@"c)(0)
        Assert.StartsWith("BM_HMapVerkehrLinie", name)
        ' The file in the BM folder bears the block's name with an upper-case .DWG extension.
        Assert.True(IO.File.Exists(IO.Path.Combine(SymDir, "BM", name & ".DWG")))
    End Sub


    <Fact>
    Public Sub MarkingDissolve_All_ErasesTheEdgeLinesAndKeepsTheBaseLine()
        Dim doc As Document = Start()
        Dim id As ObjectId = MarkingLine(doc)
        ' The base polyline plus the two edges.
        Assert.Equal(3, TestHost.ModelSpaceIds(doc).Count)
        ' ALL selects every marking; the empty answer ends the prompt.
        TestHost.Answer("ALL", "")
        AppGlobal.explodeBM1()
        ' Only the base polyline remains, with its id unchanged.
        Assert.Equal({id}, TestHost.ModelSpaceIds(doc))
    End Sub

    ''' <summary>A symbol drawing of the given entities.</summary>
    Private Shared Sub SymbolOf(file As String, ParamArray ents As Entity())
        ' Like Symbol but with the caller's entities as given, saved under the full path passed
        ' rather than a name in SymDir.
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                For Each e As Entity In ents
                    ms.AppendEntity(e)
                    tr.AddNewlyCreatedDBObject(e, True)
                Next
                tr.Commit()
            End Using
            db.SaveAs(file, DwgVersion.Current)
        End Using
    End Sub

    Private Shared Function AttDef(tag As String, Optional text As String = "") As AttributeDefinition
        ' Text is the default value an inserted attribute starts with; the counter test uses
        ' "Anzahl: " as the part that stays in front of the count.
        Dim ad As New AttributeDefinition(Point3d.Origin, text, tag, tag, ObjectId.Null)
        ad.Height = 0.5
        Return ad
    End Function

    ''' <summary>
    ''' Separate from pReady, so Start2's extra symbols are written once, after Start's own set-up.
    ''' </summary>
    Private Shared pReady2 As Boolean

    ''' <summary>Start plus the symbols of road text, parking areas (the shipped vehicles, count) and a sign with DB_IDSTR.</summary>
    Private Shared Function Start2() As Document
        Dim doc As Document = Start()
        Dim st As Global.TORTERIO.HMap.My.MySettings = Global.TORTERIO.HMap.My.MySettings.Default
        ' Set on every call, before the flag check, like the Parken type, so a test that ran in
        ' between can't leave another value behind.
        st.HMapVerkVerkehrFzgTopView_Directory = IO.Path.Combine(SymbolLibrary.ShippedInstallRoot(), "Symbols", "HMap", "Fahrzeuge", "ViewTOP")
        AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ.Text = "Parken"
        If pReady2 Then Return doc
        ' The road text block holds only TEXTSPLIT and TEXTSPLITROTATE; the TEXTSPLITCHAR
        ' attributes the road text test reads are added by the job.
        SymbolOf(IO.Path.Combine(SymDir, "VT_BM_TEXT.dwg"), AttDef("TEXTSPLIT"), AttDef("TEXTSPLITROTATE"))
        SymbolOf(IO.Path.Combine(SymDir, "FzgAnzahl.dwg"), AttDef("ZAHL"))
        ' Like VT_VZ_101 with DB_IDSTR added, for the bulk ID tests.
        Symbol("VT_VZ_205", 0.5, "DB_ID", "DB_IDSTR", "MASTSICHT_ID", "MAST_ID", "$BlInsLine_MAST;1", "$BlInsLine_MASTSICHT;1")
        pReady2 = True
        Return doc
    End Function

    Private Shared Function Attributes(doc As Document, brId As ObjectId) As Dictionary(Of String, AttributeReference)
        ' Keyed by tag; with a repeated tag the last attribute read wins.
        Dim res As New Dictionary(Of String, AttributeReference)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each aid As ObjectId In CType(tr.GetObject(brId, OpenMode.ForRead), BlockReference).AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                res(ar.Tag) = ar
            Next
        End Using
        Return res
    End Function

    <Fact>
    Public Sub RoadText_SplitsTheTextIntoCharactersAlongItsAngle()
        Dim doc As Document = Start2()
        ' Insert point (5,5), then 0, the text ABC and 90; the characters come out stacked upward
        ' in y.
        TestHost.Answer("5,5", "0", "ABC", "90")
        AppGlobal.addVerkehrObj_BodenText()
        Assert.Equal({"VT_BM_TEXT@VT_TEXT"}, Blocks(doc))
        Dim a As Dictionary(Of String, AttributeReference) = Attributes(doc, TestHost.ModelSpaceIds(doc, "INSERT").Single)
        Assert.Equal("ABC", a("TEXTSPLIT").TextString)
        For i As Integer = 0 To 2
            Assert.Equal("ABC".Substring(i, 1), a("TEXTSPLITCHAR" & i).TextString)
            Assert.Equal(5.0, a("TEXTSPLITCHAR" & i).AlignmentPoint.X, 6)
            ' Character i at y 5 + 0.6 i: A at 5, B at 5.6, C at 6.2, all at x 5.
            Assert.Equal(5 + i * 0.6, a("TEXTSPLITCHAR" & i).AlignmentPoint.Y, 6)
        Next
    End Sub

    ''' <summary>Kerb (0,0)-(20,0), road edge 5 m away and the two end lines, as polylines (on the given layers).</summary>
    Private Shared Function ParkingCurves(doc As Document, ParamArray layers As String()) As ObjectId()
        ' Kerb along y 0, road edge along y 5, end lines at x 0 and x 20, a 20 by 5 area. When
        ' layers are given, four are needed, one per curve in this order, each created with colour
        ' 7 before its curve is added.
        Dim curves As Polyline() = {Pline(0, 0, 20, 0), Pline(0, 5, 20, 5), Pline(0, 0, 0, 5), Pline(20, 0, 20, 5)}
        Dim ids As New List(Of ObjectId)
        For i As Integer = 0 To 3
            If layers.Length > 0 Then
                Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                    TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.createLayer(tr, doc.Database, layers(i), 7)
                    tr.Commit()
                End Using
                curves(i).Layer = layers(i)
            End If
            ids.Add(SymbolLibrary.AddEntity(doc, curves(i)))
        Next
        Return ids.ToArray
    End Function

    <Fact>
    Public Sub ParkingArea_CreateDividesIntoStalls_DissolveKeepsTheBoundaries()
        Dim doc As Document = Start2()
        Dim ids As ObjectId() = ParkingCurves(doc)
        ' Kerb, road edge and the two end lines, in the order the job asks for them.
        TestHost.Answer(ids(0), ids(1), ids(2), ids(3))
        AppGlobal.addVerkehrObj_ParkplatzFlaeche()
        Dim lines As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Except leaves only what the job drew; each new curve must lie on VT_PP, the layer of
            ' the Parken row.
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc).Except(ids)
                Dim c As Curve = tr.GetObject(id, OpenMode.ForRead)
                Assert.Equal("VT_PP", c.Layer)
                ' Rounded to six decimals and joined by commas, e.g. "5,0,5,5" for the divider
                ' from (5,0) to (5,5).
                lines.Add(String.Join(",", {c.StartPoint.X, c.StartPoint.Y, c.EndPoint.X, c.EndPoint.Y}.Select(Function(v) Math.Round(v, 6))))
            Next
        End Using
        ' the road edge and both end lines, then a divider every 5 m from the kerb to the road edge
        Assert.Equal({"0,5,20,5", "0,0,0,5", "20,0,20,5", "0,0,0,5", "5,0,5,5", "10,0,10,5", "15,0,15,5", "20,0,20,5"}, lines)
        ' Dissolving with ALL and an empty answer must leave exactly the four original curves, in
        ' their order.
        TestHost.Answer("ALL", "")
        AppGlobal.explodeParkplatzFlaeche()
        Assert.Equal(ids, TestHost.ModelSpaceIds(doc))
        ' none of the four curves keeps the dissolved area's XData
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.All(ids, Sub(id) Assert.Null(tr.GetObject(id, OpenMode.ForRead).XData))
        End Using
    End Sub

    <Fact>
    Public Sub ParkingArea_EndLineShortOfTheKerb_DividesUpToTheKerbEnd()
        Dim doc As Document = Start2()
        ' The right end line at x 20.5 starts at y 0.5, short of the kerb and beyond its end.
        Dim ids As ObjectId() = {SymbolLibrary.AddEntity(doc, Pline(0, 0, 20, 0)), SymbolLibrary.AddEntity(doc, Pline(0, 5, 20, 5)),
                                 SymbolLibrary.AddEntity(doc, Pline(0, 0, 0, 5)), SymbolLibrary.AddEntity(doc, Pline(20.5, 0.5, 20.5, 5))}
        TestHost.Answer(ids(0), ids(1), ids(2), ids(3))
        AppGlobal.addVerkehrObj_ParkplatzFlaeche()
        Dim dividers As New List(Of Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc).Except(ids)
                Dim c As Curve = tr.GetObject(id, OpenMode.ForRead)
                ' Only curves starting on the kerb line y 0 count: the left end line's copy and
                ' the dividers; the road edge starts at y 5 and the right end line at y 0.5.
                If c.StartPoint.Y = 0 Then dividers.Add(Math.Round(c.StartPoint.X, 6))
            Next
        End Using
        ' the end line meets the kerb's extension at x 20.5: the stalls run to the kerb's end at 20
        Assert.Equal({0.0, 0.0, 5.0, 10.0, 15.0, 20.0}, dividers)
    End Sub

    <Fact>
    Public Sub ParkCounts_FindAreasByLayer_ThenCountTheVehiclesOfAKategoriePerRegion()
        Dim doc As Document = Start2()
        ' Kerb on _1_Gehsteig, road edge on _2_Strasse, both end lines on _3_Richtung: the layers
        ' the find job reads the area by.
        Dim ids As ObjectId() = ParkingCurves(doc, "_1_Gehsteig", "_2_Strasse", "_3_Richtung", "_3_Richtung")
        ' PKW names the vehicle block the job inserts.
        TestHost.Answer("PKW")
        HMapLoad.HMapCommands.HMapVerkehr_findParkFlaechen()
        ' all boundaries more than 4.2 m apart: stalls 2.5 m wide, one vehicle in each
        Assert.Equal(8, Blocks(doc).Where(Function(x) x.StartsWith("PKW@")).Count)
        ' Blocks and ModelSpaceIds share model space order, so the index of the FzgAnzahl entry
        ' picks its block reference.
        Dim count As ObjectId = TestHost.ModelSpaceIds(doc, "INSERT")(Blocks(doc).FindIndex(Function(x) x.StartsWith("FzgAnzahl@")))
        ' 20 m over stalls 2.5 m wide gives 8.
        Assert.Equal("8", SymbolLibrary.Att(doc, count, "ZAHL"))
        ' Kategorie K set in the property grid goes to the area's vehicles (layer HMapVerk_ParkPlatzFzgK)
        doc.Editor.SetImpliedSelection({ids(0)})
        ' Selecting the kerb makes the area the property grid's object; PGPropertyValueChanged is
        ' then called as the grid would after an edit, to apply the new Kategorie.
        CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapVerkParkplatzFlaeche).TypePlatzKAT = "K"
        HMapSelection.PGPropertyValueChanged(AppGlobal.HMapMainUI.PG_HMapMain)

        ' The region covers x 0 to 10 over the full 5 m depth, half the area: four stalls of 2.5
        ' m.
        Dim region As Polyline = Pline(0, 0, 10, 0, 10, 5, 0, 5)
        region.Closed = True
        ' Saved as a counter block: the region and one attribute whose default "Anzahl: " stays in
        ' front of the count.
        SymbolOf(IO.Path.Combine(SymDir, "ZAEHLER.dwg"), region, AttDef("N=COUNT;HMapVerk_ParkPlatzFzg*;KATEGORIE;KATEGORIE;K", "Anzahl: "))
        Dim counter As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' At the origin, so the region lies over the left half of the area.
            counter = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite), IO.Path.Combine(SymDir, "ZAEHLER.dwg"), Point3d.Origin, doc.Database.Clayer, New Scale3d(1), 0, True)
            tr.Commit()
        End Using
        TestHost.Answer(New ObjectId() {counter}, "")
        HMapLoad.HMapCommands.HMapVerkehr_ParkflaechenAnzahlPerRegion()
        ' Four vehicles of Kategorie K inside the region give "Anzahl: 4".
        Assert.Equal("Anzahl: 4", SymbolLibrary.Att(doc, counter, "N=COUNT;HMapVerk_ParkPlatzFzg*;KATEGORIE;KATEGORIE;K"))
    End Sub

    <Fact>
    Public Sub ParkLabels_DrawTheAreasFoundByLayer()
        Dim doc As Document = Start2()
        Dim ids As ObjectId() = ParkingCurves(doc, "_1_Gehsteig", "_2_Strasse", "_3_Richtung", "_3_Richtung")
        ' No vehicle name is queued, so only lines are drawn: the road edge and both end lines,
        ' plus dividers at 0, 2.5 up to 20, nine in all, 12 entities.
        HMapLoad.HMapCommands.HMapVerkehr_ParkplatzZahlBeschriftung()
        ' the road edge, both end lines and a divider every 2.5 m (no vehicle name: no vehicles, no count)
        Assert.Equal(12, TestHost.ModelSpaceIds(doc).Except(ids).Count())
    End Sub

    <Fact>
    Public Sub BulkScale_ScalesViewsAndSignsAboutTheirMast()
        Dim doc As Document = Start()
        Dim ids As ObjectId() = DrawMastViewSign(doc)
        ' the parents are found by their IDs (as the database gives them)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Mast and view share MAST_ID M1, view and sign share MASTSICHT_ID S1; the sign gets
            ' no MAST_ID, so it reaches its mast only through the view.
            For Each a As String() In {({"0", "MAST_ID", "M1"}), ({"1", "MAST_ID", "M1"}), ({"1", "MASTSICHT_ID", "S1"}), ({"2", "MASTSICHT_ID", "S1"})}
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, CType(tr.GetObject(ids(CInt(a(0))), OpenMode.ForRead), BlockReference).AttributeCollection, a(1), a(2))
            Next
            tr.Commit()
        End Using
        TestHost.Answer("2")
        HMapLoad.HMapCommands.HMapVerkehr_ScaleVzGlobal()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference() = ids.Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), BlockReference)).ToArray
            ' The mast stays and each child's offset from it is doubled: the view, 2 to the right,
            ' moves to (14,10); the sign, (4,2) away, moves to (18,14). Scaling about the view
            ' would put the sign at (16,14). View and sign get scale 2, the mast keeps 1.
            Assert.Equal(New Point3d(10, 10, 0), br(0).Position)
            Assert.Equal(New Point3d(14, 10, 0), br(1).Position)
            Assert.Equal(New Point3d(18, 14, 0), br(2).Position)
            Assert.Equal(1.0, br(0).ScaleFactors.X, 6)
            Assert.Equal(2.0, br(1).ScaleFactors.X, 6)
            Assert.Equal(2.0, br(2).ScaleFactors.X, 6)
        End Using
    End Sub

    <Fact>
    Public Sub BulkIds_OldIdAndGzGoIntoDbIdStr_ResetEmptiesTheIds()
        Dim doc As Document = Start2()
        Dim sign As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            sign = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite), IO.Path.Combine(SymDir, "VT_VZ_205.dwg"), New Point3d(5, 5, 0), doc.Database.Clayer, New Scale3d(1), 0, True)
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, CType(tr.GetObject(sign, OpenMode.ForRead), BlockReference).AttributeCollection, "DB_ID", "42")
            tr.Commit()
        End Using
        ' Copies DB_ID into DB_IDSTR as OLDID:42.
        HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs()
        Assert.Equal("OLDID:42", SymbolLibrary.Att(doc, sign, "DB_IDSTR"))
        Dim gz As String = IO.Path.Combine(SymDir, "gz.txt")
        ' Lines of DB_ID;GZ: 42 matches the sign, 7 matches none.
        IO.File.WriteAllText(gz, "42;A-3" & vbCrLf & "7;B-1" & vbCrLf)
        TestHost.Answer(gz)
        ' message IDs count messages of every type: the job's one message is the error
        Dim errs As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
        HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile()
        ' The new entry is appended after the existing one, joined by "|".
        Assert.Equal("OLDID:42|GZ:A-3", SymbolLibrary.Att(doc, sign, "DB_IDSTR"))
        ' no sign with DB_ID 7: reported
        Assert.Equal(errs + 1, TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err))
        ' A second SaveOldIDs leaves OLDID:42 once; the reset empties DB_ID while DB_IDSTR keeps
        ' both entries.
        HMapLoad.HMapCommands.HMapVerkehr_SaveOldIDs()
        HMapLoad.HMapCommands.HMapVerkehr_ResetVzIDs()
        Assert.Equal("", SymbolLibrary.Att(doc, sign, "DB_ID"))
        Assert.Equal("OLDID:42|GZ:A-3", SymbolLibrary.Att(doc, sign, "DB_IDSTR"))
    End Sub

    <Fact>
    Public Sub BulkIds_GzStartingLikeAnEntryAlreadyThere_IsAdded()
        Dim doc As Document = Start2()
        Dim sign As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            sign = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite), IO.Path.Combine(SymDir, "VT_VZ_205.dwg"), New Point3d(5, 5, 0), doc.Database.Clayer, New Scale3d(1), 0, True)
            Dim atts As AttributeCollection = CType(tr.GetObject(sign, OpenMode.ForRead), BlockReference).AttributeCollection
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, atts, "DB_ID", "42")
            ' DB_IDSTR already holds GZ:A-30, which begins with the coming GZ:A-3.
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, atts, "DB_IDSTR", "GZ:A-30")
            tr.Commit()
        End Using
        Dim gz As String = IO.Path.Combine(SymDir, "gz.txt")
        IO.File.WriteAllText(gz, "42;A-3" & vbCrLf)
        TestHost.Answer(gz)
        HMapLoad.HMapCommands.HMapVerkehr_SetDBIDSTR_fromGZFile()
        ' Added all the same: entries are compared whole, not by their start.
        Assert.Equal("GZ:A-30|GZ:A-3", SymbolLibrary.Att(doc, sign, "DB_IDSTR"))
    End Sub

    <Fact>
    Public Sub Db_DelMasts_ErasesMastsKnownInTheDbWithTheirSigns_MarksMismatches()
        Dim doc As Document = Start2()
        ' Login empties the tables before the two masts are inserted.
        Login()
        Using conn As New Npgsql.NpgsqlConnection("Host=127.0.0.1;Database=hmap_verkehr;Username=hmap;Password=hmap")
            conn.Open()
            ' M1 at x 10 and M2 at x 30, both at y 10.
            For Each row As Object() In {({"M1", 10.0}), ({"M2", 30.0})}
                Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO verk_mast (vs_id, vs_geom2d_x, vs_geom2d_y, block_name) VALUES (@id, @x, 10, 'AL_AL_Mast_allgemein')", conn)
                    cmd.Parameters.AddWithValue("id", row(0))
                    cmd.Parameters.AddWithValue("x", row(1))
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        ' The symbol for the block name the database rows carry.
        Symbol("AL_AL_Mast_allgemein", 0.3, "MAST_ID")
        Dim ids As New List(Of ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(doc.Database.CurrentSpaceId, OpenMode.ForWrite)
            ' Block, x, attribute tag and value: mast M1 at (10,10) as in the database, a mast at
            ' (30,10) where the database has M2 but the drawing X, and sign 42 at (12,10).
            For Each m As Object() In {({"AL_AL_Mast_allgemein", 10.0, "MAST_ID", "M1"}), ({"AL_AL_Mast_allgemein", 30.0, "MAST_ID", "X"}), ({"VT_VZ_205", 12.0, "DB_ID", "42"})}
                Dim id As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, ms, IO.Path.Combine(SymDir, m(0) & ".dwg"), New Point3d(m(1), 10, 0), doc.Database.Clayer, New Scale3d(1), 0, True)
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, m(2), m(3))
                ids.Add(id)
            Next
            ' the sign's mast reference line ends at mast M1
            For Each aid As ObjectId In CType(tr.GetObject(ids(2), OpenMode.ForRead), BlockReference).AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForWrite)
                If ar.Tag.StartsWith("$BlInsLine_MAST;") Then ar.Position = New Point3d(10, 10, 0)
            Next
            tr.Commit()
        End Using
        HMapLoad.HMapCommands.HMapVerkehr_delMastObjsThatExistsInDB()
        ' M1 and the sign linked to it are erased; the mast at 30 stays with MAST_ID emptied, and
        ' one text names both IDs, M2 from the database and X from the drawing.
        Assert.Equal({ids(1)}, TestHost.ModelSpaceIds(doc, "INSERT"))
        Assert.Equal("", SymbolLibrary.Att(doc, ids(1), "MAST_ID"))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim t As DBText = tr.GetObject(TestHost.ModelSpaceIds(doc, "TEXT").Single, OpenMode.ForRead)
            Assert.Equal("Datenbank: M2 / AutoCAD: X", t.TextString)
        End Using
    End Sub

End Class


