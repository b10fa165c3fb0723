' Jobs of the VALIS GIS client (the VALIS tab UC_ValisMain, ValisApp, ValisDoc, HMapValis2*) against
' the database "valis" (PostgreSQL through the Oracle.DataAccess stand-in, db/start-postgres.sh).
' Each test puts its own GIS rows (IDs 9001..) into version 1 and the point symbol ValisGisPoint.dwg
' into the VALIS symbol folder, then runs the tab's handlers on a fresh drawing.
Imports System.IO
Imports System.Reflection
Imports Bricscad.ApplicationServices
Imports Oracle.DataAccess.Client
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports HSettings = TORTERIO.HMap.My.MySettings

Public Class ValisTests

    ''' <summary>
    ''' Returns the shared default settings instance, so every test writes to the same object; a
    ''' setting changed here stays changed for later tests unless a test puts it back, as the
    ''' Finally blocks further down do.
    ''' </summary>
    Private Shared ReadOnly Property S As HSettings
        Get
            Return HSettings.Default
        End Get
    End Property

    ''' <summary>Runs SQL on the VALIS database with the values as bind variables :p0, :p1, ...</summary>
    Private Shared Function Sql(text As String, ParamArray values As Object()) As Object
        ' Each call opens and closes its own connection, so no transaction spans two calls and
        ' every statement takes effect on its own before the next one runs.
        Using conn As New OracleConnection("User Id=hmap;Password=hmap;Data Source=(DESCRIPTION=(ADDRESS=(PROTOCOL=TCP)(HOST=127.0.0.1)(PORT=5432))(CONNECT_DATA=(SID=valis)))")
            conn.Open()
            Using cmd As New OracleCommand(text, conn)
                ' The parameters are named p0, p1, … in the order of the values, which is how the
                ' SQL texts below refer to them.
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.Add(New OracleParameter("p" & i, values(i)))
                Next
                ' ExecuteScalar gives the first column of the first row, or Nothing when there is
                ' no row; for DELETE, INSERT and UPDATE the callers ignore the result.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Test rows: points 9001 (100,100) and 9002 (5000,5000), line 9011 from 9001 to (200,150), label 9021.</summary>
    Private Shared Sub SeedRows()
        ' Removes every row with an ID of 9000 or more from the four tables, so each test starts
        ' with only the rows inserted below; rows under 9000 are left alone.
        For Each t As String In {"V_1_PUNKT", "V_1_GRAFIK", "V_1_BESCH", "V_1_LEITUNG"}
            Sql("DELETE FROM " & t & " WHERE ID >= :p0", 9000)
        Next
        ' Each array is {ID, X, Y}: p(1) and p(2) bind to :p0 and :p1, which fill both the point
        ' geometry and the X and Y columns. The ID goes in as a Long and NR is "N" plus the ID.
        ' For example, {9001, 100, 100} gives point 9001 at (100,100) with NR "N9001". Every
        ' seeded point gets Z 7.5, the height later expected in the HOEHE attribute.
        For Each p As Decimal() In {New Decimal() {9001, 100, 100}, New Decimal() {9002, 5000, 5000}}
            Sql("INSERT INTO V_1_PUNKT (SDO, ID, LAYER, ""USER"", ""DATE"", LAST_USER, LAST_UPDATE, CODE, X, Y, Z, XN, YN, RN, XH, YH, RH, NR) " &
                "VALUES (SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(:p0, :p1, NULL), NULL, NULL), :p2, 5, 0, now(), 0, now(), '12', :p0, :p1, 7.5, 0, 0, 0, 0, 0, 0, :p3)",
                p(1), p(2), CLng(p(0)), "N" & p(0))
        Next
        Sql("INSERT INTO V_1_GRAFIK (SDO, ID, LAYER, ""DATE"", LAST_UPDATE, CODE, PUNKT_ID) VALUES " &
            "(SDO_GEOMETRY(2002, NULL, NULL, SDO_ELEM_INFO_ARRAY(1, 2, 1), SDO_ORDINATE_ARRAY(100, 100, 200, 150)), :p0, 6, now(), now(), '3', VARRAY_LONG(9001))", 9011L)
        ' Label 9021 at (150,120) with the text "Beschriftung A". GisEntities later reports this
        ' text as the block's first attribute.
        Sql("INSERT INTO V_1_BESCH (SDO, ID, LAYER, ""DATE"", LAST_UPDATE, CODE, TEXT, X, Y) VALUES " &
            "(SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(150, 120, NULL), NULL, NULL), :p0, 7, now(), now(), '1', :p1, 150, 120)", 9021L, "Beschriftung A")
    End Sub

    ''' <summary>A fresh drawing, the palette with its VALIS tab (loaded, version 1 chosen), the test rows and the point symbol.</summary>
    Private Shared Function ValisDrawing() As Document
        ' Points the tab's connection settings at the test database and preselects database entry
        ' 1. The module switch is on only while the set-up below runs and is turned off again
        ' before returning.
        S.VALIS_ORA_ConnIP = "127.0.0.1"
        S.VALIS_ORA_ConnPort = "5432"
        S.VALIS_ORA_SID = "valis"
        S.VALIS_ORA_LoginUser = "hmap"
        S.VALIS_ORA_LoginPwd = "hmap"
        S.VALIS_SQL_DbLastSelectedID = 1
        S.ModuleUse_Valis = True
        ' The tab lists the drawing templates of its template folder (one .dwt here).
        Dim tplDir As String = Path.Combine(Path.GetTempPath(), "hmap_valis_templates")
        ' Writes an empty drawing as the single template, so the tab's template list has exactly
        ' one entry, Valis.dwt.
        Directory.CreateDirectory(tplDir)
        Using tpl As New Database(True, True)
            tpl.SaveAs(Path.Combine(tplDir, "Valis.dwt"), DwgVersion.Current)
        End Using
        S.VALIS_TemplateFolder = tplDir
        ' The drawing is created before the rows are seeded and before the tab is loaded, so the
        ' tab's handlers act on this document.
        Dim doc As Document = TestHost.NewDrawing()
        SeedRows()
        ' The point symbol (with its attributes) and the label base block, in the VALIS symbol folder.
        For Each sym As String In {"ValisGisPoint", "ValisLabelBase"}
            ' A symbol file that already exists is kept as it is, whatever it holds; only a
            ' missing one is written.
            Dim symFile As String = Path.Combine(AppConstants.getValisSymbolFolder(), sym & ".dwg")
            If File.Exists(symFile) Then Continue For
            Using db As New Database(True, True)
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    ' Opens the block table for reading only to find the model space record, which
                    ' is opened for writing.
                    Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                    ' A circle of radius 0.5 at the origin gives the block visible geometry.
                    Dim c As New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5)
                    ms.AppendEntity(c)
                    tr.AddNewlyCreatedDBObject(c, True)
                    ' Only ValisGisPoint gets attribute definitions: PNR, HOEHE, VALIS_ID and
                    ' VALIS_CODE, in that order, each at (1,0,0). ValisLabelBase gets none.
                    For Each tag As String In If(sym = "ValisGisPoint", {"PNR", "HOEHE", "VALIS_ID", "VALIS_CODE"}, {})
                        ' The arguments are position, default value (empty), tag, prompt (the tag
                        ' again) and text style (none).
                        Dim ad As New AttributeDefinition(New Point3d(1, 0, 0), "", tag, tag, ObjectId.Null)
                        ms.AppendEntity(ad)
                        tr.AddNewlyCreatedDBObject(ad, True)
                    Next
                    tr.Commit()
                End Using
                ' The file is saved only after the transaction has committed, so the written
                ' drawing holds the circle and the attributes.
                db.SaveAs(symFile, DwgVersion.Current)
            End Using
        Next
        ' Finalisation runs only when no VALIS control exists yet; the user interface is then
        ' initialised in every case.
        If ValisApp.pUIValisControl Is Nothing Then HMapLoad.HMapInitialize.myFinalize()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' What the HMapLoad command does after its licence check: the document handler.
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        ' The user shows the palette and picks the VALIS tab: its Load lists the databases.
        Dim ps As Bricscad.Windows.PaletteSet = TestHost.SharedField(GetType(HMapLoad), "pHMapPaletteSet")
        ' The palette steps run only while the control's shared instance is not yet the
        ' application's VALIS control. Showing the palette and activating its last tab, which is
        ' the VALIS tab, followed by DoEvents, lets the tab's Load run.
        If UC_ValisMain.SharedInstance IsNot ValisApp.pUIValisControl Then
            ps.Visible = True
            ' The last tab is the VALIS one, as the first test asserts by its name.
            ps.Activate(ps.Count - 1)
            System.Windows.Forms.Application.DoEvents()
            ' Back to the HMap tab (document events on again), palette hidden.
            ps.Activate(0)
            ps.Visible = False
        End If
        ' Turned off after set-up, so later code in the tests does not see the module as in use.
        S.ModuleUse_Valis = False
        Return doc
    End Function

    Private Shared Sub Click(name As String)
        ' Calls a private instance handler of the tab by name, with a Nothing sender and empty
        ' event arguments. A wrong name makes GetMethod return Nothing and the call fails with a
        ' NullReferenceException; an exception inside the handler arrives wrapped in a
        ' TargetInvocationException.
        GetType(UC_ValisMain).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ValisApp.pUIValisControl, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>"DXF name|table ID|first attribute" of each model space entity with VALIS XData, sorted.</summary>
    Private Shared Function GisEntities(doc As Document) As List(Of String)
        ' Entries look like "INSERT|V_1_PUNKT 9001|N9001": DXF name, then XData values 2 and 3
        ' (table and ID), then the first attribute's text.
        Dim res As New List(Of String)
        ' The transaction only reads and is never committed; disposing it leaves the drawing
        ' unchanged.
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
                Dim ent As Entity = tr.GetObject(id, OpenMode.ForRead)
                Dim xd As TypedValue() = If(ent.XData Is Nothing, {}, ent.XData.AsArray)
                ' Skips entities whose XData has fewer than four values or whose first application
                ' name is not ValisGisBaseData. Only the first registered application is checked.
                If xd.Length < 4 OrElse CStr(xd(0).Value) <> "ValisGisBaseData" Then Continue For
                Dim att As String = ""
                Dim br As BlockReference = TryCast(ent, BlockReference)
                ' Only block references with attributes contribute text; polylines and other
                ' entities get an empty third field.
                If br IsNot Nothing AndAlso br.AttributeCollection.Count > 0 Then
                    att = CType(tr.GetObject(br.AttributeCollection(0), OpenMode.ForRead), AttributeReference).TextString
                End If
                res.Add(id.ObjectClass.DxfName & "|" & CStr(xd(2).Value) & " " & CStr(xd(3).Value) & "|" & att)
            Next
        End Using
        ' The sort gives a fixed order for the equality assertions, independent of model space
        ' order; that is why "INSERT|V_1_BESCH" comes before "INSERT|V_1_PUNKT" and "LWPOLYLINE"
        ' comes last.
        res.Sort()
        Return res
    End Function

    <Fact>
    Public Sub ValisTab_ListsDatabasesAndTables_AndMarksTheDrawing()
        Dim doc As Document = ValisDrawing()
        Dim ps As Bricscad.Windows.PaletteSet = TestHost.SharedField(GetType(HMapLoad), "pHMapPaletteSet")
        ' The VALIS tab must be the palette set's last entry, the one that ValisDrawing activates.
        Assert.Equal("VALIS", ps(ps.Count - 1).Name)
        Dim ui As UC_ValisMain = ValisApp.pUIValisControl
        ' The default query leaves out the entry VALIS-DATENBANK.
        Assert.Equal({"VALIS [1]"}, ui.COMB_01_DbSelect.Items.Cast(Of String).ToArray)
        Dim tables As String() = ui.COMB_02_QryFilterTablename.Items.Cast(Of String).ToArray
        Assert.Contains("V_1_PUNKT", tables)
        Assert.Contains("V_1_LEITUNG", tables)
        ' The chosen database is kept in the drawing (model space XData).
        Click("COMB_01_PlotViewSelect_SelectedIndexChanged")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            ' Value 2 holds the database name and value 3 its ID, matching the list entry "VALIS
            ' [1]".
            Dim xd As TypedValue() = ms.GetXDataForApplication("ValisDwgSettings").AsArray
            Assert.Equal("VALIS", xd(2).Value)
            Assert.Equal(1, CInt(xd(3).Value))
        End Using
    End Sub

    <Fact>
    Public Sub NewFromTemplate_InTheFolderUnderTheAppsPath_OpensACopy()
        Dim doc As Document = ValisDrawing()
        ' the template folder named as the setting's default names it: under the apps path
        Dim apps As String = S.TORTERIOAcadAppsPath
        Try
            S.TORTERIOAcadAppsPath = Path.GetTempPath()
            ' The folder names the apps path by the placeholder token. With the apps path set to
            ' the temporary folder, it names the same hmap_valis_templates folder that
            ' ValisDrawing filled.
            S.VALIS_TemplateFolder = "<TORTERIOAcadAppsPath>\hmap_valis_templates"
            ValisApp.pUIValisControl.COMB_02_NewTemplateFile.Text = "Valis.dwt"
            Click("CMD_02_NewFile_Create_Click_1")
        Finally
            S.TORTERIOAcadAppsPath = apps
        End Try
        ' A successful creation is expected to make a different document the active one.
        Assert.NotSame(doc, Application.DocumentManager.MdiActiveDocument)
    End Sub

    <Fact>
    Public Sub QueryWindow_DrawsTheGisObjectsInsideWithTheirXData()
        Dim doc As Document = ValisDrawing()
        TestHost.Answer(New Point3d(1000, 1000, 0), New Point3d(0, 0, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        Assert.Equal({"INSERT|V_1_BESCH 9021|Beschriftung A", "INSERT|V_1_PUNKT 9001|N9001", "LWPOLYLINE|V_1_GRAFIK 9011|"}, GisEntities(doc).ToArray)
    End Sub

    <Fact>
    Public Sub QueryAll_AfterAWindowQuery_DrawsTheObjectsOutsideTheWindow()
        Dim doc As Document = ValisDrawing()
        ' This window holds only point 9002; the following query of all objects must add the line
        ' and the label, which lie outside it.
        TestHost.Answer(New Point3d(4900, 4900, 0), New Point3d(5100, 5100, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        Click("CMD_Query_FromDbALL_Click")
        Assert.Contains("LWPOLYLINE|V_1_GRAFIK 9011|", GisEntities(doc))
        Assert.Contains("INSERT|V_1_BESCH 9021|Beschriftung A", GisEntities(doc))
    End Sub

    <Fact>
    Public Sub QueryWithFilter_DrawsTheMatchingRowsOnly_AndNeedsAFilter()
        Dim doc As Document = ValisDrawing()
        Dim ui As UC_ValisMain = ValisApp.pUIValisControl
        ' The first run has an empty filter: a new message must be logged and nothing drawn.
        ui.COMB_02_QueryFunction.SelectedIndex = 0
        ui.COMB_02_QryFilterTablename.SelectedItem = "V_1_PUNKT"
        ui.TXT_02_QueryFilter_Value.Text = ""
        Dim before As Long = TORTERIOMessaging.MessagesLastID()
        Click("CMD_02_QueryFunction_Execute_Click")
        Assert.True(TORTERIOMessaging.MessagesLastID() > before)
        Assert.Empty(GisEntities(doc))

        ' The filter is an SQL condition on the NR column; only row 9002 matches.
        ui.TXT_02_QueryFilter_Value.Text = "NR = 'N9002'"
        Click("CMD_02_QueryFunction_Execute_Click")
        Assert.Equal({"INSERT|V_1_PUNKT 9002|N9002"}, GisEntities(doc).ToArray)
    End Sub

    <Fact>
    Public Sub RemoveGisData_StripsTheValisXDataFromTheSelection()
        Dim doc As Document = ValisDrawing()
        ' The window query first gives the three objects in the box, and then "ALL" answers the
        ' selection prompt of the remove handler.
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(1000, 1000, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        Assert.Equal(3, GisEntities(doc).Count)
        TestHost.Answer("ALL", "")
        Click("CMD_GisDataRemoveFromGeom_Click")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
                Dim xd As ResultBuffer = tr.GetObject(id, OpenMode.ForRead).XData
                ' Group code 1001 marks an XData application name. No such name may still contain
                ' VALIS in any letter case, which also covers the changed-flag and per-table
                ' applications.
                Assert.True(xd Is Nothing OrElse Not xd.AsArray.Any(Function(t) t.TypeCode = 1001 AndAlso CStr(t.Value).ToUpper.Contains("VALIS")))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SdoFilter_TakesTheCornersInEitherOrder()
        ' The four values are two corners as x1, y1, x2, y2. Swapping the corners must give the
        ' same SQL. For {10.5, 20, 5, 8}, the expected ordinate array starts with the smaller
        ' corner: 5, 8, 10.5, 20.
        Dim a As String = ValisDbConnect.getSdoFilterSql("V_1_PUNKT", {10.5, 20, 5, 8})
        Assert.Equal(a, ValisDbConnect.getSdoFilterSql("V_1_PUNKT", {5, 8, 10.5, 20}))
        Assert.Contains("SDO_ordinate_array(5,8,10.5,20)", a)
    End Sub

    ''' <summary>The VALIS environment shipped beside db/valis.sql (db/valis.env), found from this source file.</summary>
    Private Shared Function ShippedEnvironment(<System.Runtime.CompilerServices.CallerFilePath> Optional src As String = "") As String
        ' CallerFilePath is filled in at compile time with this source file's path, so the
        ' environment is found at ../db/valis.env relative to the tests folder. This works only
        ' where that source tree is present.
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(src), "..", "db", "valis.env"))
    End Function

    <Fact>
    Public Sub QueryWindow_DrawsEachLineWithAVertexPerPointID()
        Dim doc As Document = ValisDrawing()
        ' A second line from point 9001 to point 9003, which lies outside the window.
        Sql("INSERT INTO V_1_PUNKT (SDO, ID, LAYER, CODE, X, Y, Z, NR) VALUES (SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(:p0, :p1, NULL), NULL, NULL), :p2, 5, '12', :p0, :p1, 1, :p3)", 2000, 1500, 9003L, "N9003")
        Sql("INSERT INTO V_1_GRAFIK (SDO, ID, LAYER, CODE, PUNKT_ID) VALUES " &
            "(SDO_GEOMETRY(2002, NULL, NULL, SDO_ELEM_INFO_ARRAY(1, 2, 1), SDO_ORDINATE_ARRAY(100, 100, 2000, 1500)), :p0, 6, '3', VARRAY_LONG(:p1, :p2))", 9012L, 9001, 9003)
        ' An object of the object table V_1_LEITUNG made of point 9001 (segment type 0) and line 9012 (type 4).
        Sql("DELETE FROM V_1_OBJEKTTYP WHERE ID = :p0", 9031)
        ' The object type row and the object row share the ID 9031. The DELETE above clears the
        ' type row because SeedRows does not clear that table.
        Sql("INSERT INTO V_1_OBJEKTTYP (ID, NAME) VALUES (:p0, :p1)", 9031, "Leitung")
        ' :p0 fills both ID and OBJ_TYPE with 9031. The segment arrays pair 9001 with type 0 and
        ' 9012 with type 4.
        Sql("INSERT INTO V_1_LEITUNG (SDO, ID, OBJ_TYPE, SEGMENT_ID, SEGMENT_TYPE) VALUES " &
            "(SDO_GEOMETRY(2001, NULL, SDO_POINT_TYPE(100, 100, NULL), NULL, NULL), :p0, :p0, VARRAY_LONG(:p1, :p2), VARRAY_LONG(0, 4))", 9031L, 9001, 9012)
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(1000, 1000, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Two polylines exist, 9011 and 9012. Single picks the one whose XData value 3 is 9012
            ' and fails if there is none or more than one.
            Dim pl As Polyline = TestHost.ModelSpaceIds(doc, "LWPOLYLINE").Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Polyline)).Single(Function(p) CInt(p.GetXDataForApplication("ValisGisBaseData").AsArray(3).Value) = 9012)
            ' Both vertices are expected, including (2000,1500) outside the window: one vertex per
            ' point ID of the line.
            Assert.Equal({New Point2d(100, 100), New Point2d(2000, 1500)}, Enumerable.Range(0, pl.NumberOfVertices).Select(Function(i) pl.GetPoint2dAt(i)).ToArray)
            ' The point segment carries the object's row, as the line segment does.
            Dim pnt As Entity = tr.GetObject(TestHost.ModelSpaceIds(doc, "INSERT").Single(Function(id) CInt(tr.GetObject(id, OpenMode.ForRead).GetXDataForApplication("ValisGisBaseData").AsArray(3).Value) = 9001), OpenMode.ForRead)
            ' The point 9001 drawn for the query must also yield data of the V_1_LEITUNG object
            ' that lists it as a segment.
            Assert.NotNull(HMapValis2.HMapValis_DbData.getGisDataFromEntity(tr, pnt, "V_1_LEITUNG"))
        End Using
    End Sub

    <Fact>
    Public Sub QueryWindow_HoldingOnlyAPoint_DrawsThePoint()
        Dim doc As Document = ValisDrawing()
        ' The window holds only point 9002, with no line or label, and the point alone must still
        ' be drawn.
        TestHost.Answer(New Point3d(4900, 4900, 0), New Point3d(5100, 5100, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        Assert.Equal({"INSERT|V_1_PUNKT 9002|N9002"}, GisEntities(doc).ToArray)
    End Sub

    <Fact>
    Public Sub DispRepRegen_DrawsTheSymbolOfAQueriedPoint()
        Dim doc As Document = ValisDrawing()
        ' The shipped environment holds the symbol and the type of point code 12; mode 7 shows the symbol, number and height.
        S.VALIS_EnvironmentFile = ShippedEnvironment()
        ' As at a start with the setting made: the environment and its form are set up anew, which reads the tables.
        ValisEnvironmentContent.pValisEnvContent = Nothing
        ValisEnvironmentContent.pValisEnvForm = Nothing
        ' Sets the display mode of point 9001 to 7. "MODE" is quoted as a column name.
        Sql("UPDATE V_1_PUNKT SET ""MODE"" = :p0 WHERE ID = :p1", 7, 9001L)
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(1000, 1000, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        Click("CMD_DispRepItems_Regen_Click")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Representations are the entities carrying ValisDispRep XData. The list is built
            ' inside the transaction because the entities are opened through it.
            Dim reps As List(Of Entity) = TestHost.ModelSpaceIds(doc).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity)).Where(Function(b) b.GetXDataForApplication("ValisDispRep") IsNot Nothing).ToList
            ' Exactly one block representation is expected, at the position of point 9001.
            Assert.Equal(New Point3d(100, 100, 0), reps.OfType(Of BlockReference).Single.Position)
            Assert.Equal(9001, CInt(reps.OfType(Of BlockReference).Single.GetXDataForApplication("ValisDispRep").AsArray(3).Value))
            ' Number and height are attributes of the symbol.
            Dim atts = reps.OfType(Of BlockReference).Single.AttributeCollection.Cast(Of ObjectId).Select(Function(a) CType(tr.GetObject(a, OpenMode.ForRead), AttributeReference))
            ' Tags in order NR then HOEHE, with the texts N9001 and 7.5. Both values come from the
            ' row SeedRows wrote.
            Assert.Equal({"NR N9001", "HOEHE 7.5"}, atts.Select(Function(a) a.Tag & " " & a.TextString).ToArray)
            ' The line (code 3 of the shipped line table) gets its representation too.
            Assert.Equal(9011, CInt(reps.Single(Function(e) Not TypeOf e Is BlockReference).GetXDataForApplication("ValisDispRep").AsArray(3).Value))
        End Using
    End Sub

    <Fact>
    Public Sub Environment_ReadsEveryEntryOfItsTables_AndSkipsAnEmptyTable()
        ' An environment beside the shipped layer table: two attribute-label entries, a symbol line table of two entries
        ' (each a code line and its data line) and an empty layer colour table.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmap_valis_env")
        ' Builds a private environment: an env folder holding valis.env and a tab folder holding
        ' the tables. The env file names each table as ../tab/NAME, without an extension.
        Directory.CreateDirectory(Path.Combine(dir, "env"))
        Directory.CreateDirectory(Path.Combine(dir, "tab"))
        ' The layer table is copied from the shipped environment's valis-tabellen folder. True
        ' overwrites a copy left by an earlier run.
        File.Copy(Path.Combine(Path.GetDirectoryName(ShippedEnvironment()), "valis-tabellen", "LAYER.lay"), Path.Combine(dir, "tab", "LAYER.lay"), True)
        ' The first line is a version header. Entry A has two tab-indented lines and entry B has
        ' one; both entries must be read.
        File.WriteAllText(Path.Combine(dir, "tab", "ATTR.tat"), "VALIS4.2.1" & vbLf & "A" & vbLf & vbTab & "PUNKT" & vbTab & "1" & vbLf & vbTab & "NR" & vbTab & "1" & vbLf & "B" & vbLf & vbTab & "PUNKT" & vbTab & "2" & vbLf)
        ' The lines of A and B differ only in their fourth tab-separated field, 3.5 against 2.5,
        ' which is the value the Dist assertions below expect.
        File.WriteAllText(Path.Combine(dir, "tab", "SYMB.slin"), "VALIS4.1.1" & vbLf & "A" & vbLf & vbTab & "1" & vbTab & "0" & vbTab & "0" & vbTab & "3.5" & vbTab & "1" & vbTab & "4.5" & vbTab & "0" & vbTab & "POST2" & vbLf &
                          "B" & vbLf & vbTab & "1" & vbTab & "0" & vbTab & "0" & vbTab & "2.5" & vbTab & "1" & vbTab & "4.5" & vbTab & "0" & vbTab & "POST2" & vbLf)
        ' An empty layer colour table, which initialisation must skip without failing.
        File.WriteAllText(Path.Combine(dir, "tab", "LFARB.lfa"), "")
        File.WriteAllText(Path.Combine(dir, "env", "valis.env"), "PROJEKTION" & vbTab & "3" & vbLf & "LAYERTABELLE" & vbTab & "../tab/LAYER" & vbLf &
                          "ATTRIBUTBESCHRIFTUNGSTABELLE" & vbTab & "../tab/ATTR" & vbLf & "SYMBOLLINIENTABELLE" & vbTab & "../tab/SYMB" & vbLf &
                          "LAYERFARBENTABELLE" & vbTab & "../tab/LFARB" & vbLf)
        ' The setting and the two shared objects are restored in Finally, so later tests build
        ' their own environment.
        Dim oldFile As String = S.VALIS_EnvironmentFile
        S.VALIS_EnvironmentFile = Path.Combine(dir, "env", "valis.env")
        ' As at a start: the environment and its form are set up anew, which reads the tables.
        ValisEnvironmentContent.pValisEnvContent = Nothing
        ValisEnvironmentContent.pValisEnvForm = Nothing
        Try
            ' Initialisation must report success even with the empty table.
            Assert.True(ValisEnvironmentContent.initEnvironment(False, False, False))
            Assert.NotNull(ValisEnvironmentContent.getATTRIBUTBESCHRIFTUNGDEF("A"))
            Assert.NotNull(ValisEnvironmentContent.getATTRIBUTBESCHRIFTUNGDEF("B"))
            Assert.Equal(3.5, ValisEnvironmentContent.getSYMBOLLINIEN("A").Dist)
            Assert.Equal(2.5, ValisEnvironmentContent.getSYMBOLLINIEN("B").Dist)
        Finally
            S.VALIS_EnvironmentFile = oldFile
            ValisEnvironmentContent.pValisEnvContent = Nothing
            ValisEnvironmentContent.pValisEnvForm = Nothing
        End Try
    End Sub

    ''' <summary>The property grid's context of a property named LayerName, as the layer name editor gets it.</summary>
    Private Class LayerNameContext
        Implements System.ComponentModel.ITypeDescriptorContext
        ''' <summary>
        ''' The only property the editor reads. Instance returns this object, so the editor finds
        ''' LayerName on it.
        ''' </summary>
        Public Property LayerName As String
        Public ReadOnly Property Container As System.ComponentModel.IContainer Implements System.ComponentModel.ITypeDescriptorContext.Container
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Instance As Object Implements System.ComponentModel.ITypeDescriptorContext.Instance
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property PropertyDescriptor As System.ComponentModel.PropertyDescriptor Implements System.ComponentModel.ITypeDescriptorContext.PropertyDescriptor
            Get
                ' Looks up this object's own LayerName property, giving the editor a descriptor
                ' for a property of that name.
                Return System.ComponentModel.TypeDescriptor.GetProperties(Me)("LayerName")
            End Get
        End Property
        Public Sub OnComponentChanged() Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanged
        End Sub
        Public Function OnComponentChanging() As Boolean Implements System.ComponentModel.ITypeDescriptorContext.OnComponentChanging
            ' Returning True allows the change; the context offers no container and no services.
            Return True
        End Function
        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub LayerNameEditor_PreselectsTheStoredLayer_AndOkReturnsIt()
        ' Only a drawing is needed here, not the tab.
        TestHost.NewDrawing()
        Dim oldFile As String = S.VALIS_EnvironmentFile
        S.VALIS_EnvironmentFile = ShippedEnvironment()
        ValisEnvironmentContent.pValisEnvContent = Nothing
        ValisEnvironmentContent.pValisEnvForm = Nothing
        Try
            Assert.True(ValisEnvironmentContent.initEnvironment(False, False, False))
            ' The property holds the shipped table's second layer; the user opens the list and clicks OK.
            Dim stored As String = F_IDtoNameSelect.DGVSelect.TextToPG(6, ValisEnvironmentContent.getLayerName(6))
            Dim result As Object = Nothing
            ' WhileModal runs the editor and passes its modal form to the second action, which
            ' clicks OK. The value that comes back must be the one preselected.
            SymbolLibrary.WhileModal(Sub() result = New F_IDtoNameSelect.DGVSelect().EditValue(New LayerNameContext, Nothing, stored),
                                     Sub(f) CType(f, F_IDtoNameSelect).CMD_OK.PerformClick())
            Assert.Equal(stored, result)
        Finally
            S.VALIS_EnvironmentFile = oldFile
            ValisEnvironmentContent.pValisEnvContent = Nothing
            ValisEnvironmentContent.pValisEnvForm = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionCheck_WithAWrongPassword_Fails()
        ValisDrawing()
        Dim ui As UC_ValisMain = ValisApp.pUIValisControl
        ' The user types a wrong password into the box (bound to the setting) and checks the connection.
        ui.TXT_UserPwd.Text = "falsch"
        ' The box and the setting both get the wrong password, because the check may read either
        ' one.
        S.VALIS_ORA_LoginPwd = "falsch"
        Dim before As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Exception)
        ' No "Connection successful" box (messages go to the command line here), but the failure.
        Dim boxes As Integer = 0
        ' Counts every modal form shown during the check; none may appear, while a new exception
        ' message must be logged.
        SymbolLibrary.WhileModal(Sub() Click("CMD_04_ConnectionCheck_Click"), Sub(f) boxes += 1)
        Assert.Equal(0, boxes)
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Exception) > before)
    End Sub

    ' ---- object creation, point move, save changed items

    ''' <summary>Opens the creation form of the tab's button, sets the grid's properties and clicks START, then closes the form.</summary>
    Private Shared Sub CreateWithForm(button As String, ParamArray gridValues As Object())
        ' The button's handler opens the form. The form is then reached through its shared field,
        ' not through any return value.
        Click(button)
        Dim f As F_ValisObjectCreate = TestHost.SharedField(GetType(F_ValisObjectCreate), "pFormShared")
        ' gridValues holds name and value pairs, so an odd count fails on the last name. Each pair
        ' sets the named property on the grid's selected object by late binding.
        For i As Integer = 0 To gridValues.Length - 1 Step 2
            CallByName(f.UC_ValisObjectCreate1.PG_CreationPropsGIS.SelectedObject, CStr(gridValues(i)), CallType.Let, gridValues(i + 1))
        Next
        ' START always runs first and Cancel second, which closes the form whatever START did.
        For Each handler As String In {"CMD_OKStart_Click", "CMD_Cancel_Click"}
            GetType(UC_ValisObjectCreate).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.UC_ValisObjectCreate1, {Nothing, EventArgs.Empty})
        Next
    End Sub

    ''' <summary>The model space entities carrying XData of the application.</summary>
    Private Shared Function Flagged(doc As Document, appName As String) As List(Of ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' ToList runs the query while the transaction is still open; a lazy result would open
            ' objects after the transaction is disposed.
            Return TestHost.ModelSpaceIds(doc).Where(Function(id) tr.GetObject(id, OpenMode.ForRead).GetXDataForApplication(appName) IsNot Nothing).ToList
        End Using
    End Function

    <Fact>
    Public Sub CreateObjects_DrawPointLineAndLabelAsTheQueryDoes_MarkedAsChanged()
        Dim doc As Document = ValisDrawing()
        ' The drawing keeps the chosen VALIS database.
        Click("COMB_01_PlotViewSelect_SelectedIndexChanged")
        ' A point at (600,300), then a new line through two new points (with the point in the drawing); a label.
        TestHost.Answer(New Point3d(600, 300, 0))
        ' CreationType 1 with the one answered point (600,300) creates a new point.
        CreateWithForm("CMD_EditAndCreate_PointCreate_Click", "CreationType", 1)
        TestHost.Answer(New Point3d(100, 100, 0), New Point3d(200, 150, 0))
        ' The two answered points become two new point rows plus the line through them.
        CreateWithForm("CMD_EditAndCreate_LineCreate_Click", "CreationType", 1, "CreationType_PUNKT", 1)
        ' The answers are the label's text, then its insertion point.
        TestHost.Answer("Neue Beschriftung", New Point3d(500, 500, 0))
        CreateWithForm("CMD_EditAndCreate_BeschriftungCreate_Click")
        ' The polygon has no creation properties: its START reports the type as not supported.
        Dim cmdLine As New StringWriter
        ' The editor output is sent to a StringWriter so the polygon message can be read, and it
        ' is restored in Finally.
        Dim old As TextWriter = Bricscad.EditorInput.Editor.Output
        Bricscad.EditorInput.Editor.Output = cmdLine
        Try
            CreateWithForm("CMD_EditAndCreate_PolygonCreate_Click")
        Finally
            Bricscad.EditorInput.Editor.Output = old
        End Try
        Assert.Contains("'Valis-POLYGON' noch nicht unterstützt", cmdLine.ToString)

        ' New, unsaved objects get negative IDs counting down per table: three points -1 to -3,
        ' one line and one label at -1 each. The polygon adds nothing.
        Assert.Equal({"INSERT|V_1_BESCH -1|Neue Beschriftung", "INSERT|V_1_PUNKT -1|", "INSERT|V_1_PUNKT -2|", "INSERT|V_1_PUNKT -3|", "LWPOLYLINE|V_1_GRAFIK -1|"}, GisEntities(doc).ToArray)
        ' All five created objects carry the changed flag.
        Assert.Equal(5, Flagged(doc, "ValisGisBaseChangedFlag").Count)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Single fails unless exactly one polyline was drawn.
            Dim pl As Polyline = tr.GetObject(TestHost.ModelSpaceIds(doc, "LWPOLYLINE").Single, OpenMode.ForRead)
            Assert.Equal({New Point2d(100, 100), New Point2d(200, 150)}, Enumerable.Range(0, pl.NumberOfVertices).Select(Function(i) pl.GetPoint2dAt(i)).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub CreateForm_Cancel_ClosesWithCancel()
        ValisDrawing()
        Click("CMD_EditAndCreate_PointCreate_Click")
        Dim f As F_ValisObjectCreate = TestHost.SharedField(GetType(F_ValisObjectCreate), "pFormShared")
        GetType(UC_ValisObjectCreate).GetMethod("CMD_Cancel_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f.UC_ValisObjectCreate1, {Nothing, EventArgs.Empty})
        ' After Cancel, the form must report it was closed with Cancel.
        Assert.Equal(UC_ValisObjectCreate.FormCloseType.Cancel, f.UC_ValisObjectCreate1.FormClosedWith)
    End Sub

    <Fact>
    Public Sub PointMove_MovesThePickedPointAndMarksItChanged()
        Dim doc As Document = ValisDrawing()
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(1000, 1000, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        ' In the 0..1000 window only point 9001 carries the per-table point application, so Single
        ' returns it.
        Dim pnt As ObjectId = Flagged(doc, "ValisGisBaseData_V_1_PUNKT").Single
        ' The answers are the entity to pick, then its new position.
        TestHost.Answer(pnt, New Point3d(300, 250, 0))
        Click("CMD_EditAndCreate_PointMove_Click")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(pnt, OpenMode.ForRead)
            Assert.Equal(New Point3d(300, 250, 0), br.Position)
            Assert.NotNull(br.GetXDataForApplication("ValisGisBaseChangedFlag"))
        End Using
    End Sub

    ''' <summary>A changed grid row as the property grid passes it to PropertyValueChanged.</summary>
    Private Class ChangedGridItem
        Inherits System.Windows.Forms.GridItem
        ''' <summary>
        ''' Label and value are the only data the grid item carries; every other member returns
        ''' Nothing or False.
        ''' </summary>
        Private ReadOnly pLabel As String, pValue As Object
        Public Sub New(label As String, value As Object)
            pLabel = label
            pValue = value
        End Sub
        Public Overrides ReadOnly Property GridItems As System.Windows.Forms.GridItemCollection
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property GridItemType As System.Windows.Forms.GridItemType
            Get
                Return System.Windows.Forms.GridItemType.Property
            End Get
        End Property
        Public Overrides ReadOnly Property Label As String
            Get
                Return pLabel
            End Get
        End Property
        Public Overrides ReadOnly Property Parent As System.Windows.Forms.GridItem
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property PropertyDescriptor As System.ComponentModel.PropertyDescriptor
            Get
                Return Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property Value As Object
            Get
                ' The value passed on is the new one; the old value goes into the event arguments
                ' separately.
                Return pValue
            End Get
        End Property
        Public Overrides Function [Select]() As Boolean
            Return False
        End Function
    End Class

    <Fact>
    Public Sub SaveChangedItems_NewPointIntoAnEmptyTable_GetsIDOne()
        ValisDrawing()
        ' A version without points yet.
        Sql("DELETE FROM V_1_PUNKT WHERE ID >= :p0", 9000)
        Click("COMB_01_PlotViewSelect_SelectedIndexChanged")
        TestHost.Answer(New Point3d(400, 400, 0))
        ' The new point is given code 12 through the grid.
        CreateWithForm("CMD_EditAndCreate_PointCreate_Click", "CreationType", 1, "Code", 12)
        Try
            Click("CMD_Save_SaveChangedItems_Click")
            ' The saved row is found by its coordinates, bound as doubles.
            Assert.Equal(1L, CLng(Sql("SELECT ID FROM V_1_PUNKT WHERE X = :p0 AND Y = :p1", 400.0, 400.0)))
        Finally
            ' Its ID lies below the test rows that SeedRows clears.
            Sql("DELETE FROM V_1_PUNKT WHERE X = :p0 AND Y = :p1 AND ID < :p2", 400.0, 400.0, 9000)
        End Try
    End Sub

    <Fact>
    Public Sub SaveChangedItems_WritesTheEditedLabelAndTheNewPoint()
        Dim doc As Document = ValisDrawing()
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(1000, 1000, 0))
        Click("CMD_Query_FromDbWINDOW_Click")
        ' The label's text edited in the tab's grid, a new point at (400,400).
        Dim label As ObjectId = Flagged(doc, "ValisGisBaseData_V_1_BESCH").Single
        TestHost.Answer(label)
        Click("CMD_EditAndCreate_BeschriftungEdit_Click")
        ' Grid items are named table:ID, and this selects the label whose properties the grid
        ' shows.
        ValisApp.pUIValisControl.COMB_02_SelectedObjects.SelectedItem = "V_1_BESCH:9021"
        GetType(UC_ValisMain).GetMethod("PG_02_ObjectProperties_PropertyValueChanged", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ValisApp.pUIValisControl,
            {Nothing, New System.Windows.Forms.PropertyValueChangedEventArgs(New ChangedGridItem("TEXT", "E Neu"), "Beschriftung A")})
        TestHost.Answer(New Point3d(400, 400, 0))
        CreateWithForm("CMD_EditAndCreate_PointCreate_Click", "CreationType", 1, "Code", 12)
        ' The queried point 9001 has no changed flag, so the new point is the only point entity
        ' that has both applications.
        Dim pnt As ObjectId = Flagged(doc, "ValisGisBaseData_V_1_PUNKT").Intersect(Flagged(doc, "ValisGisBaseChangedFlag")).Single

        Click("CMD_Save_SaveChangedItems_Click")
        ' The save must write the label's new text into its existing row.
        Assert.Equal("E Neu", Sql("SELECT TEXT FROM V_1_BESCH WHERE ID = :p0", 9021L))
        ' The new point gets an ID above 9002 and keeps the code 12 set in the form.
        Assert.Equal("12", Sql("SELECT CODE FROM V_1_PUNKT WHERE X = :p0 AND Y = :p1 AND ID > :p2", 400.0, 400.0, 9002L))
        ' A save clears every changed flag.
        Assert.Empty(Flagged(doc, "ValisGisBaseChangedFlag"))
        ' The saved point moved and saved again: its one row moves along.
        TestHost.Answer(pnt, New Point3d(450, 420, 0))
        Click("CMD_EditAndCreate_PointMove_Click")
        Click("CMD_Save_SaveChangedItems_Click")
        ' After moving the point and saving again, there must still be only one new row, now at
        ' (450,420); the second save updates that row instead of inserting another.
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM V_1_PUNKT WHERE ID > :p0", 9002L)))
        Assert.Equal(1L, CLng(Sql("SELECT COUNT(*) FROM V_1_PUNKT WHERE X = :p0 AND Y = :p1 AND ID > :p2", 450.0, 420.0, 9002L)))
    End Sub

End Class
