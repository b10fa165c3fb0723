' The rules of the maker's libraries that the jobs rest on, checked through the jobs that use them:
' the message log (IDs by kind, errors shown after an ID), the string parts of the symbol .cfg, the
' run-time properties of an HMap point in the property grid, block name resolution, the catenary
' of HMapKPoly in a turned UCS, and the point-in-polygon test of the parking density raster.
Imports System.ComponentModel
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools

''' <summary>
''' Each fact builds a new drawing through TestHost, runs one command or library call, and then
''' checks the drawing, the message log or the property grid. Several facts change process-wide
''' state: AppGlobal.AcadDocHandler, the loaded symbols, the thread culture, Editor.Output and the
''' implied selection. Only the culture, the output writer and the selection are put back.
''' </summary>
Public Class LibraryRulesTests

    ' ------------------------------------------------------------ helpers

    ''' <summary>A fresh drawing with the palette and document handler (the HMapLoad command) and an empty symbol folder.</summary>
    Private Shared Function Loaded() As Document
        Dim doc As Document = TestHost.NewDrawing()
        ' The document handler is created by HMapLoad only when none exists yet, so the first fact
        ' that gets here creates it and every later one reuses it.
        If AppGlobal.AcadDocHandler Is Nothing Then HMapLoad.HMapCommands.HMapLoad()
        ' The returned folder path is discarded because only the new, empty symbol folder is
        ' wanted.
        SymbolLibrary.NewFolder()
        Return doc
    End Function

    ''' <summary>
    ''' xy holds x,y pairs, and each pair becomes the vertex at index i \ 2. For example, (0, 0, 10,
    ''' 0) gives two vertices, (0,0) and (10,0). An odd count makes xy(i + 1) run past the array and
    ''' throw.
    ''' </summary>
    Private Shared Function Poly(closed As Boolean, ParamArray xy As Double()) As Polyline
        Dim pl As New Polyline()
        For i As Integer = 0 To xy.Length - 1 Step 2
            ' Bulge and both widths are 0, so every segment is straight with no width.
            pl.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        pl.Closed = closed
        Return pl
    End Function

    ''' <summary>
    ''' Counts the model-space block references whose Name equals name. The transaction only reads,
    ''' so it is never committed.
    ''' </summary>
    Private Shared Function InsertCount(doc As Document, name As String) As Integer
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Return TestHost.ModelSpaceIds(doc, "INSERT").Where(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), BlockReference).Name = name).Count()
        End Using
    End Function

    ''' <summary>Runs the job with the editor's output caught; returns that output.</summary>
    Private Shared Function CommandOutput(job As Action) As String
        ' Editor.Output is one shared writer, so it is swapped for a StringWriter for the length
        ' of the job.
        Dim old As IO.TextWriter = Editor.Output
        Dim sw As New IO.StringWriter()
        Editor.Output = sw
        Try
            job()
        Finally
            ' The writer is restored in Finally, so a job that throws does not leave later facts
            ' writing into this buffer.
            Editor.Output = old
        End Try
        Return sw.ToString()
    End Function

    ' ------------------------------------------------------------ messages and block names (HMapPointAlongCurve)

    <Fact>
    Public Sub UnknownBlock_IsAWarning_TheFailedInsertAnError_AndOnlyTheErrorIsShown()
        Dim doc As Document = Loaded()
        Dim pl As ObjectId = SymbolLibrary.AddEntity(doc, Poly(False, 0, 0, 10, 0))
        ' Both IDs are taken before the command, so the later comparisons see only messages
        ' written by this run.
        Dim last As Long = TORTERIOMessaging.MessagesLastID()
        Dim lastErr As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
        ' These are the replies to the command's prompts: the block name, the selection holding
        ' the polyline, and an empty reply.
        TestHost.Answer("NOPE", New ObjectId() {pl}, "")
        Dim out As String = CommandOutput(AddressOf HMapLoad.HMapCommands.HMapPointAlongCurve)
        ' BlockNameToFullName reports the name as a warning; BlockRefInsert("") then fails as an error
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Warning) > last)
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err) > lastErr)
        ' MessagesErrOccured is given the ID from before the run, so it only considers errors
        ' raised by the command.
        Assert.True(TORTERIOMessaging.MessagesErrOccured(last))
        ' MessagesShow(lastErr, Err) lists the error only
        Assert.Contains("nicht in der Zeichnung und Symboldatei", out)
        Assert.DoesNotContain("weder in der Zeichnung noch in den Symbolordnern", out)
        ' The failed insert leaves no block reference at all in model space.
        Assert.Equal(0, TestHost.ModelSpaceIds(doc, "INSERT").Count)
    End Sub

    <Fact>
    Public Sub BlockOnlyInTheDrawing_IsResolvedToItsName_AndInserted()
        Dim doc As Document = Loaded()
        ' MARK exists only as a reference in the drawing, at (50,50), and not in the symbol
        ' folder.
        SymbolLibrary.AddReference(doc, "MARK", New Point3d(50, 50, 0), {}, {})
        Dim pl As ObjectId = SymbolLibrary.AddEntity(doc, Poly(False, 0, 0, 10, 0, 10, 5))
        Dim lastErr As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
        TestHost.Answer("MARK", New ObjectId() {pl}, "")
        HMapLoad.HMapCommands.HMapPointAlongCurve()
        ' The count includes the reference placed at (50,50), so the command added three along the
        ' 15-unit polyline.
        Assert.Equal(4, InsertCount(doc, "MARK"))
        Assert.False(TORTERIOMessaging.MessagesErrOccured(lastErr))
    End Sub

    ' ------------------------------------------------------------ string parts of the symbol .cfg

    <Fact>
    Public Sub SymbolCfg_AttributeLinesSplitIntoNameTagTextVisibilityAndProperties()
        Dim dir As String = SymbolLibrary.NewFolder()
        IO.File.WriteAllText(IO.Path.Combine(dir, "STEIN.cfg"),
                             "GROUP:Steine" & vbCrLf & "ATT:NR{V}{NR<GNR|I>}{<PNR>}" & vbCrLf & "ATT:INFO{}{INFO}{<INFO>}")
        ' Directory separators are turned into backslashes and the file name is joined with a
        ' backslash, so Point_ReadCfgFile gets a backslash-separated path on any host.
        Dim t As Type2Block = Type2Block.Point_ReadCfgFile(dir.Replace(IO.Path.DirectorySeparatorChar, "\"c) & "\STEIN.cfg")
        ' The block name is the .cfg file name without its extension.
        Assert.Equal("STEIN", t.BlockName)
        Assert.Equal("Steine", t.GroupName)
        ' Attributes and properties are keyed by their name behind a fixed prefix.
        Dim nr As Type2BlockAttributes = t.Attributes("TORTERIOKey_NR")
        Assert.Equal("NR<GNR|I>", nr.TagString)
        Assert.Equal("<PNR>", nr.TextString)
        ' {V} in the first braces turns visibility on. The INFO line has empty first braces, so
        ' its attribute stays hidden.
        Assert.True(nr.AttVisibleEnable)
        Assert.False(CType(t.Attributes("TORTERIOKey_INFO"), Type2BlockAttributes).AttVisibleEnable)
        ' properties from the tag part, then the text part, of each line; DATUM added for PNR
        Dim names As List(Of String) = t.Properties.Cast(Of Type2BlockProperties).Select(Function(p) p.PropName).ToList()
        ' There are four names: GNR from <GNR|I> in the tag, PNR from <PNR> in the text, and INFO
        ' from <INFO>. DATUM is appended last because PNR occurs.
        Assert.Equal({"GNR", "PNR", "INFO", "DATUM"}, names)
        Assert.Equal(Type2BlockProperties.PropTypeEnum.Int, CType(t.Properties("TORTERIOKey_GNR"), Type2BlockProperties).PropType)
        Assert.True(t.IncludesPNR)
    End Sub

    <Fact>
    Public Sub SymbolCfg_AutoRotateAngleWithADecimalPoint_VisibilityWithTwoPlaceholders()
        Dim dir As String = SymbolLibrary.NewFolder()
        ' The angle is written with a decimal point, and the second line's text part holds two
        ' placeholders.
        IO.File.WriteAllText(IO.Path.Combine(dir, "STEIN.cfg"), "AUTOROTATEANGLE:22.5" & vbCrLf & "ATT:NR{V}{NR}{<PNR> <HOEHE>}")
        ' The thread culture is kept here so that Finally can restore it for later facts.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' as Initialize sets it
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US", False)
        Try
            Dim t As Type2Block = Type2Block.Point_ReadCfgFile(dir.Replace(IO.Path.DirectorySeparatorChar, "\"c) & "\STEIN.cfg")
            ' 22.5 degrees is 22.5 × π / 180 ≈ 0.392699 rad, compared to 9 decimals.
            Assert.Equal(22.5 * Math.PI / 180, t.AutoRotateAngleRad, 9)
            Assert.True(CType(t.Attributes("TORTERIOKey_NR"), Type2BlockAttributes).AttVisibleEnable)
        Finally
            ' The culture is restored even if the read or an assertion throws.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' ------------------------------------------------------------ run-time properties of a point (property grid)

    <Fact>
    Public Sub PointProperties_AreTypedInTheGrid_EmptyNumberIsNothing_EditGoesToTheAttribute()
        Dim doc As Document = Loaded()
        Dim tags As String() = {"PNR", "ANZ", "HOEHE"}
        SymbolLibrary.WriteSymbol(SymbolLibrary.NewFolder(), "STEIN", "GROUP:Steine" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}" & vbLf &
                                  "ATT:ANZ{V}{ANZ}{<ANZ|I>}" & vbLf & "ATT:HOEHE{V}{HOEHE}{<HOEHE>}", tags)
        ' InitSymbols must succeed, or STEIN is not known as a typed point when the grid builds
        ' its properties.
        Assert.True(HMapSymbols.InitSymbols())
        Dim p1 As ObjectId = SymbolLibrary.AddReference(doc, "STEIN", New Point3d(0, 0, 0), tags, {"7", "12", "3.5"})
        ' The second point's ANZ is an empty string, which is the case checked next.
        Dim p2 As ObjectId = SymbolLibrary.AddReference(doc, "STEIN", New Point3d(5, 0, 0), tags, {"8", "", "1"})

        ' The implied selection is what PGSelectedObjects returns, and index 0 is its first
        ' object.
        doc.Editor.SetImpliedSelection({p2})
        Dim pt2 As Object = HMapSelection.PGSelectedObjects(0)
        ' An empty value of an integer property is read as Nothing, not as 0.
        Assert.Null(TypeDescriptor.GetProperties(pt2)("ANZ").GetValue(pt2))

        doc.Editor.SetImpliedSelection({p1})
        Dim pt As Object = HMapSelection.PGSelectedObjects(0)
        Assert.IsType(Of HMapObjects.HMapBlock)(pt)
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(pt)
        Assert.Equal(GetType(Integer), props("ANZ").PropertyType)
        Assert.Equal("HMap-PunktDetails", props("ANZ").Category)
        Assert.Equal(12, props("ANZ").GetValue(pt))
        ' HOEHE has no type suffix, yet "3.5" comes back as the number 3.5, not as text.
        Assert.Equal(3.5, props("HOEHE").GetValue(pt))
        ' PNR stays the string "7".
        Assert.Equal("7", props("PNR").GetValue(pt))
        ' Each attribute also gets a Boolean property for its visibility, named after the
        ' attribute with _Visible appended.
        Assert.IsType(Of Boolean)(props("PNR_Visible").GetValue(pt))
        ' a typed text becomes the number, and the edit is written to the attribute
        props("ANZ").SetValue(pt, "15")
        Assert.Equal(15, props("ANZ").GetValue(pt))
        ' The attribute is checked only after this call, which writes the grid's edit back into
        ' the drawing.
        HMapSelection.PGPropertyValueChanged(AppGlobal.HMapMainUI.PG_HMapMain)
        Assert.Equal("15", SymbolLibrary.Att(doc, p1, "ANZ"))
        ' The selection is cleared so that no later fact starts with these points selected.
        doc.Editor.SetImpliedSelection(New ObjectId() {})
    End Sub

    ' ------------------------------------------------------------ catenary (HMapKPoly) in a turned UCS

    Private Shared Function Vertices(doc As Document) As List(Of Point2d)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Single throws unless model space holds exactly one lightweight polyline. Its
            ' vertices are 2D points in the polyline's own plane.
            Dim pl As Polyline = tr.GetObject(TestHost.ModelSpaceIds(doc, "LWPOLYLINE").Single(), OpenMode.ForRead)
            Return Enumerable.Range(0, pl.NumberOfVertices).Select(Function(i) pl.GetPoint2dAt(i)).ToList()
        End Using
    End Function

    <Fact>
    Public Sub KPoly_InATurnedUcs_HangsACableOfTheGivenLengthBetweenTheWorldPoints()
        Dim doc As Document = TestHost.NewDrawing()
        ' The product applies the rotation first and then the shift: a UCS turned 30° about Z
        ' whose origin lies at world (100,0).
        doc.Editor.CurrentUserCoordinateSystem = Matrix3d.Displacement(New Vector3d(100, 0, 0)) * Matrix3d.Rotation(Math.PI / 6, Vector3d.ZAxis, Point3d.Origin)
        ' These replies are the start point, the end point and the cable length 12, with the
        ' points given in the turned UCS.
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(10, 0, 0), 12.0)
        HMapLoad.HMapCommands.HMapKPoly()
        Dim v As List(Of Point2d) = Vertices(doc)
        ' UCS (10,0) lies at world (100 + 10·cos 30°, 10·sin 30°) ≈ (108.660, 5).
        Dim a As New Point2d(100, 0), b As New Point2d(100 + 10 * Math.Cos(Math.PI / 6), 10 * Math.Sin(Math.PI / 6))
        Assert.True(v.First().GetDistanceTo(a) < 0.000001)
        Assert.True(v.Last().GetDistanceTo(b) < 0.000001)
        ' The polyline length is the sum of its segment lengths, so a cable of 12 between points
        ' 10 apart must sag.
        Dim length As Double = Enumerable.Range(1, v.Count - 1).Sum(Function(i) v(i).GetDistanceTo(v(i - 1)))
        Assert.Equal(12.0, length, 2)
        ' it hangs below the chord
        Dim mid As Point2d = v(v.Count \ 2)
        ' The chord's y at mid.X is a.Y + 5 · (mid.X − 100) / 8.660. The vertex must lie more than
        ' 1 unit below it.
        Assert.True(mid.Y < a.Y + (b.Y - a.Y) * (mid.X - a.X) / (b.X - a.X) - 1)
    End Sub

    <Fact>
    Public Sub KPoly_CableNotLongerThanTheChord_IsAStraightLine()
        Dim doc As Document = TestHost.NewDrawing()
        ' The chord from (0,0) to (6,8) is 10 long, the same as the cable, so there is no slack.
        TestHost.Answer(New Point3d(0, 0, 0), New Point3d(6, 8, 0), 10.0)
        HMapLoad.HMapCommands.HMapKPoly()
        ' The result is exactly the two end points, with no vertices in between.
        Assert.Equal({New Point2d(0, 0), New Point2d(6, 8)}, Vertices(doc).ToArray())
    End Sub

    ' ------------------------------------------------------------ point in polygon (HMapIntern_ParkflaechenDist)

    <Fact>
    Public Sub ParkflaechenDist_RasterPointsInsideTheLShapedBoundary_CarryTheVehicleDensity()
        Dim doc As Document = TestHost.NewDrawing()
        Dim car1 As ObjectId = SymbolLibrary.AddReference(doc, "AUTO", New Point3d(0, 0, 0), {}, {})
        Dim car2 As ObjectId = SymbolLibrary.AddReference(doc, "AUTO", New Point3d(10, 0, 0), {}, {})
        Dim open As ObjectId = SymbolLibrary.AddEntity(doc, Poly(False, 0, 0, 10, 10))
        ' An L-shape: a 10 × 10 square with the quarter above y = 5 and right of x = 5 cut away.
        Dim border As ObjectId = SymbolLibrary.AddEntity(doc, Poly(True, 0, 0, 10, 0, 10, 5, 5, 5, 5, 10, 0, 10))
        ' the open polyline is refused as boundary, the closed one taken
        TestHost.Answer(New ObjectId() {car1, car2}, "", open, border, 5.0)
        HMapLoad.HMapCommands.HMapIntern_ParkflaechenDist()
        Dim pts As New List(Of Point3d)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "POINT")
                pts.Add(CType(tr.GetObject(id, OpenMode.ForRead), DBPoint).Position)
            Next
        End Using
        ' the 3 x 3 raster less (10,10), outside the notch; points on the boundary count as inside
        Assert.Equal(8, pts.Count)
        Assert.DoesNotContain(pts, Function(p) p.X = 10 AndAlso p.Y = 10)
        Assert.Contains(pts, Function(p) p.X = 5 AndAlso p.Y = 5)
        ' density: 500 / distance (at least 1) of each vehicle nearer than 500
        Assert.Equal(550.0, pts.Single(Function(p) p.X = 0 AndAlso p.Y = 0).Z, 6)
        ' At (5,0), both cars are 5 away: 500/5 + 500/5 = 200.
        Assert.Equal(200.0, pts.Single(Function(p) p.X = 5 AndAlso p.Y = 0).Z, 6)
    End Sub

End Class
