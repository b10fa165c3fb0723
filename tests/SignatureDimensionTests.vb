' Drawing scale (with auto-scaling symbols), signatures (slope, wall, fence, stairs), dimensions
' (running dimension too) and 2D polylines to 3D by point heights, of the HMap tab.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap

''' <summary>
''' Exercises the HMap tab's drawing-scale, template, grid-snap, dimension, 3D-projection and
''' signature commands end to end, each in a fresh drawing. A test builds geometry, hands the
''' command its answers through TestHost.Answer, runs the command, then reads the database back and
''' asserts on rounded geometry, XData, settings or messages. Start loads the palette only while no
''' document handler exists, so later tests reuse the same palette and AppGlobal state. Because the
''' drawing scale, user settings and static form fields outlive a test, tests set the scale combo
''' back to 1000 and wrap setting changes in KeepSettings. Small reader helpers turn model space
''' into plain lists of numbers or strings, so assertions compare values rather than object ids.
''' </summary>
Public Class SignatureDimensionTests

    ' ------------------------------------------------------------ helpers

    ''' <summary>A fresh drawing with the palette loaded (the HMapLoad command attaches the document handler).</summary>
    Private Shared Function Start() As Document
        Dim doc As Document = TestHost.NewDrawing()
        ' The palette load runs only while AcadDocHandler is still Nothing; every later call just
        ' gets the new drawing and reuses the already attached handler.
        If AppGlobal.AcadDocHandler Is Nothing Then HMapLoad.HMapCommands.HMapLoad()
        Return doc
    End Function

    ''' <summary>
    ''' Runs a job that changes (and may save) user settings, then puts the named settings back and
    ''' saves them: the settings file outlives the test run.
    ''' </summary>
    Private Shared Sub KeepSettings(names As String(), job As Action)
        Dim st As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        ' The old values are read before the job runs, in the same order as names, so the Finally
        ' loop can pair old(i) with names(i) again.
        Dim old As Object() = names.Select(Function(n) st(n)).ToArray()
        Try
            job()
        Finally
            For i As Integer = 0 To names.Length - 1
                st(names(i)) = old(i)
            Next
            st.Save()
        End Try
    End Sub

    Private Shared Function AddLine(doc As Document, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As ObjectId
        ' Both ends lie at Z 0, so the edges used by the signature and grid tests are flat 2D
        ' lines.
        Return SymbolLibrary.AddEntity(doc, New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0)))
    End Function

    ''' <summary>The model space entities that carry XData of the application.</summary>
    Private Shared Function WithXData(doc As Document, app As String) As List(Of ObjectId)
        Dim ids As New List(Of ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
                ' An entity without XData for the given application returns Nothing here and is
                ' skipped, so the list holds only the entities the application has tagged.
                If tr.GetObject(id, OpenMode.ForRead).GetXDataForApplication(app) IsNot Nothing Then ids.Add(id)
            Next
            tr.Commit()
        End Using
        Return ids
    End Function

    ''' <summary>The signature block references (HMapSig XData) and the lengths of the lines in their blocks.</summary>
    Private Shared Function SigLines(doc As Document) As List(Of Double)
        Dim lens As New List(Of Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In WithXData(doc, "HMapSig")
                Dim br As BlockReference = TryCast(tr.GetObject(id, OpenMode.ForRead), BlockReference)
                ' Model-space entities that carry HMapSig XData but are not block references are
                ' skipped, not cast.
                If br Is Nothing Then Continue For
                For Each eid As ObjectId In CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    Dim ln As Line = TryCast(tr.GetObject(eid, OpenMode.ForRead), Line)
                    ' Lengths are rounded to six decimals so exact array comparisons such as {10,
                    ' 5, 10, 5, 10} tolerate floating-point noise in the generated lines.
                    If ln IsNot Nothing Then lens.Add(Math.Round(ln.Length, 6))
                Next
            Next
            tr.Commit()
        End Using
        Return lens
    End Function

    ' ------------------------------------------------------------ drawing scale

    <Fact>
    Public Sub DrawingScale_ComboStoresScaleInDrawingAndSetsAnnotationScale()
        Dim doc As Document = Start()
        Try
            ' Setting the combo text is the entire trigger: the test expects
            ' AppGlobal.HMapDWGMassstab, the model-space XData and the annotation scale all to
            ' follow from this one assignment.
            AppGlobal.HMapMainUI.COMB_DWGProperties_MassStab.Text = "500"
            Assert.Equal(500.0, AppGlobal.HMapDWGMassstab)
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
                ' The XData is read from the model-space block table record, not from an entity.
                ' Its first entry is the registered application name, so the scale value sits at
                ' index 1.
                Dim xd As TypedValue() = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead).GetXDataForApplication("HMapDWG").AsArray
                Assert.Equal(500.0, CDbl(xd(1).Value))
                ' Index 2 is expected to hold the name of the current Windows user next to the
                ' stored scale.
                Assert.Equal(Environment.UserName, xd(2).Value)
                tr.Commit()
            End Using
            Assert.Equal("1:500", doc.Database.Cannoscale.Name)
        Finally
            ' The scale is put back in Finally, so a failed assertion does not leave 1:500 behind
            ' for the next test. The assertion after the block checks that the reset went through
            ' the same combo path.
            AppGlobal.HMapMainUI.COMB_DWGProperties_MassStab.Text = "1000"
        End Try
        Assert.Equal(1000.0, AppGlobal.HMapDWGMassstab)
    End Sub

    <Fact>
    Public Sub ScaleListEdit_SavedTicksGoIntoTheDrawing()
        Dim doc As Document = Start()
        ' the dialog is modal: a timer works it once it shows (scaling on, all ticked, OK)
        Dim t As New System.Windows.Forms.Timer() With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               Dim f As F_HMapScaleListEdit = System.Windows.Forms.Application.OpenForms.OfType(Of F_HMapScaleListEdit).FirstOrDefault()
                               ' Early ticks may fire before the form exists or is visible, so
                               ' they return without acting and let the timer tick again.
                               If f Is Nothing OrElse Not f.Visible Then Return
                               ' The timer is stopped before any click so that the OK click, which
                               ' closes the form, can't be followed by a second tick working a
                               ' closing dialog.
                               t.Stop()
                               f.CHK_HMapScalingActiv.Checked = True
                               f.CMD_CheckAll.PerformClick()
                               f.CMD_OK.PerformClick()
                           End Sub
        t.Start()
        Try
            F_HMapScaleListEdit.showFormObj(True)
        Finally
            ' The timer is disposed even if showing the dialog throws, so no stray tick can touch
            ' a later test's forms.
            t.Dispose()
        End Try
        Try
            Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
                Dim xd As TypedValue() = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead).GetXDataForApplication("HMapDWG").AsArray
                ' Index 3 is expected to hold the ticked scale names as one string, so Contains is
                ' enough to find "1:500" among them.
                Assert.Contains("1:500", CStr(xd(3).Value))
                ' Index 4 is expected to be the scaling-active flag, stored as 1 because the timer
                ' ticked the checkbox.
                Assert.Equal(1, CInt(xd(4).Value))
                tr.Commit()
            End Using
        Finally
            ' These two shared fields keep the dialog's result in static memory; clearing them
            ' stops annotation scaling from leaking into the other tests of the run.
            F_HMapScaleListEdit.HMapAnnoScalingIsCurrentlyActive = False
            F_HMapScaleListEdit.HMapAnnoScaleNamesActive = New String() {}
        End Try
    End Sub

    <Fact>
    Public Sub Rescale_GivesHMapDimensionStylesAndDimensionsTheDrawingScale()
        Dim doc As Document = Start()
        ' Two styles are added, one with the HMAP prefix and one without, so the test can show
        ' that only the prefixed style is rescaled.
        AddDimStyle(doc, "HMAP_TEST")
        AddDimStyle(doc, "OTHER")
        ' The dimension takes the drawing's current style rather than HMAP_TEST, yet the assertion
        ' below expects its own Dimscale to be set as well.
        Dim dimId As ObjectId = SymbolLibrary.AddEntity(doc, New AlignedDimension(Point3d.Origin, New Point3d(5, 0, 0), New Point3d(2.5, 1, 0), "", doc.Database.Dimstyle))
        Try
            AppGlobal.HMapMainUI.COMB_DWGProperties_MassStab.Text = "500"
            AppGlobal.HMapCommandStartFromInternal("rescalePointsAndDiv")
        Finally
            AppGlobal.HMapMainUI.COMB_DWGProperties_MassStab.Text = "1000"
        End Try
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim dst As DimStyleTable = tr.GetObject(doc.Database.DimStyleTableId, OpenMode.ForRead)
            ' At 1:500 the expected Dimscale is 500 / 1000 = 0.5. OTHER keeps the default of 1.0.
            Assert.Equal(0.5, CType(tr.GetObject(dst("HMAP_TEST"), OpenMode.ForRead), DimStyleTableRecord).Dimscale)
            Assert.Equal(1.0, CType(tr.GetObject(dst("OTHER"), OpenMode.ForRead), DimStyleTableRecord).Dimscale)
            Assert.Equal(0.5, CType(tr.GetObject(dimId, OpenMode.ForRead), Dimension).Dimscale)
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub Rescale_GivesAutoScalingSymbolsTheDrawingScale()
        Dim doc As Document = Start()
        Dim dir As String = SymbolLibrary.NewFolder()
        SymbolLibrary.WriteSymbol(dir, "BAUM", "GROUP:Vegetation" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}", "PNR")
        ' SCALETOPLANSCALE:0 marks FIX as a symbol that must not follow the plan scale, while BAUM
        ' omits that line and so scales with the plan.
        SymbolLibrary.WriteSymbol(dir, "FIX", "GROUP:Vegetation" & vbLf & "SCALETOPLANSCALE:0" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}", "PNR")
        Assert.True(HMapSymbols.InitSymbols())
        AppGlobal.AcadInsertSimulate(HMapSymbols.getPointDef("BAUM").BlockFullName, True, New Point3d(1, 1, 0))
        AppGlobal.AcadInsertSimulate(HMapSymbols.getPointDef("FIX").BlockFullName, True, New Point3d(5, 1, 0))
        ' each symbol's own scale, set in the property grid, is kept with the point
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        For i As Integer = 0 To 1
            doc.Editor.SetImpliedSelection({ids(i)})
            ' The loop gives BAUM 1.5 and FIX 2.0 (1.5 + 1 × 0.5). Each value goes through the
            ' property grid so that it is kept with the point.
            CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapBlock).PntSymbScale = 1.5 + i * 0.5
            ' The change handler has to be invoked by hand because setting the property on the
            ' object alone does not run the grid's change path.
            HMapSelection.PGPropertyValueChanged(AppGlobal.HMapMainUI.PG_HMapMain)
        Next
        Try
            AppGlobal.HMapMainUI.COMB_DWGProperties_MassStab.Text = "500"
            AppGlobal.HMapCommandStartFromInternal("rescalePointsAndDiv")
        Finally
            AppGlobal.HMapMainUI.COMB_DWGProperties_MassStab.Text = "1000"
        End Try
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim scales As Double() = ids.Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), BlockReference).ScaleFactors.X).ToArray()
            ' the tree scales with the plan (1.5 at 1:500), the fixed symbol keeps its 2
            Assert.Equal({0.75, 2.0}, scales)
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub TemplateReimport_BringsTheTemplateDefinitionsAndErasesTheCarrier()
        Dim doc As Document = Start()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "hmap_sigdim_template.dwt")
        ' Database(True, True) creates a standalone, default-initialised drawing with no document,
        ' which is then saved as the template file that the command reads.
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                Dim blk As New BlockTableRecord() With {.Name = "HMAP_TEMPLATE_BLOCK"}
                bt.Add(blk)
                tr.AddNewlyCreatedDBObject(blk, True)
                ' The line exists only inside the block definition; the template's model space
                ' stays empty.
                Dim ln As New Line(Point3d.Origin, New Point3d(1, 1, 0))
                blk.AppendEntity(ln)
                tr.AddNewlyCreatedDBObject(ln, True)
                tr.Commit()
            End Using
            db.SaveAs(file, DwgVersion.Current)
        End Using
        ' The template path is a user setting, so the old value is captured and restored in
        ' Finally. Otherwise every later run would import this temporary file.
        Dim old As String = TORTERIO.HMap.My.MySettings.Default.HMapTemplateFile
        Try
            TORTERIO.HMap.My.MySettings.Default.HMapTemplateFile = file
            AppGlobal.HMapCommandStartFromInternal("insertTemplate")
        Finally
            TORTERIO.HMap.My.MySettings.Default.HMapTemplateFile = old
        End Try
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.True(CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable).Has("HMAP_TEMPLATE_BLOCK"))
            tr.Commit()
        End Using
        ' The block definitions are expected to arrive in the current drawing without leaving any
        ' carrier entity behind in model space.
        Assert.Empty(TestHost.ModelSpaceIds(doc))
    End Sub

    <Fact>
    Public Sub TemplateReimport_Again_BringsTheTemplatesNewStyleAndBlock()
        Dim doc As Document = Start()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "hmap_sigdim_reimport.dwt")
        Dim old As String = TORTERIO.HMap.My.MySettings.Default.HMapTemplateFile
        Try
            TORTERIO.HMap.My.MySettings.Default.HMapTemplateFile = file
            ' Both rounds write to the same file path. Round 1 imports an empty template, and
            ' round 2 adds a block and a text style, so the test checks that a repeated import
            ' still brings definitions that are new in the file.
            For Each round As Integer In {1, 2}
                Using db As New Database(True, True)
                    Using tr As Transaction = db.TransactionManager.StartTransaction()
                        If round = 2 Then
                            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForWrite)
                            Dim blk As New BlockTableRecord() With {.Name = "HMAP_NEW_BLOCK"}
                            bt.Add(blk)
                            tr.AddNewlyCreatedDBObject(blk, True)
                            Dim ts As TextStyleTable = tr.GetObject(db.TextStyleTableId, OpenMode.ForWrite)
                            Dim st As New TextStyleTableRecord() With {.Name = "HMAP_NEW_STYLE"}
                            ts.Add(st)
                            tr.AddNewlyCreatedDBObject(st, True)
                        End If
                        tr.Commit()
                    End Using
                    ' The database is saved and disposed before the command runs, so the command
                    ' reads a finished file.
                    db.SaveAs(file, DwgVersion.Current)
                End Using
                AppGlobal.HMapCommandStartFromInternal("insertTemplate")
            Next
        Finally
            TORTERIO.HMap.My.MySettings.Default.HMapTemplateFile = old
        End Try
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.True(CType(tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead), BlockTable).Has("HMAP_NEW_BLOCK"))
            Assert.True(CType(tr.GetObject(doc.Database.TextStyleTableId, OpenMode.ForRead), TextStyleTable).Has("HMAP_NEW_STYLE"))
        End Using
    End Sub

    <Fact>
    Public Sub GeomRaster_SnapsLinePointsToTheGrid()
        Dim doc As Document = Start()
        Dim id As ObjectId = AddLine(doc, 1.2, 3.7, 12.6, -2.4)
        ' The answers are a grid size of 5, the line to snap, and an empty entry to end the input.
        TestHost.Answer("5", New ObjectId() {id}, "")
        AppGlobal.HMapCommandStartFromInternal("rasterGeom")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ln As Line = tr.GetObject(id, OpenMode.ForRead)
            ' Each coordinate goes to the nearest multiple of 5: (1.2, 3.7) becomes (0, 5) and
            ' (12.6, -2.4) becomes (15, 0).
            Assert.Equal(New Point3d(0, 5, 0), ln.StartPoint)
            Assert.Equal(New Point3d(15, 0, 0), ln.EndPoint)
            tr.Commit()
        End Using
    End Sub

    <Fact>
    Public Sub GeomRaster_SnapsPolylineCircleAndTextToTheGrid()
        Dim doc As Document = Start()
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(1.2, 3.7), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(12.6, -2.4), 0, 0, 0)
        ' One polyline, one circle and one text are snapped in a single run to show that each kind
        ' is handled by the point that defines it.
        Dim ids As ObjectId() = {SymbolLibrary.AddEntity(doc, pl), SymbolLibrary.AddEntity(doc, New Circle(New Point3d(6.1, 8.8, 0), Vector3d.ZAxis, 2)),
                                 SymbolLibrary.AddEntity(doc, New DBText With {.TextString = "T", .Position = New Point3d(-3.4, 12.6, 0), .Height = 1})}
        TestHost.Answer("5", ids, "")
        AppGlobal.HMapCommandStartFromInternal("rasterGeom")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim p As Polyline = tr.GetObject(ids(0), OpenMode.ForRead)
            Assert.Equal({New Point2d(0, 5), New Point2d(15, 0)}, {p.GetPoint2dAt(0), p.GetPoint2dAt(1)})
            ' Only the centre is snapped, (6.1, 8.8) to (5, 10); the radius of 2 is not part of
            ' the assertion.
            Assert.Equal(New Point3d(5, 10, 0), CType(tr.GetObject(ids(1), OpenMode.ForRead), Circle).Center)
            ' The text insertion point (-3.4, 12.6) goes to the nearest grid point (-5, 15).
            Assert.Equal(New Point3d(-5, 15, 0), CType(tr.GetObject(ids(2), OpenMode.ForRead), DBText).Position)
            tr.Commit()
        End Using
    End Sub

    ' ------------------------------------------------------------ dimensions

    Private Shared Sub AddDimStyle(doc As Document, name As String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim dst As DimStyleTable = tr.GetObject(doc.Database.DimStyleTableId, OpenMode.ForWrite)
            ' A new record with only a name set is enough, because the commands under test look
            ' the style up by name and need it to exist.
            Dim rec As New DimStyleTableRecord() With {.Name = name}
            dst.Add(rec)
            tr.AddNewlyCreatedDBObject(rec, True)
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Picks a style in the palette's Sperrmaß list (the combo's text ends with the style name).</summary>
    Private Shared Sub ChooseSperrmassStyle(index As Integer)
        ' WinForms raises SelectedIndexChanged only when the index really changes. Passing through
        ' -1 first makes the handler run even if the wanted index is already selected.
        AppGlobal.HMapMainUI.COMB_AcadBemStil.SelectedIndex = -1
        AppGlobal.HMapMainUI.COMB_AcadBemStil.SelectedIndex = index
    End Sub

    ''' <summary>The aligned dimensions of model space: their measurement and layer.</summary>
    Private Shared Function AlignedDims(doc As Document) As List(Of String)
        Dim res As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
                Dim d As AlignedDimension = TryCast(tr.GetObject(id, OpenMode.ForRead), AlignedDimension)
                ' Invariant culture keeps the decimal separator stable whatever the machine's
                ' locale, and rounding turns 10.0000000001 into "10".
                If d IsNot Nothing Then res.Add(Math.Round(d.Measurement, 6).ToString(Globalization.CultureInfo.InvariantCulture) & " " & d.Layer)
            Next
            tr.Commit()
        End Using
        Return res
    End Function

    <Fact>
    Public Sub Sperrmass_DimensionsEachPointToTheNext()
        Dim doc As Document = Start()
        AddDimStyle(doc, "HMap_Sperr_01K")
        ' Three picked points and an empty answer to finish give two consecutive spans: 0,0→10,0
        ' (10) and 10,0→10,5 (5).
        TestHost.Answer("0,0", "10,0", "10,5", "")
        KeepSettings({"HMapDim_StyleNameSperrmass"}, Sub()
                                                         ' the style chosen in the palette's list: "( xx.xx ) .... HMap_Sperr_01K"
                                                         ChooseSperrmassStyle(1)
                                                         AppGlobal.createBemSperrmass()
                                                     End Sub)
        ' One aligned dimension per pair of neighbouring points, all on layer HMapBem, in the
        ' order of picking.
        Assert.Equal({"10 HMapBem", "5 HMapBem"}, AlignedDims(doc).ToArray)
    End Sub

    <Fact>
    Public Sub Sperrmass_WithoutItsDimensionStyle_ReportsAndDrawsNothing()
        Dim doc As Document = Start()
        ' The id of the newest message is recorded so that any message raised by the command shows
        ' up as a higher id.
        Dim m0 As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
        TestHost.Answer("0,0", "10,0", "")
        ' No HMap_Sperr_01K style is added in this drawing, so the command is expected to report a
        ' message and create no dimension.
        AppGlobal.createBemSperrmass()
        Assert.Empty(AlignedDims(doc))
        Assert.True(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID() > m0)
    End Sub

    <Fact>
    Public Sub SperrmassOnPolyline_DimensionsEverySegment()
        Dim doc As Document = Start()
        AddDimStyle(doc, "HMap_Sperr_01K")
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(4, 0), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(4, 3), 0, 0, 0)
        ' The polyline's object id is the only answer, and its segments are dimensioned without
        ' any point picking.
        TestHost.Answer(SymbolLibrary.AddEntity(doc, pl))
        KeepSettings({"HMapDim_StyleNameSperrmass"}, Sub()
                                                         ChooseSperrmassStyle(1)
                                                         AppGlobal.createBemSperrmassOnCurve()
                                                     End Sub)
        ' The segments 0,0→4,0 and 4,0→4,3 give the lengths 4 and 3.
        Assert.Equal({"4 HMapBem", "3 HMapBem"}, AlignedDims(doc).ToArray)
    End Sub

    <Fact>
    Public Sub RechtWinkelMass_DimensionsEachPointToTheNext()
        Dim doc As Document = Start()
        ' The right-angle command needs its own style, HMap_Rechtw_01, but no list choice and so
        ' no KeepSettings wrapper.
        AddDimStyle(doc, "HMap_Rechtw_01")
        TestHost.Answer("0,0", "4,0", "4,3", "")
        AppGlobal.createBemRechtWinkelMass()
        Assert.Equal({"4 HMapBem", "3 HMapBem"}, AlignedDims(doc).ToArray)
    End Sub

    ' ------------------------------------------------------------ running dimension

    ''' <summary>The ordinate dimensions of model space: measurement, style and layer.</summary>
    Private Shared Function OrdinateDims(doc As Document) As List(Of String)
        Dim res As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
                Dim d As OrdinateDimension = TryCast(tr.GetObject(id, OpenMode.ForRead), OrdinateDimension)
                ' The style name is read from the dimension's style record, which proves the
                ' dimensions use HMap_Lauf_01 and not the drawing's current style.
                If d IsNot Nothing Then res.Add(Math.Round(d.Measurement, 6).ToString(Globalization.CultureInfo.InvariantCulture) & " " & CType(tr.GetObject(d.DimensionStyle, OpenMode.ForRead), DimStyleTableRecord).Name & " " & d.Layer)
            Next
            tr.Commit()
        End Using
        Return res
    End Function

    <Fact>
    Public Sub Laufmass_DimensionsAlongTheRunWithBaseAndDirectionSymbols()
        Dim doc As Document = Start()
        ' The base and direction symbols and the 0.95 offset checked below depend on the drawing
        ' scale, so the scale is forced to 1000 before the run.
        AppGlobal.HMapDWGMassstab = 1000 ' other tests leave other scales behind
        AddDimStyle(doc, "HMap_Lauf_01")
        Dim dir As String = SymbolLibrary.NewFolder()
        ' Symbols written into a fresh library folder make the base symbol GD_PF1neu and the
        ' direction symbol GD_L2Eneu available for insertion.
        SymbolLibrary.WriteSymbol(dir, "GD_PF1neu", "GROUP:Bemassung")
        SymbolLibrary.WriteSymbol(dir, "GD_L2Eneu", "GROUP:Bemassung")
        ' base and direction in world coordinates; further points in the run's coordinate system (Y along the run)
        TestHost.Answer("2,1", "2,11", "0,3", "")
        AppGlobal.createBemLaufmass()
        ' The ordinates measure along the run: 10 for the direction point and 3 for the extra
        ' point.
        Assert.Equal({"10 HMap_Lauf_01 HMapBem", "3 HMap_Lauf_01 HMapBem"}, OrdinateDims(doc).ToArray)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim brs As List(Of BlockReference) = TestHost.ModelSpaceIds(doc, "INSERT").Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), BlockReference)).ToList()
            Assert.Equal({"GD_PF1neu", "GD_L2Eneu"}, brs.Select(Function(b) b.Name).ToArray)
            Assert.Equal(New Point3d(2, 1, 0), brs(0).Position)
            ' The run points along world Y, so the base symbol is turned by π/2, while the
            ' direction symbol is expected unrotated.
            Assert.Equal(Math.PI / 2, brs(0).Rotation, 6)
            Assert.Equal(0.0, brs(1).Rotation, 6)
            ' the direction symbol sits 0.95 (at 1:1000) back from the first dimension's text
            Assert.True(brs(1).Position.DistanceTo(New Point3d(2, 10.05, 0)) < 0.000001, brs(1).Position.ToString())
            tr.Commit()
        End Using
        ' the user's coordinate system is back
        Assert.Equal(New Point3d(1, 1, 0), New Point3d(1, 1, 0).TransformBy(doc.Editor.CurrentUserCoordinateSystem))
    End Sub

    <Fact>
    Public Sub Laufmass_RunToTheEast_MeasuresAlongTheRun()
        Dim doc As Document = Start()
        AddDimStyle(doc, "HMap_Lauf_01")
        ' A run from (2,1) to (12,1) points east; the extra point 4 along the run must give 4, not
        ' a Y value.
        TestHost.Answer("2,1", "12,1", "0,4", "")
        AppGlobal.createBemLaufmass()
        Assert.Equal({"10 HMap_Lauf_01 HMapBem", "4 HMap_Lauf_01 HMapBem"}, OrdinateDims(doc).ToArray)
    End Sub

    <Fact>
    Public Sub Laufmass_WithoutItsDimensionStyle_ReportsAndDrawsNothing()
        Dim doc As Document = Start()
        Dim m0 As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
        TestHost.Answer("0,0", "10,0", "")
        AppGlobal.createBemLaufmass()
        Assert.Empty(OrdinateDims(doc))
        ' Besides no dimensions, no symbol may be inserted either, so the command has to stop
        ' before placing the base symbol.
        Assert.Empty(TestHost.ModelSpaceIds(doc, "INSERT"))
        ' Unlike the Sperrmaß test, which checks only that a message came in, this one asks that a
        ' message since m0 is marked as an error.
        Assert.True(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(m0))
    End Sub

    ' ------------------------------------------------------------ 2D polylines to 3D

    Private Shared ReadOnly HpTags As String() = {"PNR", "HOEHE"}

    ''' <summary>A fresh drawing with a symbol library holding the height point HP.</summary>
    Private Shared Function HeightPointDrawing() As Document
        Dim doc As Document = Start()
        ' The HOEHE attribute carries a numeric format in its definition, and the projection reads
        ' the height from this attribute.
        SymbolLibrary.WriteSymbol(SymbolLibrary.NewFolder(), "HP", "GROUP:Punkte" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}" & vbLf & "ATT:HOEHE{V}{HOEHE}{<HOEHE|D|0.00>}", HpTags)
        Assert.True(HMapSymbols.InitSymbols())
        Return doc
    End Function

    Private Shared Function AddPolyline(doc As Document, ParamArray xy As Double()) As ObjectId
        Dim pl As New Polyline()
        ' The values are read as x,y pairs, with vertex index i \ 2. An odd count would make xy(i
        ' + 1) run past the end.
        For i As Integer = 0 To xy.Length - 1 Step 2
            pl.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return SymbolLibrary.AddEntity(doc, pl)
    End Function

    ''' <summary>The vertices of the 3D polylines of model space.</summary>
    Private Shared Function Poly3dVertices(doc As Document) As List(Of Point3d)
        Dim pts As New List(Of Point3d)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Only POLYLINE entities are read and each is cast to Polyline3d, so the 2D source
            ' polylines (LWPOLYLINE) are not counted.
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "POLYLINE")
                For Each vid As ObjectId In CType(tr.GetObject(id, OpenMode.ForRead), Polyline3d)
                    Dim p As Point3d = CType(tr.GetObject(vid, OpenMode.ForRead), PolylineVertex3d).Position
                    ' Each coordinate is rounded to six decimals so interpolated heights and arc
                    ' points compare exactly with the expected points.
                    pts.Add(New Point3d(Math.Round(p.X, 6), Math.Round(p.Y, 6), Math.Round(p.Z, 6)))
                Next
            Next
            tr.Commit()
        End Using
        Return pts
    End Function

    <Fact>
    Public Sub ProjectPolyTo3D_TakesNearPointHeightsAndInterpolatesTheVertices()
        Dim doc As Document = HeightPointDrawing()
        Dim plId As ObjectId = AddPolyline(doc, 0, 0, 10, 0, 10, 10)
        SymbolLibrary.AddReference(doc, "HP", New Point3d(0, 0.1, 0), HpTags, {"1", "100"})
        SymbolLibrary.AddReference(doc, "HP", New Point3d(10.2, 10, 0), HpTags, {"2", "120"})
        ' This point is 3 from the first edge and farther from every vertex than the tolerance of
        ' 0.5, so its height of 999 must not be used.
        SymbolLibrary.AddReference(doc, "HP", New Point3d(5, 3, 0), HpTags, {"3", "999"}) ' beyond the tolerance
        ' The answers are the polyline, an empty entry to end selection, tolerance 0.5, and
        ' segment distance 1. The tolerance and distance are stored in settings, hence the
        ' KeepSettings wrapper.
        TestHost.Answer(New ObjectId() {plId}, "", "0.5", "1")
        KeepSettings({"ProjectTo3DTolerance", "ProjectTo3DSegmentionDist"},
                     Sub()
                         HMapLoad.HMapCommands.HMapProjectPolyTo3D()
                         ' The tolerance typed at the prompt is expected to be saved as the new
                         ' default.
                         Assert.Equal(0.5, TORTERIO.HMap.My.MySettings.Default.ProjectTo3DTolerance)
                     End Sub)
        ' (0,0) takes 100 from the point 0.1 away, and (10,10) takes 120 from the point 0.2 away.
        ' (10,0) lies 10 of 20 along the path, so 100 + 0.5 × 20 = 110.
        Assert.Equal({New Point3d(0, 0, 100), New Point3d(10, 0, 110), New Point3d(10, 10, 120)}, Poly3dVertices(doc))
        Assert.Single(TestHost.ModelSpaceIds(doc, "LWPOLYLINE")) ' the source stays
    End Sub

    <Fact>
    Public Sub ProjectPolyTo3D_ArcIsSegmentedByTheGivenDistance()
        Dim doc As Document = HeightPointDrawing()
        ' The arc has radius 2 and runs from 0 to π, so it starts at (2,0) and ends at (-2,0),
        ' where the two height points sit.
        Dim arcId As ObjectId = SymbolLibrary.AddEntity(doc, New Arc(Point3d.Origin, 2, 0, Math.PI))
        SymbolLibrary.AddReference(doc, "HP", New Point3d(2, 0, 0), HpTags, {"1", "10"})
        SymbolLibrary.AddReference(doc, "HP", New Point3d(-2, 0, 0), HpTags, {"2", "18"})
        ' half circle of length 6.28, pieces of at most 2: four chords
        TestHost.Answer(New ObjectId() {arcId}, "", "0.1", "2")
        KeepSettings({"ProjectTo3DTolerance", "ProjectTo3DSegmentionDist"},
                     Sub()
                         AppGlobal.projectPolyTo3D()
                         Assert.Equal(2.0, TORTERIO.HMap.My.MySettings.Default.ProjectTo3DSegmentionDist)
                     End Sub)
        Dim r As Double = Math.Round(Math.Sqrt(2), 6)
        ' Four chords place vertices every 45°, at (√2, √2), (0, 2) and (-√2, √2). Heights grow
        ' linearly along the arc, 10 → 18 in steps of 2.
        Assert.Equal({New Point3d(2, 0, 10), New Point3d(r, r, 12), New Point3d(0, 2, 14), New Point3d(-r, r, 16), New Point3d(-2, 0, 18)}, Poly3dVertices(doc))
    End Sub

    <Fact>
    Public Sub ProjectPolyTo3D_WithoutHeightAtAnEnd_ReportsAndDrawsNothing()
        Dim doc As Document = HeightPointDrawing()
        ' The polyline ends at (20,0), and no height point lies within 0.1 of that end; the point
        ' at (10,0) sits mid-span.
        Dim plId As ObjectId = AddPolyline(doc, 0, 0, 20, 0)
        SymbolLibrary.AddReference(doc, "HP", New Point3d(0, 0, 0), HpTags, {"1", "10"})
        SymbolLibrary.AddReference(doc, "HP", New Point3d(10, 0, 0), HpTags, {"2", "20"})
        Dim m0 As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
        TestHost.Answer(New ObjectId() {plId}, "", "0.1", "1")
        KeepSettings({"ProjectTo3DTolerance", "ProjectTo3DSegmentionDist"}, Sub() AppGlobal.projectPolyTo3D())
        ' A missing end height must stop the whole projection, not create a partial 3D polyline.
        Assert.Empty(Poly3dVertices(doc))
        Assert.True(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(m0))
    End Sub

    ' ------------------------------------------------------------ signatures

    <Fact>
    Public Sub Boeschung_DrawsLongAndShortSlopeLinesToTheBottomEdge()
        Dim doc As Document = Start()
        Dim top As ObjectId = AddLine(doc, 0, 10, 20, 10)
        Dim bottom As ObjectId = AddLine(doc, 0, 0, 20, 0)
        ' The first answer is the top edge and the second the bottom edge.
        TestHost.Answer(top, bottom)
        AppGlobal.createSigBoesch()
        ' every 6 units (scale 1:1000) along the top edge: points 0, 6, 12, 18, 20; long lines reach the bottom edge
        Assert.Equal(New Double() {10, 5, 10, 5, 10}, SigLines(doc).ToArray)
        Assert.Single(WithXData(doc, "HMapSig")) ' one block reference holds the lines
    End Sub

    <Fact>
    Public Sub Boeschung_SameEdgeTwice_IsRefused()
        Dim doc As Document = Start()
        Dim top As ObjectId = AddLine(doc, 0, 10, 20, 10)
        Dim m0 As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
        ' Picking the same line as both edges must be refused with a message and leave no
        ' signature.
        TestHost.Answer(top, top)
        AppGlobal.createSigBoesch()
        Assert.Empty(SigLines(doc))
        Assert.True(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID() > m0)
    End Sub

    <Fact>
    Public Sub Mauer_TwoEdges_And_OneEdgeWithWidth()
        Dim doc As Document = Start()
        ' The edges are 0.5 apart, matching the width given in the one-edge case, so both variants
        ' should produce the same signature lines.
        TestHost.Answer(AddLine(doc, 0, 0, 20, 0), AddLine(doc, 0, 0.5, 20, 0.5))
        AppGlobal.createSigMauer2K()
        Dim twoEdges As List(Of Double) = SigLines(doc)
        Assert.NotEmpty(twoEdges)

        doc = Start()
        Dim edge As ObjectId = AddLine(doc, 0, 0, 20, 0)
        ' The answers are the edge, the width 0.5, and a side point above the edge, so the offset
        ' at +0.5 is the one to keep.
        TestHost.Answer(edge, "0.5", New Point3d(10, 3, 0))
        KeepSettings({"HMapSig_MauerOffsetDist"}, Sub() AppGlobal.createSigMauer1K())
        ' the second edge is the offset on the picked side; the other offset is erased
        Dim lines As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LINE")
        Assert.Equal(2, lines.Count)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' lines(1) is expected to be the offset created by the command, lying at Y 0.5 next to
            ' the original edge at Y 0.
            Assert.Equal(0.5, CType(tr.GetObject(lines(1), OpenMode.ForRead), Line).StartPoint.Y, 6)
            tr.Commit()
        End Using
        ' The signature lines of both variants must match exactly, in count, order and rounded
        ' length.
        Assert.Equal(twoEdges, SigLines(doc))
    End Sub

    <Fact>
    Public Sub Zaun_BothSides_And_OneSide()
        Dim doc As Document = Start()
        TestHost.Answer(AddLine(doc, 0, 0, 20, 0))
        AppGlobal.createSigZaun2()
        ' ticks of 1.5 every 6 units, alternating sides
        Assert.Equal(New Double() {-1.5, 1.5, -1.5, 1.5, -1.5}, SigLineDy(doc).ToArray)
        doc = Start()
        TestHost.Answer(AddLine(doc, 0, 0, 20, 0))
        AppGlobal.createSigZaun1()
        ' The one-sided fence puts every tick on the same side, all going -1.5 in Y.
        Assert.Equal(New Double() {-1.5, -1.5, -1.5, -1.5, -1.5}, SigLineDy(doc).ToArray)
    End Sub

    <Fact>
    Public Sub Treppe_DrawsStepLinesBetweenTheEdges()
        Dim doc As Document = Start()
        TestHost.Answer(AddLine(doc, 0, 0, 3, 0), AddLine(doc, 0, 2, 3, 2))
        AppGlobal.createSigTreppe()
        ' Each of the five step lines spans the full gap of 2 between the edges at Y 0 and Y 2.
        Assert.Equal(New Double() {2, 2, 2, 2, 2}, SigLines(doc).ToArray)
    End Sub

    <Fact>
    Public Sub Update_PickedAndAll_FollowTheMovedEdge()
        Dim doc As Document = Start()
        Dim top As ObjectId = AddLine(doc, 0, 10, 20, 10)
        Dim bottom As ObjectId = AddLine(doc, 0, 0, 20, 0)
        TestHost.Answer(top, bottom)
        AppGlobal.createSigBoesch()
        ' Moving the bottom edge to Y 4 shrinks the gap from 10 to 6, so the updated lines become
        ' 6 and 3.
        MoveLine(doc, bottom, 4)
        ' The first update works on the signature references picked through this answer, and the
        ' second updates all signatures without picking.
        TestHost.Answer(WithXData(doc, "HMapSig").ToArray, "")
        AppGlobal.updateSig1()
        Assert.Equal(New Double() {6, 3, 6, 3, 6}, SigLines(doc).ToArray)
        MoveLine(doc, bottom, 2)
        AppGlobal.HMapCommandStartFromInternal("updateSig2")
        ' With the edge at Y 2 the gap is 8, giving long lines of 8 and short ones of 4.
        Assert.Equal(New Double() {8, 4, 8, 4, 8}, SigLines(doc).ToArray)
    End Sub

    <Fact>
    Public Sub UpdateAll_AfterSaveAndReopen_FollowsTheMovedEdge()
        Dim doc As Document = Start()
        Dim bottom As ObjectId = AddLine(doc, 0, 0, 20, 0)
        TestHost.Answer(AddLine(doc, 0, 10, 20, 10), bottom)
        AppGlobal.createSigBoesch()
        ' Running the update before saving shows that the links between signature and edges
        ' survive the save and reopen.
        AppGlobal.HMapCommandStartFromInternal("updateSig2")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "sig_" & Guid.NewGuid().ToString("N") & ".dwg")
        doc.Database.SaveAs(file, DwgVersion.Current)
        doc = Application.DocumentManager.Open(file)
        ' Object ids do not survive a reopen, but handles do; GetObjectId maps the saved handle of
        ' the bottom edge to its id in the reopened drawing.
        MoveLine(doc, doc.Database.GetObjectId(False, bottom.Handle, 0), 4)
        AppGlobal.HMapCommandStartFromInternal("updateSig2")
        Assert.Equal(New Double() {6, 3, 6, 3, 6}, SigLines(doc).ToArray)
    End Sub

    <Fact>
    Public Sub Explode_KeepsOrDeletesTheLines()
        For Each keep As Boolean In {True, False}
            Dim doc As Document = Start()
            Dim top As ObjectId = AddLine(doc, 0, 10, 20, 10)
            TestHost.Answer(top, AddLine(doc, 0, 0, 20, 0))
            AppGlobal.createSigBoesch()
            TestHost.Answer(WithXData(doc, "HMapSig").ToArray, "")
            If keep Then AppGlobal.explodeSig1() Else AppGlobal.explodeSig2()
            Assert.Empty(WithXData(doc, "HMapSig"))
            ' Keeping gives the five signature lines plus the two edges, 7 in all. Deleting leaves
            ' only the two edges.
            Assert.Equal(If(keep, 7, 2), TestHost.ModelSpaceIds(doc, "LINE").Count)
        Next
    End Sub

    <Fact>
    Public Sub Properties_EditedInTheGridRedrawTheSignatureAndBecomeDefaults()
        Dim doc As Document = Start()
        TestHost.Answer(AddLine(doc, 0, 10, 20, 10), AddLine(doc, 0, 0, 20, 0))
        AppGlobal.createSigBoesch()
        doc.Editor.SetImpliedSelection(WithXData(doc, "HMapSig").ToArray)
        Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
        ' The selected-objects combo names the signature type in its German label; the test checks
        ' only the start of that text.
        Assert.StartsWith("HMapSignatur-Böschungen", ui.COMB_HMapProperties_SelectedObjects.Text)
        Dim sig As HMapObjects.HMapSigBoesch = HMapSelection.PGSelectedObjects(0)
        ' Raising the spacing from 6 to 10 and running the change handler must rebuild the block
        ' with lines at 0, 10 and 20.
        sig.SigDist = 10
        HMapSelection.PGPropertyValueChanged(ui.PG_HMapMain)
        ' lines every 10 units now: at 0, 10, 20
        Assert.Equal(New Double() {10, 5, 10}, SigLines(doc).ToArray)
        KeepSettings({"HMapSig_BoeschDist"}, Sub()
                                                 ' what the button "save as defaults" calls
                                                 AppGlobal.saveHMapObjPropsAsDefaults(ui.COMB_HMapProperties_SelectedObjects.Text)
                                                 Assert.Equal(10.0, TORTERIO.HMap.My.MySettings.Default.HMapSig_BoeschDist)
                                             End Sub)
    End Sub

    <Fact>
    Public Sub Properties_EditedInTheGrid_SavedByTheUpdateCommand_RedrawTheSignature()
        Dim doc As Document = Start()
        TestHost.Answer(AddLine(doc, 0, 10, 20, 10), AddLine(doc, 0, 0, 20, 0))
        AppGlobal.createSigBoesch()
        doc.Editor.SetImpliedSelection(WithXData(doc, "HMapSig").ToArray)
        ' Here the grid change handler is not called, so the new spacing only takes effect through
        ' the update command run below.
        CType(HMapSelection.PGSelectedObjects(0), HMapObjects.HMapSigBoesch).SigDist = 10
        Dim shown As New List(Of String)
        ' WhileModal records the caption of every modal form that opens while the update runs; an
        ' empty list shows that the update redrew without asking anything.
        SymbolLibrary.WhileModal(Sub() AppGlobal.HMapUpdateStartFromCommandLine(), Sub(f) shown.Add(f.Text))
        Assert.Empty(shown)
        Assert.Equal(New Double() {10, 5, 10}, SigLines(doc).ToArray)
    End Sub

    ''' <summary>The Y extent (end minus start) of each line in the signature blocks.</summary>
    Private Shared Function SigLineDy(doc As Document) As List(Of Double)
        Dim dys As New List(Of Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In WithXData(doc, "HMapSig")
                ' This is a direct cast, unlike SigLines, so any HMapSig entity that is not a
                ' block reference would throw here.
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                For Each eid As ObjectId In CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    Dim ln As Line = tr.GetObject(eid, OpenMode.ForRead)
                    ' The sign of the Y difference shows which side of the edge a fence tick goes
                    ' to, and the rounding keeps values like 1.5 exact.
                    dys.Add(Math.Round(ln.EndPoint.Y - ln.StartPoint.Y, 6))
                Next
            Next
            tr.Commit()
        End Using
        Return dys
    End Function

    Private Shared Sub MoveLine(doc As Document, id As ObjectId, y As Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ln As Line = tr.GetObject(id, OpenMode.ForWrite)
            ' Both ends are moved to the same Y with their X unchanged, so the edge stays
            ' horizontal and of the same length; only the gap the signatures must follow changes.
            ln.StartPoint = New Point3d(ln.StartPoint.X, y, 0)
            ln.EndPoint = New Point3d(ln.EndPoint.X, y, 0)
            tr.Commit()
        End Using
    End Sub

End Class
