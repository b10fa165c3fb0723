' Jobs on HMap point blocks (blocks with PNR/HOEHE attributes): renumber, find by number, 'PN,
' Z to height, interpolate height, zero heights off/on, CAD points from height symbols, polyline
' by point numbers. The symbol "PKT" is a symbol drawing with its .cfg in a symbol folder, read by
' HMapSymbols; the test drawing holds its block definition and references with attributes.
Imports System.IO
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports HSettings = TORTERIO.HMap.My.MySettings

''' <summary>
''' Tests the point-editing commands on PKT block references in a fresh drawing: renumbering, search
''' and zoom, transparent coordinate input, moving blocks to their HOEHE value, interpolation,
''' hiding zero heights, CAD points and polylines by point number. Each test calls PointDrawing
''' first and places blocks with AddPoint. It queues the prompt answers with TestHost.Answer before
''' it invokes the command, then reads attributes, positions or new model-space entities back in
''' read-only transactions. Settings.Default and AppGlobal.HMapMainUI are shared by all tests, so
''' Preset sets the numbering values again each time, and several tests read the advanced preset
''' back from the settings.
''' </summary>
Public Class PointsEditTests

    ''' <summary>
    ''' Short alias for the shared settings object. Values written through it stay in place for the
    ''' tests that run after.
    ''' </summary>
    Private Shared ReadOnly Property S As HSettings
        Get
            Return HSettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Attribute order of the PKT symbol. AddPoint's values fill these tags in this order, so the
    ''' fourth value is KGNR.
    ''' </summary>
    Private Shared ReadOnly Tags As String() = {"PNR", "HOEHE", "LCODE", "KGNR"}

    ''' <summary>A fresh drawing with the plug-in's palette, its document handler and the symbol PKT.</summary>
    Private Shared Function PointDrawing() As Document
        ' The order matters: the palette must exist before the preset text box and combos are
        ' used, and InitSymbols must run after the symbol is written so that PKT is known as a
        ' point symbol.
        Dim doc As Document = TestHost.NewDrawing()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' The handler is global and is created only once, then reused by every later drawing.
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        ' Builds one cfg line per tag in the same ATT pattern, after the group line that puts PKT
        ' into Punkte.
        SymbolLibrary.WriteSymbol(SymbolLibrary.NewFolder(), "PKT", "GROUP:Punkte" & vbLf & String.Join(vbLf, Tags.Select(Function(t) $"ATT:{t}{{V}}{{{t}}}{{<{t}>}}")), Tags)
        ' A False result means the library did not load, and every point command below would then
        ' find no point symbols.
        Assert.True(HMapSymbols.InitSymbols())
        Return doc
    End Function

    ''' <summary>Inserts a PKT block at (x, y, z) with its attribute values PNR, HOEHE, LCODE, KGNR.</summary>
    Private Shared Function AddPoint(doc As Document, x As Double, y As Double, z As Double, ParamArray values As String()) As ObjectId
        ' Position and attributes are independent here: a block can sit at one Z while its HOEHE
        ' says another, which the height tests rely on.
        Return SymbolLibrary.AddReference(doc, "PKT", New Point3d(x, y, z), Tags, values)
    End Function

    ''' <summary>
    ''' Reads the insertion point in a transaction that is never committed, so nothing in the
    ''' drawing changes.
    ''' </summary>
    Private Shared Function Pos(doc As Document, id As ObjectId) As Point3d
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Return CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Position
        End Using
    End Function

    ''' <summary>
    ''' Looks for the HOEHE attribute by tag and returns its visibility flag.
    ''' </summary>
    Private Shared Function HeightVisible(doc As Document, id As ObjectId) As Boolean
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each aid As ObjectId In CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                If ar.Tag = "HOEHE" Then Return ar.Visible
            Next
        End Using
        ' Reached when no HOEHE attribute exists, so False here can also mean a missing attribute
        ' rather than a hidden one.
        Return False
    End Function

    ''' <summary>
    ''' Sets the numbering start in both the setting and the palette text box, because some commands
    ''' read one and the search reads the box.
    ''' </summary>
    Private Shared Sub Preset(pnr As String)
        S.AppForm_Point_VorgabePNR = pnr
        AppGlobal.HMapMainUI.TXT_Point_VorgabePNr.Text = pnr
        ' Switches the KGNr split off in the check box and in the setting. A test that wants it
        ' turns the box on after Preset.
        AppGlobal.HMapMainUI.CHK_Point_KGNrUsed.Checked = False
        S.AppForm_Point_KGNrUsed = False
        ' With counting on, each numbered block advances the preset; with it off, getNextPNr
        ' returns the number unchanged.
        S.HMapAG_BlockInsert_PnrCount = True
    End Sub

    ' ---------------------------------------------------------------- renumber

    <Fact>
    Public Sub RenumberPoints_Mehrfach_NumbersTheSelectedBlocksFromThePreset()
        Dim doc As Document = PointDrawing()
        Dim p1 As ObjectId = AddPoint(doc, 0, 0, 0, "1", "10.5")
        Dim p2 As ObjectId = AddPoint(doc, 5, 0, 0, "2", "11.5")
        Preset("A7")
        ' Three answers: the option, the selection in this order, and an empty reply that ends the
        ' prompt.
        TestHost.Answer("Mehrfach", New ObjectId() {p1, p2}, "")
        AppGlobal.renumPoints()
        Assert.Equal("A7", SymbolLibrary.Att(doc, p1, "PNR"))
        Assert.Equal("A8", SymbolLibrary.Att(doc, p2, "PNR"))
        ' Two blocks consume A7 and A8, so the stored preset has advanced to the next free number.
        Assert.Equal("A9", S.AppForm_Point_VorgabePNR)
    End Sub

    <Fact>
    Public Sub RenumberPoints_Einzel_SkipsBlocksThatAreNoPointSymbol()
        Dim doc As Document = PointDrawing()
        Dim p1 As ObjectId = AddPoint(doc, 0, 0, 0, "1")
        ' A plain DBPoint that is picked between the two point blocks.
        Dim other As ObjectId = SymbolLibrary.AddEntity(doc, New DBPoint(New Point3d(3, 3, 0)))
        Dim p2 As ObjectId = AddPoint(doc, 5, 0, 0, "2")
        Preset("09")
        ' Picks p2 first, then the DBPoint, then p1. Numbering follows the pick order.
        TestHost.Answer("Einzel", p2, other, p1)
        AppGlobal.renumPoints()
        ' The DBPoint consumed no number, so p1 gets the direct successor: "09" becomes "10", with
        ' the numeric tail counted past its width.
        Assert.Equal("09", SymbolLibrary.Att(doc, p2, "PNR"))
        Assert.Equal("10", SymbolLibrary.Att(doc, p1, "PNR"))
    End Sub

    <Fact>
    Public Sub RenumberPoints_PolylinieEntlang_NumbersPointsNearTheLineInItsOrder()
        Dim doc As Document = PointDrawing()
        ' Lies 5 units from the polyline, which is beyond the distance answered below, so it must
        ' keep its number.
        Dim far As ObjectId = AddPoint(doc, 10, 5, 0, "1")
        ' b is farther along the line than a and has Z 3, so the order comes from the position
        ' along the line, not from creation order or height.
        Dim b As ObjectId = AddPoint(doc, 20, 0.5, 3, "2")
        Dim a As ObjectId = AddPoint(doc, 5, -0.5, 0, "3")
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(30, 0), 0, 0, 0)
        Dim plId As ObjectId = SymbolLibrary.AddEntity(doc, pl)
        Preset("100")
        ' Starts at 0 so that the assertion on 1.0 below can show that the typed answer was
        ' stored.
        S.HMapPnt_Renumber_MaxDistToPoly = 0
        ' The answers name the polyline and a maximum distance of 1. Both a and b lie 0.5 from the
        ' line at x 5 and x 20.
        TestHost.Answer("Polylinie", plId, "1")
        AppGlobal.renumPoints()
        Assert.Equal("100", SymbolLibrary.Att(doc, a, "PNR"))
        Assert.Equal("101", SymbolLibrary.Att(doc, b, "PNR"))
        Assert.Equal("1", SymbolLibrary.Att(doc, far, "PNR"))
        ' The distance answer is written back to the setting as the next default.
        Assert.Equal(1.0, S.HMapPnt_Renumber_MaxDistToPoly)
    End Sub

    <Fact>
    Public Sub RenumberPoints_PolylinieEntlang_PolylineAboveZero_NumbersPointsInItsOrder()
        Dim doc As Document = PointDrawing()
        Dim b As ObjectId = AddPoint(doc, 20, 0.5, 3, "2")
        Dim a As ObjectId = AddPoint(doc, 5, -0.5, 0, "3")
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(30, 0), 0, 0, 0)
        ' The polyline lies 400 above the blocks, yet the assertions expect the same numbering, so
        ' the distance check must not depend on that height difference.
        pl.Elevation = 400
        Dim plId As ObjectId = SymbolLibrary.AddEntity(doc, pl)
        Preset("100")
        TestHost.Answer("Polylinie", plId, "1")
        AppGlobal.renumPoints()
        Assert.Equal("100", SymbolLibrary.Att(doc, a, "PNR"))
        Assert.Equal("101", SymbolLibrary.Att(doc, b, "PNR"))
    End Sub

    <Fact>
    Public Sub RenumberPoints_PresetWithKGNr_WritesBothParts()
        Dim doc As Document = PointDrawing()
        ' KGNR starts as "99" so the assertion shows that it gets overwritten.
        Dim p1 As ObjectId = AddPoint(doc, 0, 0, 0, "1", "", "", "99")
        Preset("5@1234")
        ' With the check box on, "5@1234" is split at the @ into the number 5 and the KGNR 1234.
        AppGlobal.HMapMainUI.CHK_Point_KGNrUsed.Checked = True
        TestHost.Answer("Mehrfach", New ObjectId() {p1}, "")
        AppGlobal.renumPoints()
        ' The check box is switched off again right after the command, because the palette is
        ' shared with later tests.
        AppGlobal.HMapMainUI.CHK_Point_KGNrUsed.Checked = False
        Assert.Equal("5", SymbolLibrary.Att(doc, p1, "PNR"))
        Assert.Equal("1234", SymbolLibrary.Att(doc, p1, "KGNR"))
        ' Only the number part advances. The part after the @ is kept in the new preset.
        Assert.Equal("6@1234", S.AppForm_Point_VorgabePNR)
    End Sub

    <Fact>
    Public Sub RenumberPoints_WithoutPreset_ReportsAndAsksNothing()
        Dim doc As Document = PointDrawing()
        Dim p1 As ObjectId = AddPoint(doc, 0, 0, 0, "1")
        ' An empty preset leaves the command nothing to number from.
        Preset("")
        Dim before As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMessages)
        TestHost.Answer("Mehrfach", New ObjectId() {p1}, "")
        AppGlobal.renumPoints()
        ' A new entry in the message log since the saved ID shows the command reported the empty
        ' preset.
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMessages) > before)
        Assert.Equal("1", SymbolLibrary.Att(doc, p1, "PNR"))
        ' All three queued answers are still waiting, which shows the command returned before it
        ' asked anything.
        Assert.Equal(3, Bricscad.EditorInput.Editor.Answers.Count)
    End Sub

    ' ---------------------------------------------------------------- find and zoom

    Private Shared Sub ClickPointSearch()
        ' The click handler is private, so it is reached by reflection. If it is renamed,
        ' GetMethod returns Nothing and Invoke fails with a null reference.
        Dim m As Reflection.MethodInfo = GetType(UC_HMapMainUI).GetMethod("CMD_PointSearch_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        m.Invoke(AppGlobal.HMapMainUI, New Object() {Nothing, EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub PointSearch_ZoomsToThePointWithTheNumber()
        Dim doc As Document = PointDrawing()
        AddPoint(doc, 0, 0, 0, "11")
        AddPoint(doc, 300, 200, 0, "12")
        ' The blanks around 12 must not stop the match with the PNR "12".
        AppGlobal.HMapMainUI.TXT_Point_VorgabePNr.Text = " 12 "
        ClickPointSearch()
        Dim v As ViewTableRecord = doc.Editor.GetCurrentView()
        Assert.Equal(New Point2d(300, 200), v.CenterPoint)
        ' The view is centred on the block, and its height under 30 shows a close zoom rather than
        ' zoom extents.
        Assert.True(v.Height < 30)
    End Sub

    <Fact>
    Public Sub PointSearch_EmptyNumber_ZoomsToAPointWithoutNumber()
        Dim doc As Document = PointDrawing()
        AddPoint(doc, 0, 0, 0, "11")
        ' A block whose PNR is empty, which an empty search text is expected to find.
        AddPoint(doc, -40, 70, 0, "")
        AppGlobal.HMapMainUI.TXT_Point_VorgabePNr.Text = ""
        ClickPointSearch()
        Assert.Equal(New Point2d(-40, 70), doc.Editor.GetCurrentView().CenterPoint)
    End Sub

    ' ---------------------------------------------------------------- 'PN / 'PN3

    <Fact>
    Public Sub TransparentPN_AnswersTheRunningCommandWithThePointsCoordinates()
        Dim doc As Document = PointDrawing()
        AddPoint(doc, 10.5, 20.25, 5, "1")
        ' Sits at Z 0 but carries HOEHE 7.5, so the two transparent commands can be told apart by
        ' the Z they return.
        AddPoint(doc, 30, 40.5, 0, "2", "7.5")
        ' decimal commas of the user's culture must not reach the command line
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-AT")
        Try
            ' Feeds LINE a start point through 'PN for point 1, an end point through 'PN3 for
            ' point 2, and an empty reply that ends LINE.
            TestHost.Answer("'PN", "1", "'PN3", "2", "")
            CommandLine.Execute(doc, "LINE")
        Finally
            ' The thread culture is restored even if the command throws, so later tests do not run
            ' under de-AT.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LINE")
        Assert.Single(ids)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ln As Line = tr.GetObject(ids(0), OpenMode.ForRead)
            ' 'PN gives point 1's X and Y with Z 0, even though the block sits at Z 5.
            Assert.Equal(New Point3d(10.5, 20.25, 0), ln.StartPoint)
            ' 'PN3 takes Z from the HOEHE attribute (7.5), not from the block's Z of 0.
            Assert.Equal(New Point3d(30, 40.5, 7.5), ln.EndPoint)
        End Using
    End Sub

    ' ---------------------------------------------------------------- Z to height

    <Fact>
    Public Sub PointsZtoHeight_MovesHeightBlocksToTheirHeight()
        Dim doc As Document = PointDrawing()
        Dim p1 As ObjectId = AddPoint(doc, 1, 2, 0, "1", "12.5")
        ' HOEHE "0" on a block at Z 9 checks how zero heights are handled.
        Dim p0 As ObjectId = AddPoint(doc, 3, 4, 9, "2", "0")
        AppGlobal.setPointsZtoHeight()
        Assert.Equal(12.5, Pos(doc, p1).Z)
        ' The zero-height block keeps its old Z of 9 instead of moving to 0.
        Assert.Equal(9.0, Pos(doc, p0).Z)
    End Sub

    <Fact>
    Public Sub HMapBlMoveToAttHeight_MovesBlocksByTheNamedAttribute()
        Dim doc As Document = PointDrawing()
        ' "3,25" uses a decimal comma, which is expected to read as 3.25.
        Dim p1 As ObjectId = AddPoint(doc, 1, 2, 0, "1", "3,25")
        Dim p2 As ObjectId = AddPoint(doc, 1, 2, 0, "2", "-4")
        ' Names the attributes in lower case. LCODE is empty on both blocks, so the height can
        ' only come from HOEHE.
        TestHost.Answer("lcode,hoehe")
        HMapLoad.HMapCommands.HMapBlMoveToAttHeight()
        Assert.Equal(3.25, Pos(doc, p1).Z)
        ' The block with HOEHE -4 is expected to stay at its starting Z of 0.
        Assert.Equal(0.0, Pos(doc, p2).Z)
    End Sub

    ' ---------------------------------------------------------------- interpolate

    <Fact>
    Public Sub InterpolateHeight_ThreeBasePoints_TakesTheirPlane()
        Dim doc As Document = PointDrawing()
        ' The three base points lie on the plane z = 10 + x: (0,0,10), (10,0,20) and (0,10,10).
        Dim b1 As ObjectId = AddPoint(doc, 0, 0, 10, "1", "10")
        Dim b2 As ObjectId = AddPoint(doc, 10, 0, 20, "2", "20")
        Dim b3 As ObjectId = AddPoint(doc, 0, 10, 10, "3", "10")
        Dim t As ObjectId = AddPoint(doc, 5, 5, 0, "4", "0")
        ' The answers are the base selection, an empty reply that ends it, and the target block.
        TestHost.Answer(New ObjectId() {b1, b2, b3}, "", t)
        AppGlobal.interpolatePoints()
        ' On that plane the target at x 5 gets 10 + 5 = 15, checked to three decimals after Val
        ' reads the attribute.
        Assert.Equal(15.0, Val(SymbolLibrary.Att(doc, t, "HOEHE")), 3)
    End Sub

    <Fact>
    Public Sub InterpolateHeight_TwoBasePoints_WeightsByInverseDistance()
        Dim doc As Document = PointDrawing()
        Dim b1 As ObjectId = AddPoint(doc, 0, 0, 10, "1", "10")
        ' With only two base points no plane is defined, so the expected result comes from
        ' distance weighting.
        Dim b2 As ObjectId = AddPoint(doc, 4, 0, 20, "2", "20")
        Dim t As ObjectId = AddPoint(doc, 1, 0, 0, "3", "0")
        TestHost.Answer(New ObjectId() {b1, b2}, "", t)
        AppGlobal.interpolatePoints()
        ' The target at x 1 is 1 from b1 and 3 from b2. The weights are 1 and 1/3: (10·1 + 20/3) /
        ' (4/3) = 12.5.
        Assert.Equal(12.5, Val(SymbolLibrary.Att(doc, t, "HOEHE")), 3)
    End Sub

    <Fact>
    Public Sub InterpolateHeight_OneBasePoint_ReportsAndWritesNothing()
        Dim doc As Document = PointDrawing()
        Dim b1 As ObjectId = AddPoint(doc, 0, 0, 10, "1", "10")
        Dim t As ObjectId = AddPoint(doc, 1, 0, 0, "3", "0")
        Dim before As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMessages)
        ' One base point is too few for either method.
        TestHost.Answer(New ObjectId() {b1}, "", t)
        AppGlobal.interpolatePoints()
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMessages) > before)
        ' The target's HOEHE keeps its original "0".
        Assert.Equal("0", SymbolLibrary.Att(doc, t, "HOEHE"))
    End Sub

    ' ---------------------------------------------------------------- zero heights off/on

    <Fact>
    Public Sub HeightZeroOffOn_HidesAndShowsOnlyZeroHeights()
        Dim doc As Document = PointDrawing()
        Dim z As ObjectId = AddPoint(doc, 0, 0, 0, "1", "0")
        Dim h As ObjectId = AddPoint(doc, 5, 0, 0, "2", "7.5")
        ' Hides HOEHE only where its value is 0. The 7.5 block must stay visible.
        AppGlobal.setPointsHeightZeroInvisible()
        Assert.False(HeightVisible(doc, z))
        Assert.True(HeightVisible(doc, h))
        ' Switching on again makes the zero height visible once more.
        AppGlobal.setPointsHeightZeroVisible()
        Assert.True(HeightVisible(doc, z))
    End Sub

    ' ---------------------------------------------------------------- CAD points

    <Fact>
    Public Sub CreatePoints_MakesAPointAtEachHeightSymbolButZeroHeights()
        Dim doc As Document = PointDrawing()
        AddPoint(doc, 1, 2, 0, "1", "33.5")
        ' A block with HOEHE 0 must not produce a CAD point.
        AddPoint(doc, 5, 6, 0, "2", "0")
        AppGlobal.createPointsFromHMapSymbols()
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "POINT")
        Assert.Single(ids)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The point takes X and Y from the block and Z from HOEHE (33.5), not from the block's
            ' Z of 0.
            Assert.Equal(New Point3d(1, 2, 33.5), CType(tr.GetObject(ids(0), OpenMode.ForRead), DBPoint).Position)
        End Using
    End Sub

    ' ---------------------------------------------------------------- polyline by numbers

    <Fact>
    Public Sub PlineByPNr2D_SingleAndRangeInput_DrawsA2DPolyline()
        Dim doc As Document = PointDrawing()
        AddPoint(doc, 0, 0, 1, "1", "1")
        AddPoint(doc, 10, 0, 2, "2", "2")
        AddPoint(doc, 10, 10, 3, "3", "3")
        AddPoint(doc, 0, 10, 4, "4", "4")
        ' Answers 4, then 1, then the range option with 3, which fills in 2 and 3 after 1, and an
        ' empty reply that ends input. The vertex order is 4, 1, 2, 3.
        TestHost.Answer("4", "1", "Fortlaufend", "3", "")
        AppGlobal.drawPLineByPNr2D()
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LWPOLYLINE")
        Assert.Single(ids)
        ' The 2D variant must draw a lightweight polyline, not a 3D POLYLINE.
        Assert.Empty(TestHost.ModelSpaceIds(doc, "POLYLINE"))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim pl As Polyline = tr.GetObject(ids(0), OpenMode.ForRead)
            Assert.Equal(4, pl.NumberOfVertices)
            ' Vertices follow the typed order, starting at point 4 (0,10), and the blocks' Z
            ' values play no part.
            Assert.Equal(New Point2d(0, 10), pl.GetPoint2dAt(0))
            Assert.Equal(New Point2d(0, 0), pl.GetPoint2dAt(1))
            Assert.Equal(New Point2d(10, 0), pl.GetPoint2dAt(2))
            Assert.Equal(New Point2d(10, 10), pl.GetPoint2dAt(3))
        End Using
    End Sub

    <Fact>
    Public Sub PlineByPNr3D_ByLineCode_DrawsA3DPolylineOverTheDashedRun()
        Dim doc As Document = PointDrawing()
        ' LCODE values are "", "-", "-", "". All blocks sit at Z 0, so any vertex Z can only come
        ' from HOEHE.
        AddPoint(doc, 0, 0, 0, "1", "1", "")
        AddPoint(doc, 10, 0, 0, "2", "2", "-")
        AddPoint(doc, 10, 10, 0, "3", "3", "-")
        AddPoint(doc, 0, 10, 0, "4", "4", "")
        TestHost.Answer("")
        AppGlobal.drawPLineByPNr3D()
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "POLYLINE")
        Assert.Single(ids)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim pts As New List(Of Point3d)
            For Each vid As ObjectId In CType(tr.GetObject(ids(0), OpenMode.ForRead), Polyline3d)
                pts.Add(CType(tr.GetObject(vid, OpenMode.ForRead), PolylineVertex3d).Position)
            Next
            ' The expected run is points 1 to 3. It starts at the point before the first "-" and
            ' ends at the last dashed point, and point 4 with an empty code is left out. The Z
            ' values 1, 2, 3 come from HOEHE.
            Assert.Equal({New Point3d(0, 0, 1), New Point3d(10, 0, 2), New Point3d(10, 10, 3)}, pts)
        End Using
    End Sub

End Class
