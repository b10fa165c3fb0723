' The draw-function tab (catalogue, drag of a function into the drawing, the draw functions and the
' layer filter) and drawing from survey codes.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports DrawFunc = TORTERIO.HMap.UC_HMapDrawUI.HMapDrawFunc

''' <summary>
''' Tests the draw-function tab and the survey-code drawing by writing catalogue XML, symbol
''' drawings and code lists into fresh temp folders, pointing the shared settings at them and
''' reloading the tab. A draw function runs through Drag: the function goes into the tab's property
''' grid, the drop point and then the function's prompt answers are queued in TestHost, and a
''' left-button mouse move over the tree starts the drag. Each test opens a new drawing with Start.
''' Filter rows picked with SelectFilterRow supply the pattern that the functions combine with their
''' layer names. Results are read back from model-space entities, layers, attributes or written
''' files in fresh transactions.
''' </summary>
Public Class DrawFunctionTests

    ''' <summary>
    ''' Shared settings. TORTERIOAcadAppsPath is repointed by LoadCatalogue and CodeList, and the
    ''' symbol folders by LoadSymbols.
    ''' </summary>
    Private Shared ReadOnly Settings As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default

    ' ------------------------------------------------------------------ helpers

    Private Shared Function Start() As Document
        Dim doc As Document = TestHost.NewDrawing()
        ' The user interface is initialized only while the main UI does not exist yet, so later
        ' tests reuse the same tab controls.
        If HMapLoad.HMapMainUI Is Nothing Then HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' Unlike the settings tests, a new document handler is made for every drawing.
        AppGlobal.AcadDocHandler = New AcadDocHandler(Bricscad.ApplicationServices.Application.DocumentManager)
        Return doc
    End Function

    Private Shared ReadOnly Property Ui As UC_HMapDrawUI
        Get
            Return HMapLoad.HMapDrawUI
        End Get
    End Property

    ''' <summary>Writes a catalogue into a fresh HMapNET\HMapDrawFunctions folder and lets the tab find and load it.</summary>
    Private Shared Sub LoadCatalogue(functions As String, filters As String)
        ' A new GUID folder per call keeps catalogues written by earlier tests out of this one.
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "drawf_" & Guid.NewGuid().ToString("N"))
        ' The tab looks for catalogues under the apps path in HMapNET\HMapDrawFunctions.
        Dim dir As String = root & "\HMapNET\HMapDrawFunctions"
        IO.Directory.CreateDirectory(dir)
        IO.File.WriteAllText(dir & "\HMap_Kataster_T.xml",
            "<?xml version=""1.0""?><HMapDrawFuncConfig><HMapDrawFunctions>" & functions &
            "</HMapDrawFunctions><HMapLayerFilters>" & filters & "</HMapLayerFilters></HMapDrawFuncConfig>")
        Settings.TORTERIOAcadAppsPath = root
        ' Clears the tab's private pEnableEvaluated flag before Initialize runs. Initialize must
        ' then return True with the new catalogue loaded.
        GetType(UC_HMapDrawUI).GetField("pEnableEvaluated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Ui, False)
        Assert.True(Ui.Initialize())
    End Sub

    Private Shared Function Func(name As String, tree As String, funcName As String, Optional layer As String = "", Optional block As String = "") As String
        ' Values are inserted into the XML without escaping, so names passed here must not contain
        ' "<" or "&".
        Return $"<DrawFunction><Name>{name}</Name><TreePosition>{tree}</TreePosition><FunctionName>{funcName}</FunctionName><LayerName>{layer}</LayerName><BlockName>{block}</BlockName></DrawFunction>"
    End Function

    Private Shared Function Filter(name As String, filterStr As String) As String
        Return $"<LayerFilter><FilterName>{name}</FilterName><FilterString>{filterStr}</FilterString></LayerFilter>"
    End Function

    ''' <summary>Selects the filter row (selected and current) in the grid of the tab.</summary>
    Private Shared Sub SelectFilterRow(index As Integer)
        Dim row As DataGridViewRow = Ui.DGV_LayerReplaces.Rows(index)
        ' The row is made both current and selected. Cell 1 is used because cell 0 holds the tick
        ' box and cell 2 the filter string.
        Ui.DGV_LayerReplaces.CurrentCell = row.Cells(1)
        row.Selected = True
    End Sub

    ''' <summary>The tree node of a catalogue function by its path ("Group\Name").</summary>
    Private Shared Function Node(path As String) As TreeNode
        ' Tree node keys are "\" followed by the path, and Find searches all levels. Nothing is
        ' returned when the path is absent.
        Dim found As TreeNode() = Ui.TREE_HMapDraw_Functions.Nodes.Find("\" & path, True)
        Return If(found.Length = 0, Nothing, found(0))
    End Function

    ''' <summary>Drags the function shown in the property grid from the tree into the drawing (drop point, then the function's answers).</summary>
    Private Shared Sub Drag(func As DrawFunc, ParamArray answers As Object())
        ' The grid's selected object is the function the drag carries.
        Ui.PG_HMapDrawFunc.SelectedObject = func
        ' The drop point is queued first, ahead of the function's own answers, because the drop is
        ' asked for before them.
        TestHost.Answer(New Point3d(0, 0, 0))
        TestHost.Answer(answers)
        ' A mouse move with the left button down over the tree is what starts the drag.
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ui.TREE_HMapDraw_Functions, {New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0)})
    End Sub

    Private Shared Function NewFunc(funcName As String, Optional layer As String = "", Optional block As String = "") As DrawFunc
        ' Name and function name are the same, and the tree position is always "Test".
        Return New DrawFunc With {.Name = funcName, .TreePosition = "Test", .FunctionName = funcName, .LayerName = layer, .BlockName = block}
    End Function

    Private Shared Function LayerOf(doc As Document, id As ObjectId) As String
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(id, OpenMode.ForRead), Entity).Layer
        End Using
    End Function

    Private Shared Function Layer(doc As Document, name As String) As LayerTableRecord
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim lt As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead)
            ' Returns Nothing when the drawing has no layer of that name.
            If Not lt.Has(name) Then Return Nothing
            Return tr.GetObject(lt(name), OpenMode.ForRead)
        End Using
    End Function

    ' ------------------------------------------------------------------ survey codes

    ''' <summary>A symbol folder with a point symbol PKT (PNR) and a tree symbol BAUM, loaded as the symbol library.</summary>
    Private Shared Sub PointSymbols()
        LoadSymbols(Sub(dir)
                        ' "PNR=" gives an attribute with an empty default, which WriteSymbol also
                        ' lists in the .cfg.
                        WriteSymbol(dir, "PKT", "Punkte", "PNR=")
                        WriteSymbol(dir, "BAUM", "Punkte", "PNR=")
                    End Sub)
    End Sub

    ''' <summary>Inserts a PKT point with its number and the line code of the survey (XData "HMapPoint", entry 14).</summary>
    Private Shared Function AddCodedPoint(doc As Document, pnr As String, x As Double, y As Double, code As String) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
            Dim info As Type2Block = HMapSymbols.HMapBlockInfos("TORTERIOKey_PKT")
            ' Inserted at Z 400 on the current layer through the key "TORTERIOKey_PKT".
            Dim id As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, ms, info.BlockFullName, New Point3d(x, y, 400), doc.Database.Clayer, New Scale3d(1), 0, True)
            Dim br As BlockReference = tr.GetObject(id, OpenMode.ForWrite)
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "PNR", pnr, False, False)
            ' The application name must be registered in the RegApp table before XData under that
            ' name can be attached.
            Dim rat As RegAppTable = tr.GetObject(doc.Database.RegAppTableId, OpenMode.ForWrite)
            If Not rat.Has("HMapPoint") Then
                Dim r As New RegAppTableRecord With {.Name = "HMapPoint"}
                rat.Add(r)
                tr.AddNewlyCreatedDBObject(r, True)
            End If
            ' Group code 1001 names the application, then 14 strings of code 1000 follow. Only the
            ' 14th holds the code, so code "1" gives 13 empty strings followed by "1".
            Dim vals As New List(Of TypedValue) From {New TypedValue(1001, "HMapPoint")}
            For i As Integer = 1 To 14
                vals.Add(New TypedValue(1000, If(i = 14, code, "")))
            Next
            br.XData = New ResultBuffer(vals.ToArray())
            tr.Commit()
            Return id
        End Using
    End Function

    ''' <summary>A code list in the code-list folder, chosen in the main tab: code 1 = tree symbol and a fence line on ZAUN.</summary>
    Private Shared Sub CodeList()
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "drawf_cod_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(root & "\HMapNET\HMapCodeLists")
        ' One data row of 23 semicolon-separated fields. Only code 1, order 0, symbol BAUM,
        ' PLINESTARTCONTINUE, layer ZAUN and the text Zaun are filled.
        Dim row As String() = Enumerable.Repeat("", 23).ToArray()
        row(1) = "1" : row(2) = "0" : row(5) = "BAUM" : row(11) = "PLINESTARTCONTINUE" : row(13) = "ZAUN" : row(22) = "Zaun"
        ' A header line starting with "#" comes before the data row.
        IO.File.WriteAllText(root & "\HMapNET\HMapCodeLists\codes.csv", "# Code;CodeOrder;..." & vbCrLf & String.Join(";", row) & vbCrLf)
        Settings.TORTERIOAcadAppsPath = root
        Dim combo As ComboBox = HMapLoad.HMapMainUI.COMB_SurveyCodingFileName
        ' Only this file is offered, and selecting it makes it the code list in use.
        combo.Items.Clear()
        combo.SelectedIndex = combo.Items.Add("codes.csv")
    End Sub

    <Fact>
    Public Sub SurveyCodes_PointsAndLines_SetSymbolsAndDrawTheFence()
        Dim doc As Document = Start()
        PointSymbols()
        CodeList()
        AddCodedPoint(doc, "1", 0, 0, "1")
        AddCodedPoint(doc, "2", 10, 0, "1")
        AddCodedPoint(doc, "3", 10, 10, "1")
        ' Invokes the main tab's private click handler directly, with Nothing as the sender.
        GetType(UC_HMapMainUI).GetMethod("CMD_SurveyCodingDraw_PointAndLine_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(HMapLoad.HMapMainUI, {Nothing, EventArgs.Empty})
        Dim plines As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LWPOLYLINE")
        Assert.Single(plines)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim pl As Polyline = tr.GetObject(plines(0), OpenMode.ForRead)
            Assert.Equal("ZAUN", pl.Layer)
            ' The three points coded 1 are joined in insertion order, so the third vertex is point
            ' 3 at (10, 10).
            Assert.Equal(3, pl.NumberOfVertices)
            Assert.Equal(New Point2d(10, 10), pl.GetPoint2dAt(2))
            Dim inserts As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
            ' All three PKT inserts are replaced by the BAUM symbol named for code 1.
            Assert.Equal(3, inserts.Count)
            For Each id As ObjectId In inserts
                Assert.Equal("BAUM", CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Name)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SurveyCodes_UnknownCode_IsReportedAndNoLineDrawn()
        Dim doc As Document = Start()
        PointSymbols()
        CodeList()
        ' Code 7 is not in the code list.
        AddCodedPoint(doc, "1", 0, 0, "7")
        AddCodedPoint(doc, "2", 10, 0, "7")
        Dim last As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        AppGlobal.drawLinesSurveyCoded()
        ' At least one message of any type is logged, and no polyline is drawn.
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > last)
        Assert.Empty(TestHost.ModelSpaceIds(doc, "LWPOLYLINE"))
    End Sub

    ' ------------------------------------------------------------------ catalogue

    <Fact>
    Public Sub Catalogue_LoadsTreeAndFilters_SavesAndDeletesFunctions()
        Start()
        ' Backslashes in a tree position make nested groups: "Linien\Grenzen" puts Gerade two
        ' levels down.
        LoadCatalogue(Func("Gerade", "Linien\Grenzen", "Linie", "GR_*") & Func("Kreis", "Kreise", "Kreis"),
                      Filter("Kataster", "K_??_*") & Filter("Kanal", "KM_*"))
        Assert.Equal("HMap_Kataster_T.xml", Ui.COMB_HMapDrawMain_ConfigFile.Text)
        Assert.Equal("Linie", CType(Node("Linien\Grenzen\Gerade").Tag, DrawFunc).FunctionName)
        Assert.NotNull(Node("Kreise\Kreis"))
        Assert.Equal(2, Ui.DGV_LayerReplaces.Rows.Count)
        ' Cell 2 of a filter row holds the filter string; here it is the second filter, "KM_*".
        Assert.Equal("KM_*", Ui.DGV_LayerReplaces.Rows(1).Cells(2).Value)

        ' a new function saved to the tree, then deleted again with its emptied group
        Dim handler = Sub(name As String) GetType(UC_HMapDrawUI).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ui, {Ui, EventArgs.Empty})
        handler("CMD_DrawFunc_NewForTree_Click")
        Dim f As DrawFunc = Ui.PG_HMapDrawFunc.SelectedObject
        f.Name = "Bogen" : f.TreePosition = "Linien\Bogen" : f.FunctionName = "Bogen"
        Assert.True(f.isReadyForSave())
        handler("CMD_DrawFunc_SaveToTree_Click")
        ' The tree node holds the very object that was edited in the grid, not a copy.
        Assert.Same(f, Node("Linien\Bogen\Bogen").Tag)
        Ui.TREE_HMapDraw_Functions.SelectedNode = Node("Linien\Bogen\Bogen")
        handler("CMD_DrawFunc_DeleteFromTree_Click")
        ' Deleting the only function of Linien\Bogen also removes that group, while its sibling
        ' Grenzen stays.
        Assert.Null(Node("Linien\Bogen"))
        Assert.NotNull(Node("Linien\Grenzen\Gerade"))
    End Sub

    <Fact>
    Public Sub Catalogue_FunctionNeedsKnownNameAndItsInputs()
        ' "Gerade" is a catalogue name used as a function name, and it is not ready to save.
        Assert.False(NewFunc("Gerade").isReadyForSave())
        Assert.False(NewFunc("Block einfügen").isReadyForSave())
        ' "Block einfügen" becomes ready only once a block name is set.
        Assert.True(NewFunc("Block einfügen", block:="BAUM").isReadyForSave())
        ' "Lisp-Funktion" is not ready with only a name, tree position and function name set.
        Assert.False(NewFunc("Lisp-Funktion").isReadyForSave())
    End Sub

    ' ------------------------------------------------------------------ drag a function into the drawing

    <Fact>
    Public Sub Drag_LineFunction_MakesCombinedLayerAndDrawsLine()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Gerade", "Linien", "Linie", "*GR_L"), Filter("Kataster", "K_??_*"))
        SelectFilterRow(0)
        ' The answers after the drop are the start point, the end point and an empty answer that
        ' ends the command.
        Drag(NewFunc("Linie", "*GR_L"), New Point3d(0, 0, 0), New Point3d(10, 5, 0), "")
        ' The filter row K_??_* and the function layer *GR_L give the layer K_GR_L, which must
        ' exist after the drag.
        Assert.NotNull(Layer(doc, "K_GR_L"))
        Dim lines As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LINE")
        Assert.Single(lines)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.Equal(New Point3d(10, 5, 0), CType(tr.GetObject(lines(0), OpenMode.ForRead), Line).EndPoint)
        End Using
    End Sub

    <Fact>
    Public Sub Drag_DrawFunctions_DrawOnTheLayerTheyMakeCurrent()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Gerade", "Linien", "Linie", "*GR_L"), Filter("Kataster", "K_??_*"))
        SelectFilterRow(0)
        Drag(NewFunc("Linie", "*GR_L"), New Point3d(0, 0, 0), New Point3d(10, 5, 0), "")
        Drag(NewFunc("Polylinie", "*GR_P"), New Point3d(0, 0, 0), New Point3d(10, 5, 0), "")
        ' The circle gets a point and the text answer "2".
        Drag(NewFunc("Kreis", "*GR_K"), New Point3d(0, 0, 0), "2")
        Drag(NewFunc("Bogen", "*GR_B"), New Point3d(0, 0, 0), New Point3d(5, 5, 0), New Point3d(10, 0, 0))
        ' Single requires exactly one entity of each type. Each must sit on its own combined
        ' layer, so every drag switched the current layer.
        Assert.Equal({"K_GR_L", "K_GR_P", "K_GR_K", "K_GR_B"}, {"LINE", "LWPOLYLINE", "CIRCLE", "ARC"}.Select(Function(t) LayerOf(doc, TestHost.ModelSpaceIds(doc, t).Single())).ToArray())
    End Sub

    <Fact>
    Public Sub Drag_WithoutFilterRow_ReportsAndDrawsNothing()
        Dim doc As Document = Start()
        ' The function layer "GR" is given, but the catalogue has no filter rows, so none can be
        ' selected.
        LoadCatalogue(Func("Gerade", "Linien", "Linie", "GR"), "")
        Dim out As New IO.StringWriter()
        Dim old As IO.TextWriter = Bricscad.EditorInput.Editor.Output
        ' Editor output is redirected to catch the message, and is restored in Finally even if the
        ' drag throws.
        Bricscad.EditorInput.Editor.Output = out
        Try
            Drag(NewFunc("Linie", "GR"), New Point3d(0, 0, 0), New Point3d(10, 5, 0), "")
        Finally
            Bricscad.EditorInput.Editor.Output = old
        End Try
        Assert.Contains("Bitte im Layerfilter die Gruppenzeile aktivieren", out.ToString())
        Assert.Empty(TestHost.ModelSpaceIds(doc, "LINE"))
    End Sub

    ' ------------------------------------------------------------------ DKM layer conversion

    <Fact>
    Public Sub DkmToOecad_MovesEntitiesToTypedTargetLayers()
        Dim doc As Document = Start()
        LoadCatalogue(Func("DKM", "DKM", "DKM_to_ÖCAD"), Filter("ÖCAD", "OE_????_?"))
        SelectFilterRow(0)
        ' Lines on GR, a text on GST, and a line on LONG.
        Dim ln As ObjectId = SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(5, 0, 0)), "GR")
        Dim txt As ObjectId = SymbolLibrary.AddEntity(doc, New DBText With {.TextString = "12", .Height = 1}, "GST")
        Dim keep As ObjectId = SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(0, 5, 0)), "LONG")
        Drag(NewFunc("DKM_to_ÖCAD"))
        ' The layer name is padded with "_" to the four "?" of OE_????_? and the entity letter is
        ' appended: GR becomes OE_GR___L, and the text on GST becomes OE_GST__T.
        Assert.Equal("OE_GR___L", LayerOf(doc, ln))
        Assert.Equal("OE_GST__T", LayerOf(doc, txt))
        ' The LONG line is left on its layer.
        Assert.Equal("LONG", LayerOf(doc, keep))
    End Sub

    <Fact>
    Public Sub DkmToPrilevex_CopiesParcelLinesToBLayer()
        Dim doc As Document = Start()
        LoadCatalogue(Func("DKM", "DKM", "DKM_to_PRILEVEX"), Filter("P", "*"))
        SelectFilterRow(0)
        ' A red line on KG and a line on GR.
        Dim ln As ObjectId = SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(5, 0, 0)) With {.ColorIndex = 1}, "KG")
        SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(0, 5, 0)), "GR")
        Drag(NewFunc("DKM_to_PRILEVEX"))
        Dim layers As List(Of String) = TestHost.ModelSpaceIds(doc, "LINE").Select(Function(id) LayerOf(doc, id)).ToList()
        ' Three lines: the two originals and one copy of the KG line on KG_B. The GR line gets no
        ' copy.
        Assert.Equal(3, layers.Count)
        Assert.Contains("KG_B", layers)
        Assert.DoesNotContain("GR_B", layers)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The original KG line is switched from red to ByLayer color.
            Assert.True(CType(tr.GetObject(ln, OpenMode.ForRead), Entity).Color.IsByLayer)
        End Using
    End Sub

    ' ------------------------------------------------------------------ DKM deleted markers

    <Fact>
    Public Sub MarkErased_LineGetsMidpointMarkerAndDeletedLayer()
        Dim doc As Document = Start()
        PointSymbols()
        ' Drawing scale 1000 before the marker is inserted.
        AppGlobal.HMapDWGMassstab = 1000
        LoadCatalogue(Func("Löschen", "DKM", "DKM-Element-Löschen", "DEL", "BAUM"), Filter("Alle", "*"))
        SelectFilterRow(0)
        Dim ln As ObjectId = SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(10, 0, 0)), "GR")
        ' The line is picked, then an empty answer ends the function.
        Drag(NewFunc("DKM-Element-Löschen", "DEL", "BAUM"), ln, "")
        ' The erased line moves to the function layer with L appended: DEL becomes DELL.
        Assert.Equal("DELL", LayerOf(doc, ln))
        Dim markers As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Assert.Single(markers)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(markers(0), OpenMode.ForRead)
            Assert.Equal("BAUM", br.Name)
            Assert.Equal("DEL", br.Layer)
            ' The BAUM marker sits at the midpoint (5, 0, 0) of the line, on the layer DEL, turned
            ' π/2 from the line along X.
            Assert.Equal(New Point3d(5, 0, 0), br.Position)
            Assert.Equal(Math.PI / 2, br.Rotation, 6)
        End Using
    End Sub

    ' ------------------------------------------------------------------ band, break lines

    <Fact>
    Public Sub BreakLines_SplitsBothCurvesAtTheirCrossing()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Brechen", "Edit", "Kreuzende L brechen"), "")
        ' A horizontal line from 0 to 10 and a vertical one at x 4 from -5 to 5 cross at (4, 0).
        Dim a As ObjectId = SymbolLibrary.AddEntity(doc, New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)))
        Dim b As ObjectId = SymbolLibrary.AddEntity(doc, New Line(New Point3d(4, -5, 0), New Point3d(4, 5, 0)))
        Drag(NewFunc("Kreuzende L brechen"), a, b)
        Dim lines As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LINE")
        ' Each line is split at the crossing: lengths 4 and 6 for the first, 5 and 5 for the
        ' second. The picked original a no longer exists.
        Assert.Equal(4, lines.Count)
        Assert.DoesNotContain(a, lines)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim lengths As List(Of Double) = lines.Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Line).Length).OrderBy(Function(l) l).ToList()
            Assert.Equal({4.0, 5.0, 5.0, 6.0}, lengths.Select(Function(l) Math.Round(l, 6)))
        End Using
    End Sub

    <Fact>
    Public Sub BreakLines_SameCurveTwice_IsRefused()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Brechen", "Edit", "Kreuzende L brechen"), "")
        Dim a As ObjectId = SymbolLibrary.AddEntity(doc, New Line(New Point3d(0, 0, 0), New Point3d(10, 0, 0)))
        ' Picking the same line twice leaves it as the only line, unsplit.
        Drag(NewFunc("Kreuzende L brechen"), a, a)
        Assert.Equal({a}, TestHost.ModelSpaceIds(doc, "LINE"))
    End Sub

    <Fact>
    Public Sub Band_Filled_HatchesTheClosedPolyline()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Band", "Flächen", "Band"), "")
        Dim pl As New Polyline()
        For Each p As Point2d In {New Point2d(0, 0), New Point2d(10, 0), New Point2d(10, 10), New Point2d(0, 10)}
            pl.AddVertexAt(pl.NumberOfVertices, p, 0, 0, 0)
        Next
        pl.Closed = True
        SymbolLibrary.AddEntity(doc, pl, "FL")
        ' The square is the only model-space entity, so index 0 picks it; "Gefüllt" asks for the
        ' filled band.
        Drag(NewFunc("Band"), TestHost.ModelSpaceIds(doc)(0), "Gefüllt")
        Dim hatches As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "HATCH")
        Assert.Single(hatches)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim h As Hatch = tr.GetObject(hatches(0), OpenMode.ForRead)
            Assert.Equal("SOLID", h.PatternName)
            Assert.Equal("FL", h.Layer)
            ' A SOLID hatch on the polyline's layer FL covering the 10 × 10 square, area 100.
            Assert.Equal(100.0, h.Area, 6)
        End Using
    End Sub

    ' ------------------------------------------------------------------ parcel division export

    <Fact>
    Public Sub TrennstueckExport_WritesTrnFileNextToDrawing()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Export", "Teilung", "Trennstück-Export", block:="TRENN"), "")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
            ' A block definition with no attribute definitions; the attribute references are added
            ' straight to the insert.
            Dim btr As New BlockTableRecord() With {.Name = "TRENN"}
            bt.Add(btr)
            tr.AddNewlyCreatedDBObject(btr, True)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim br As New BlockReference(Point3d.Origin, btr.ObjectId)
            ms.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)
            For Each kv As String() In {({"NR", "7"}), ({"FLAECHE", "123,6"}), ({"GNR_AUS", "12/1"}), ({"NUTZ_AUS", "Acker Wiese"}), ({"GNR_ZU", "12/2"}), ({"NUTZ_ZU", "Garten"})}
                Dim ar As New AttributeReference() With {.Tag = kv(0), .TextString = kv(1)}
                br.AttributeCollection.AppendAttribute(ar)
                tr.AddNewlyCreatedDBObject(ar, True)
            Next
            tr.Commit()
        End Using
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "drawf_" & Guid.NewGuid().ToString("N") & ".dwg")
        ' The drawing is saved first so the export has a file path; the .trn file is written next
        ' to it.
        doc.Database.SaveAs(file, DwgVersion.Current)
        Drag(NewFunc("Trennstück-Export", block:="TRENN"))
        Dim trn As String = IO.Path.ChangeExtension(file, "trn")
        Assert.True(IO.File.Exists(trn))
        ' The area "123,6" with a comma decimal becomes FL=124, and the space in "Acker Wiese"
        ' becomes a slash.
        Assert.Equal("TR=7 FL=124 BE=o GV=12/1 BV=Acker/Wiese GZ=12/2 BZ=Garten", IO.File.ReadAllText(trn).Trim())
    End Sub

    ' ------------------------------------------------------------------ layer filter freeze/thaw

    <Fact>
    Public Sub LayerState_FreezesAndThawsByTickedFilterRows()
        Dim doc As Document = Start()
        LoadCatalogue("", Filter("Kataster", "K_*") & Filter("Kanal", "KM_*") & Filter("Rest", "X*"))
        SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(1, 1, 0)), "K_GR")
        SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(1, 1, 0)), "KM_WI")
        SymbolLibrary.AddEntity(doc, New Line(Point3d.Origin, New Point3d(1, 1, 0)), "XY")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' KM_WI is frozen before the filter is applied.
            CType(tr.GetObject(Layer(doc, "KM_WI").ObjectId, OpenMode.ForWrite), LayerTableRecord).IsFrozen = True
            tr.Commit()
        End Using
        ' Row 0 (K_*) is unticked and row 1 (KM_*) ticked. Row 2 keeps its loaded value.
        Ui.DGV_LayerReplaces.Rows(0).Cells(0).Value = 0
        Ui.DGV_LayerReplaces.Rows(1).Cells(0).Value = 1
        AppGlobal.HMapDraw_SetLayerFilter()
        ' K_GR, under the unticked row, gets frozen. KM_WI, under the ticked row, is thawed
        ' although it was frozen. XY stays thawed.
        Assert.True(Layer(doc, "K_GR").IsFrozen)
        Assert.False(Layer(doc, "KM_WI").IsFrozen)
        Assert.False(Layer(doc, "XY").IsFrozen)
    End Sub

    ' ------------------------------------------------------------------ catalogue export / import

    Private Shared Sub Click(handler As String)
        ' Runs a private click handler of the tab by name, with the tab as the sender.
        GetType(UC_HMapDrawUI).GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Ui, {Ui, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Catalogue_Export_WritesXmlAndReloadsItFromTheFolder()
        Start()
        LoadCatalogue(Func("Gerade", "Linien", "Linie", "GR"), Filter("Kataster", "K_*"))
        ' While the timer runs, the file dialog that appears is accepted with the name "Export".
        Using t As Timer = ProfileDrawTests.OnModal(Sub(f) ProfileDrawTests.FileDialogAccept(f, "Export"))
            Click("CMD_DrawFunc_ConfigExport_Click")
        End Using
        ' The export lands in the catalogue folder as Export.xml.
        Dim file As String = Settings.TORTERIOAcadAppsPath & "\HMapNET\HMapDrawFunctions\Export.xml"
        Assert.True(IO.File.Exists(file))
        Assert.Contains("<FilterString>K_*</FilterString>", IO.File.ReadAllText(file))
        ' After the export the tab switches to the new file, and its tree still holds the
        ' function.
        Assert.Equal("Export.xml", Ui.COMB_HMapDrawMain_ConfigFile.Text)
        Assert.Equal("Linie", CType(Node("Linien\Gerade").Tag, DrawFunc).FunctionName)
    End Sub

    <Fact>
    Public Sub Catalogue_ImportText_ReplacesTheFunctions()
        Start()
        LoadCatalogue(Func("Gerade", "Linien", "Linie", "GR"), Filter("Kataster", "K_*"))
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "drawf_" & Guid.NewGuid().ToString("N") & ".txt")
        ' A header line, then two semicolon-separated rows. In the first, the quotes around "Baum"
        ' are dropped; the second has only four fields.
        IO.File.WriteAllText(file, "Name;TreePosition;-;FunctionName;LayerName;LispString;BlockName" & vbCrLf & """Baum"";Bäume;;Block einfügen;VEG;;BAUM" & vbCrLf & "Kreis;Kreise;;Kreis" & vbCrLf)
        ' the open dialog, then the message that asks to export the imported data
        Using t As Timer = ProfileDrawTests.OnModal(Sub(f)
                                                        ' Two modal forms are expected. The one with a
                                                        ' ComboBox is the open dialog; the other is the
                                                        ' message, answered with OK.
                                                        If f.Controls.OfType(Of ComboBox).Any() Then ProfileDrawTests.FileDialogAccept(f, file) Else f.DialogResult = DialogResult.OK
                                                    End Sub, 2)
            Click("CMD_DrawFunc_ConfigImport_Click")
        End Using
        ' The import replaces the functions, so the old Gerade is gone.
        Assert.Null(Node("Linien\Gerade"))
        Dim baum As DrawFunc = Node("Bäume\Baum").Tag
        Assert.Equal("BAUM", baum.BlockName)
        Assert.Equal("VEG", baum.LayerName)
        Assert.Equal("Kreis", CType(Node("Kreise\Kreis").Tag, DrawFunc).FunctionName)
        ' The single filter row of the catalogue is still there after the import.
        Assert.Equal(1, Ui.DGV_LayerReplaces.Rows.Count)
    End Sub

    <Fact>
    Public Sub Catalogue_FileOpenElsewhereForReading_StillLoads()
        Start()
        LoadCatalogue(Func("Gerade", "Linien", "Linie", "GR"), Filter("Kataster", "K_*"))
        ' another program reads the catalogue and lets others only read it meanwhile
        Using hold As New IO.FileStream(Settings.TORTERIOAcadAppsPath & "\HMapNET\HMapDrawFunctions\HMap_Kataster_T.xml", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' Any modal form shown while loading is answered with OK.
            Using t As Timer = ProfileDrawTests.OnModal(Sub(f) f.DialogResult = DialogResult.OK)
                GetType(UC_HMapDrawUI).GetField("pEnableEvaluated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Ui, False)
                Assert.True(Ui.Initialize())
            End Using
        End Using
        Assert.Equal("Linie", CType(Node("Linien\Gerade").Tag, DrawFunc).FunctionName)
        Assert.Equal(1, Ui.DGV_LayerReplaces.Rows.Count)
    End Sub

    ' ------------------------------------------------------------------ parcel division frame / block

    <Fact>
    Public Sub TrennstueckRahmen_DrawsTheBoundaryAroundTheInnerPoint()
        Dim doc As Document = Start()
        LoadCatalogue(Func("Rahmen", "Teilung", "Trennstück-Rahmen"), "")
        ' two parcels side by side: 0..10 and 10..25 wide, 10 high
        For Each xy As Double() In {({0.0, 0, 25, 0}), ({25.0, 0, 25, 10}), ({25.0, 10, 0, 10}), ({0.0, 10, 0, 0}), ({10.0, 0, 10, 10})}
            SymbolLibrary.AddEntity(doc, New Line(New Point3d(xy(0), xy(1), 0), New Point3d(xy(2), xy(3), 0)))
        Next
        Drag(NewFunc("Trennstück-Rahmen"), New Point3d(15, 5, 0))
        Dim plines As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LWPOLYLINE")
        Assert.Single(plines)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim pl As Polyline = tr.GetObject(plines(0), OpenMode.ForRead)
            Assert.True(pl.Closed)
            Assert.Equal(150.0, pl.Area, 6)
        End Using
    End Sub

    ''' <summary>Writes a symbol drawing (a circle and attribute definitions "tag=default") with its .cfg into dir; attributes with a default stay out of the .cfg.</summary>
    Private Shared Sub WriteSymbol(dir As String, name As String, group As String, ParamArray tagDefaults As String())
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = tr.GetObject(CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim ents As New List(Of Entity) From {New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5)}
                ' Tag and prompt are the text before "=", and the default is the text after the
                ' last "=". "PNR=" gives an empty default, and "FLTEXT=<<FLAECHE;0,0>> m²" keeps
                ' the template as its default.
                ents.AddRange(tagDefaults.Select(Function(td) New AttributeDefinition(Point3d.Origin, td.Split("="c).Last(), td.Split("="c)(0), td.Split("="c)(0), ObjectId.Null)))
                For Each ent As Entity In ents
                    ms.AppendEntity(ent)
                    tr.AddNewlyCreatedDBObject(ent, True)
                Next
                tr.Commit()
            End Using
            db.SaveAs(IO.Path.Combine(dir, name & ".DWG"), DwgVersion.Current)
        End Using
        ' Only tags written as "tag=" with no default get an ATT line in the .cfg; e.g. "NR="
        ' gives "ATT:NR{V}{NR}{<NR>}".
        IO.File.WriteAllText(IO.Path.Combine(dir, name & ".cfg"), "GROUP:" & group & vbCrLf & String.Join("", tagDefaults.Where(Function(td) td.EndsWith("=")).Select(Function(td) $"ATT:{td.TrimEnd("="c)}{{V}}{{{td.TrimEnd("="c)}}}{{<{td.TrimEnd("="c)}>}}" & vbCrLf)))
    End Sub

    ''' <summary>Loads a symbol library from a fresh folder that write fills (with WriteSymbol).</summary>
    Private Shared Sub LoadSymbols(write As Action(Of String))
        ' A fresh GUID folder per library, so symbols written by earlier tests are not loaded.
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "drawf_lib_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        write(dir)
        Settings.HMapSymbolDir = dir
        Settings.HMapSymbolDirPreferred = ""
        Assert.True(HMapSymbols.InitSymbols())
    End Sub

    ''' <summary>Inserts a library symbol at (x, y) with the given attribute values (tag=value).</summary>
    Private Shared Function AddSymbol(doc As Document, name As String, x As Double, y As Double, ParamArray tagValues As String()) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
            ' The block is found through the key "TORTERIOKey_" plus the symbol name and inserted
            ' on the current layer.
            Dim id As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, ms, HMapSymbols.HMapBlockInfos("TORTERIOKey_" & name).BlockFullName, New Point3d(x, y, 0), doc.Database.Clayer, New Scale3d(1), 0, True)
            For Each tv As String In tagValues
                ' "tag=value" is split at the first "=", so "GNRUNR=" sets an empty value.
                TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, CType(tr.GetObject(id, OpenMode.ForWrite), BlockReference).AttributeCollection, tv.Split("="c)(0), tv.Split("="c)(1), False, False)
            Next
            tr.Commit()
            Return id
        End Using
    End Function

    <Fact>
    Public Sub TrennstueckBlock_FillsTheDivisionBlockFromPicksAndLandUseDialog()
        Dim doc As Document = Start()
        LoadSymbols(Sub(dir)
                        WriteSymbol(dir, "GST", "DKM", "GNR=", "GNRUNR=", "KGNR=")
                        WriteSymbol(dir, "FIG048", "DKM-Nutzung")
                        WriteSymbol(dir, "FIG040", "DKM-Nutzung")
                        WriteSymbol(dir, "TRENN", "Teilung", "NR=", "KGNR=", "GNR_AUS=", "GNR_ZU=", "NUTZ_AUS=", "NUTZ_ZU=", "FLAECHE=", "PLINE_HANDLE=", "FLTEXT=<<FLAECHE;0,0>> m²")
                    End Sub)
        ' BANU version 1 and drawing scale 1000 are set before the catalogue loads.
        Settings.HMap_BANUversion = 1
        AppGlobal.HMapDWGMassstab = 1000
        LoadCatalogue(Func("Block", "Teilung", "Trennstück-Block", block:="TRENN"), "")
        Dim pl As New Polyline()
        For Each p As Point2d In {New Point2d(0, 0), New Point2d(15, 0), New Point2d(15, 10), New Point2d(0, 10)}
            pl.AddVertexAt(pl.NumberOfVertices, p, 0, 0, 0)
        Next
        pl.Closed = True
        Dim border As ObjectId = SymbolLibrary.AddEntity(doc, pl)
        ' The source parcel lies inside the 15 × 10 border, with number 12 and sub-number 3. The
        ' target parcel has number 13 and no sub-number.
        Dim gstAus As ObjectId = AddSymbol(doc, "GST", 5, 5, "GNR=12", "GNRUNR=3", "KGNR=91001")
        Dim gstZu As ObjectId = AddSymbol(doc, "GST", 30, 5, "GNR=13", "GNRUNR=", "KGNR=91001")
        Dim useAus As ObjectId = AddSymbol(doc, "FIG048", 6, 2)
        Dim useZu As ObjectId = AddSymbol(doc, "FIG040", 31, 2)
        ' Inserts present before the drag, so only the new division block is counted afterwards.
        Dim before As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        ' the land-use dialog gets the picked symbols; Mono's grid moves to its first row when shown,
        ' so the symbols are typed again (in lower case) to look their codes up; the number is typed
        Using t As Timer = ProfileDrawTests.OnModal(Sub(f)
                                                        Dim form As F_BenuetzungsArten = f
                                                        form.TXT_Nutzungssymbol_AUS.Text = "fig048"
                                                        form.TXT_Nutzungssymbol_ZU.Text = "fig040"
                                                        form.TXT_Teilungsnummer.Text = "7"
                                                        form.CMD_OK.PerformClick()
                                                    End Sub)
            ' Picks in order: border, source parcel, its land-use symbol, target parcel, its
            ' land-use symbol, then the point in the area and the block position.
            Drag(NewFunc("Trennstück-Block", block:="TRENN"), border, gstAus, useAus, gstZu, useZu, New Point3d(4, 4, 0), New Point3d(8, 4, 0))
        End Using
        Dim added As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT").Except(before).ToList()
        Assert.Single(added)
        Dim a As New Dictionary(Of String, String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each attId As ObjectId In CType(tr.GetObject(added(0), OpenMode.ForRead), BlockReference).AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(attId, OpenMode.ForRead)
                a(ar.Tag) = ar.TextString
            Next
        End Using
        Assert.Equal("7", a("NR"))
        Assert.Equal("91001", a("KGNR"))
        ' Number and sub-number join as "12/3"; the empty sub-number leaves "13" alone.
        Assert.Equal("12/3", a("GNR_AUS"))
        Assert.Equal("13", a("GNR_ZU"))
        Assert.Equal("1", a("NUTZ_AUS"))
        Assert.Equal("3", a("NUTZ_ZU"))
        ' The area of the 15 × 10 border, 150, fills FLAECHE, and the FLTEXT template turns it
        ' into "150.0 m²".
        Assert.Equal(150.0, Val(a("FLAECHE")), 6)
        Assert.Equal("150.0 m²", a("FLTEXT"))
        ' The border's handle is stored as uppercase hex.
        Assert.Equal(Hex(border.Handle.Value), a("PLINE_HANDLE"))
        ' the point in the area lies away from the block: a leader line joins them
        Assert.Single(TestHost.ModelSpaceIds(doc, "LINE"))
    End Sub

    ' ------------------------------------------------------------------ far-target symbol, replace block

    <Fact>
    Public Sub FernzielEinfDreh_InsertsSymbolTurnedToTargetWithItsNumber()
        Dim doc As Document = Start()
        LoadSymbols(Sub(dir)
                        WriteSymbol(dir, "PKT", "Punkte", "PNR=")
                        WriteSymbol(dir, "FZ", "Punkte", "ZIEL=")
                    End Sub)
        ' Drawing scale 500, which the test expects to give the symbol a scale factor of 0.5.
        AppGlobal.HMapDWGMassstab = 500
        ' The block field "FZ;ZIEL" names the block FZ and the attribute ZIEL that receives the
        ' target's number.
        LoadCatalogue(Func("Fernziel", "Punkte", "Fernziel Einf Dreh", "FZ", "FZ;ZIEL"), Filter("Alle", "*"))
        SelectFilterRow(0)
        Dim base As ObjectId = AddSymbol(doc, "PKT", 2, 3, "PNR=1")
        Dim target As ObjectId = AddSymbol(doc, "PKT", 12, 13, "PNR=77")
        ' Picks: base point first, then target.
        Drag(NewFunc("Fernziel Einf Dreh", "FZ", "FZ;ZIEL"), base, target)
        Dim added As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT").Except({base, target}).ToList()
        Assert.Single(added)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(added(0), OpenMode.ForRead)
            Assert.Equal("FZ", br.Name)
            Assert.Equal(New Point3d(2, 3, 0), br.Position)
            ' From base (2, 3) to target (12, 13) the offset is (10, 10), which gives a rotation
            ' of π/4.
            Assert.Equal(Math.PI / 4, br.Rotation, 6)
            Assert.Equal(0.5, br.ScaleFactors.X, 6)
            Dim att As AttributeReference = tr.GetObject(br.AttributeCollection(0), OpenMode.ForRead)
            ' ZIEL takes the target's PNR, 77, not the base's.
            Assert.Equal("77", att.TextString)
        End Using
    End Sub

    <Fact>
    Public Sub FernzielEinfDreh_WithoutLayerNameOrFilterRow_InsertsOnTheCurrentLayer()
        Dim doc As Document = Start()
        LoadSymbols(Sub(dir)
                        WriteSymbol(dir, "PKT", "Punkte", "PNR=")
                        WriteSymbol(dir, "FZ", "Punkte", "ZIEL=")
                    End Sub)
        AppGlobal.HMapDWGMassstab = 500
        ' Neither the function nor the catalogue supplies a layer, and no filter row exists.
        LoadCatalogue(Func("Fernziel", "Punkte", "Fernziel Einf Dreh", "", "FZ;ZIEL"), "")
        Dim base As ObjectId = AddSymbol(doc, "PKT", 2, 3, "PNR=1")
        Dim target As ObjectId = AddSymbol(doc, "PKT", 12, 13, "PNR=77")
        Drag(NewFunc("Fernziel Einf Dreh", "", "FZ;ZIEL"), base, target)
        Dim added As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT").Except({base, target}).ToList()
        Assert.Single(added)
        ' The symbol lands on the current layer, the same one AddSymbol put the base point on.
        Assert.Equal(LayerOf(doc, base), LayerOf(doc, added(0)))
    End Sub

    <Fact>
    Public Sub BlockErsetzen_SwapsThePickedSymbolOnFilteredLayersKeepingValues()
        Dim doc As Document = Start()
        LoadSymbols(Sub(dir)
                        WriteSymbol(dir, "PKT", "Punkte", "PNR=")
                        WriteSymbol(dir, "BAUM", "Vegetation", "PNR=")
                    End Sub)
        LoadCatalogue(Func("Ersetzen", "Edit", "Block ersetzen", "P1", "BAUM"), Filter("Alle", "*"))
        SelectFilterRow(0)
        Dim onP1 As ObjectId = AddSymbol(doc, "PKT", 0, 0, "PNR=5")
        Dim onX As ObjectId = AddSymbol(doc, "PKT", 5, 0, "PNR=6")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Creates the layers P1 and X and moves one PKT onto each.
            For Each kv As KeyValuePair(Of ObjectId, String) In {New KeyValuePair(Of ObjectId, String)(onP1, "P1"), New KeyValuePair(Of ObjectId, String)(onX, "X")}
                Dim lt As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite)
                Dim ltr As New LayerTableRecord With {.Name = kv.Value}
                lt.Add(ltr)
                tr.AddNewlyCreatedDBObject(ltr, True)
                CType(tr.GetObject(kv.Key, OpenMode.ForWrite), Entity).Layer = kv.Value
            Next
            tr.Commit()
        End Using
        ' The PKT on X is picked, and P1 is the function layer.
        Drag(NewFunc("Block ersetzen", "P1", "BAUM"), onX)
        Dim names As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "INSERT")
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                Dim att As AttributeReference = tr.GetObject(br.AttributeCollection(0), OpenMode.ForRead)
                names.Add(br.Name & "/" & br.Layer & "/" & att.TextString)
            Next
        End Using
        ' The PKT on P1 is swapped for BAUM and keeps its PNR 5. The picked PKT on X stays
        ' unchanged.
        Assert.Equal({"BAUM/P1/5", "PKT/X/6"}, names.OrderBy(Function(n) n))
    End Sub

End Class
