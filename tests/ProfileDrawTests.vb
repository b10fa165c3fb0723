' Terrain model messages, longitudinal profiles, survey-code drawing and the draw-function tab.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools

''' <summary>
''' Each fact calls Start() for a new drawing, draws an axis over contour lines, runs an AppGlobal
''' profile command after handing its input to TestHost.Answer, and then checks the profile line's
''' vertices, its "HMapProf" record, and the blocks, texts, messages or files the command produced.
''' </summary>
Public Class ProfileDrawTests

    ' ------------------------------------------------------------------ helpers

    Private Shared Function Start() As Document
        ' The drawing is created before the document handler, so the handler is built from a
        ' DocumentManager that already holds the new drawing.
        Dim doc As Document = TestHost.NewDrawing()
        If HMapLoad.HMapMainUI Is Nothing Then HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        Return doc
    End Function

    ''' <summary>
    ''' The values are read as x, y pairs: (0, 0, 100, 0) gives two vertices. An odd count makes
    ''' xy(i + 1) run past the end of the array.
    ''' </summary>
    Private Shared Function AddPolyline(doc As Document, ParamArray xy As Double()) As ObjectId
        Dim pl As New Polyline()
        For i As Integer = 0 To xy.Length - 1 Step 2
            ' Appending at NumberOfVertices keeps the given order, and zero bulge and widths make
            ' every segment straight.
            pl.AddVertexAt(pl.NumberOfVertices, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return SymbolLibrary.AddEntity(doc, pl)
    End Function

    ''' <summary>A block definition with a circle and attribute definitions of the given tags.</summary>
    Private Shared Sub DefineBlock(doc As Document, name As String, ParamArray tags As String())
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
            If bt.Has(name) Then Return
            Dim btr As New BlockTableRecord() With {.Name = name}
            bt.Add(btr)
            tr.AddNewlyCreatedDBObject(btr, True)
            ' A circle of radius 0.5 at the origin gives each block some geometry besides its
            ' attribute definitions.
            Dim c As New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5)
            btr.AppendEntity(c)
            tr.AddNewlyCreatedDBObject(c, True)
            For Each t As String In tags
                ' The tag doubles as the prompt, and the default text is empty.
                Dim ad As New AttributeDefinition(Point3d.Origin, "", t, t, ObjectId.Null)
                btr.AppendEntity(ad)
                tr.AddNewlyCreatedDBObject(ad, True)
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>The blocks that a profile diagram inserts, as the settings name them.</summary>
    Private Shared Sub DefineProfileBlocks(doc As Document)
        ' Block names come from the shared default settings, so the tests follow whatever names
        ' are configured there.
        Dim s As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        DefineBlock(doc, s.HMapPro_AxisTicsXBlockName, "$STATION;0.00")
        DefineBlock(doc, s.HMapPro_AxisTicsYBlockName, "$HOEHE;0.00")
        DefineBlock(doc, s.HMapPro_AxisPntXBlockName, "$STATION;0.00")
        DefineBlock(doc, s.HMapPro_AxisPntYBlockName, "$HOEHE;0.00")
        DefineBlock(doc, s.HMapPro_AxisPntXBlockNameINTERVAL, "$STATION;0.00")
        DefineBlock(doc, s.HMapPro_BaseBlockName, "$HOEHE;0.00")
        DefineBlock(doc, s.HMapPro_PLinePntBlockName, "$HOEHE;0.00")
        ' The section point block gets only the circle and no attributes.
        DefineBlock(doc, s.HMapPro_SectionPoint_BlockName)
    End Sub

    ''' <summary>An axis from (0,0) to (100,0) crossed by contour lines at x = 20, 50, 80 with heights 400, 405, 402.</summary>
    Private Shared Function AxisWithContours(doc As Document) As ObjectId
        DefineProfileBlocks(doc)
        ' The axis is a 2D polyline at Z 0 along y = 0.
        Dim axis As ObjectId = AddPolyline(doc, 0, 0, 100, 0)
        Dim heights As Double() = {400, 405, 402}
        Dim xs As Double() = {20, 50, 80}
        For i As Integer = 0 To 2
            ' Each contour is a level 3D line from y = -10 to 10 at Z = height, so it crosses the
            ' axis at x = 20, 50 or 80.
            SymbolLibrary.AddEntity(doc, New Line(New Point3d(xs(i), -10, heights(i)), New Point3d(xs(i), 10, heights(i))))
        Next
        Return axis
    End Function

    ''' <summary>Creates a profile through the palette's AppGlobal method; returns the model space ids added by it.</summary>
    Private Shared Function CreateProfile(doc As Document, axis As ObjectId) As List(Of ObjectId)
        Dim before As List(Of ObjectId) = TestHost.ModelSpaceIds(doc)
        ' The command gets the axis, the keyword "Schnittpunkte", "ALL", an empty answer and the
        ' point (0, 100, 0).
        TestHost.Answer(axis, "Schnittpunkte", "ALL", "", New Point3d(0, 100, 0))
        AppGlobal.createHMapProfile()
        Return TestHost.ModelSpaceIds(doc).Except(before).ToList()
    End Function

    ' ------------------------------------------------------------------ terrain model

    <Fact>
    Public Sub Dgm_AnswersNotSupported()
        Start()
        ' The id of the last error message is taken before the command, so MessagesErrOccured can
        ' check for an error raised after it.
        Dim last As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
        AppGlobal.createDgmByPoints3(False)
        Assert.True(TORTERIOMessaging.MessagesErrOccured(last))
    End Sub

    ' ------------------------------------------------------------------ profile creation

    ''' <summary>The profile line of a profile (the curve with the "HMapProf" record) and its vertices.</summary>
    Private Shared Function ProfileLine(doc As Document, ids As IEnumerable(Of ObjectId), ByRef pts As List(Of Point3d)) As ObjectId
        ' pts is replaced by a new list, not cleared, so a caller's earlier reference keeps the
        ' old points. When no profile line is found, pts is empty and ObjectId.Null comes back.
        pts = New List(Of Point3d)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In ids
                Dim c As Curve = TryCast(tr.GetObject(id, OpenMode.ForRead), Curve)
                ' Only curves are tested, and only the first one in ids that carries the record
                ' counts. Later profile lines are ignored.
                If c IsNot Nothing AndAlso c.GetXDataForApplication("HMapProf") IsNot Nothing Then
                    ' On a polyline each integer parameter is a vertex: a three-vertex line has
                    ' EndParam 2 and yields the points at 0, 1 and 2.
                    For i As Integer = 0 To CInt(c.EndParam)
                        pts.Add(c.GetPointAtParameter(i))
                    Next
                    Return id
                End If
            Next
        End Using
        Return ObjectId.Null
    End Function

    <Fact>
    Public Sub Profile_CreateFromContourIntersections_DrawsDiagram()
        Dim doc As Document = Start()
        Dim axis As ObjectId = AxisWithContours(doc)
        Dim added As List(Of ObjectId) = CreateProfile(doc, axis)
        Dim pts As List(Of Point3d) = Nothing
        Assert.False(ProfileLine(doc, added, pts).IsNull)
        ' One vertex is expected for each of the three contour crossings.
        Assert.Equal(3, pts.Count)
        ' stations 20/50/80 at heights 400/405/402: equal steps along, rises in the ratio 5 : -3
        Assert.Equal(pts(1).X - pts(0).X, pts(2).X - pts(1).X, 6)
        ' Rises of 405 - 400 = 5 and 402 - 405 = -3 give the ratio -5/3 whatever the Y scale is.
        Assert.Equal(-5.0 / 3.0, (pts(1).Y - pts(0).Y) / (pts(2).Y - pts(1).Y), 6)
        ' At least one block reference must be among the added entities.
        Assert.Contains(added, Function(id) id.ObjectClass.DxfName = "INSERT")
    End Sub

    <Fact>
    Public Sub Profile_Create_TicksFollowTheirOwnAxisSettings()
        Dim doc As Document = Start()
        Dim s As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        Dim names As New List(Of String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Only block references among the added entities are read, and they are counted by
            ' block name.
            For Each id As ObjectId In CreateProfile(doc, AxisWithContours(doc)).Where(Function(i) i.ObjectClass.DxfName = "INSERT")
                names.Add(CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Name)
            Next
        End Using
        ' X ticks every 20 m above station 20 (40, 60, 80), Y ticks every 1 m above height 400
        Assert.Equal(3, names.Where(Function(n) n = s.HMapPro_AxisTicsXBlockName).Count)
        Assert.Equal(5, names.Where(Function(n) n = s.HMapPro_AxisTicsYBlockName).Count)
    End Sub

    ' ------------------------------------------------------------------ profile stations

    <Fact>
    Public Sub Profile_SetBaseStation_StoresOffsetOnProfileLine()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' the point 35 along the axis gets station 1200: offset 1165
        TestHost.Answer(line, New Point3d(35, 0, 0), 1200.0)
        AppGlobal.setProfileBaseStationOffset()
        ' The whole model space is searched again, because the record is read from whatever
        ' profile line exists after the command.
        Dim newLine As ObjectId = ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim xd As TypedValue() = tr.GetObject(newLine, OpenMode.ForRead).GetXDataForApplication("HMapProf").AsArray()
            ' The array starts with the application name entry, so index 7 is the eighth item of
            ' the record. 1200 - 35 = 1165.
            Assert.Equal(1165.0, CDbl(xd(7).Value), 6)
        End Using
    End Sub

    <Fact>
    Public Sub Profile_SetBaseStation_ProjectedLineIsLabelledWithItsStation()
        Dim doc As Document = Start()
        Dim s As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        ' This definition is made first, so the later DefineProfileBlocks call skips this name and
        ' the label block carries a $STATION attribute.
        DefineBlock(doc, s.HMapPro_PLinePntBlockName, "$STATION;0.00")
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        TestHost.Answer(line, New Point3d(35, 0, 0), 1200.0)
        AppGlobal.setProfileBaseStationOffset()
        line = ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        ' a pipe drawn into the diagram on a projection layer, 1 below the profile line (stations 1215 to 1245)
        SymbolLibrary.AddEntity(doc, New Line(pts(1) - Vector3d.YAxis, pts(2) - Vector3d.YAxis), "HMapPro_PROJ")
        ' Only the profile line is supplied for the update.
        TestHost.Answer(line)
        AppGlobal.updateProfile()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Each label on the label layer becomes "X station". X is rounded to 6 places so that
            ' it prints the same as the vertex X on the expected side.
            Dim labels As IEnumerable(Of String) = TestHost.ModelSpaceIds(doc, "INSERT").Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), BlockReference)) _
                .Where(Function(b) b.Layer = s.HMapPro_ProfTextLayerLTG) _
                .Select(Function(b) Math.Round(b.Position.X, 6) & " " & TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefGetAttValue(tr, b.AttributeCollection, "$STATION;0.00"))
            ' With offset 1165, the vertex at station 50 is labelled 50 + 1165 = 1215 and the one
            ' at 80 is labelled 80 + 1165 = 1245.
            Assert.Equal({pts(1).X & " 1215.00", pts(2).X & " 1245.00"}, labels)
        End Using
    End Sub

    <Fact>
    Public Sub Profile_SetBaseStation_PointOffAxis_IsRefused()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' Messages of every type are counted here, because the refusal only needs to produce some
        ' message.
        Dim last As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
        ' The point (35, 5) lies 5 units off the axis y = 0.
        TestHost.Answer(line, New Point3d(35, 5, 0), 1200.0)
        AppGlobal.setProfileBaseStationOffset()
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) > last)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim xd As TypedValue() = tr.GetObject(line, OpenMode.ForRead).GetXDataForApplication("HMapProf").AsArray()
            ' The original line still holds offset 0, which also shows that a new profile stores 0
            ' at index 7.
            Assert.Equal(0.0, CDbl(xd(7).Value), 6)
        End Using
    End Sub

    <Fact>
    Public Sub Profile_MultipleStations_LabelIsCentredOnThePickedPoint()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' One point and station are followed by an empty answer.
        TestHost.Answer(line, New Point3d(35, 0, 0), 1200.0, "")
        AppGlobal.setProfileMultipleStations()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Single fails if no text or more than one text reads "1200".
            Dim txt As DBText = TestHost.ModelSpaceIds(doc, "TEXT").Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), DBText)).Single(Function(t) t.TextString = "1200")
            Dim ext As Extents3d = txt.GeometricExtents
            ' The centre of the text's bounding box is taken in XY only. Z is ignored.
            Dim centre As New Point3d((ext.MinPoint.X + ext.MaxPoint.X) / 2, (ext.MinPoint.Y + ext.MaxPoint.Y) / 2, 0)
            ' The label must be centred on the picked plan point within 1e-6, and the centre is
            ' shown on failure.
            Assert.True(centre.DistanceTo(New Point3d(35, 0, 0)) < 0.000001, centre.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub Profile_MultipleStations_TwoPoints_EachLabelDrawnOnce()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' Two point and station pairs are followed by an empty answer.
        TestHost.Answer(line, New Point3d(35, 0, 0), 1200.0, New Point3d(50, 0, 0), 1215.0, "")
        AppGlobal.setProfileMultipleStations()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim texts As List(Of String) = TestHost.ModelSpaceIds(doc, "TEXT").Select(Function(i) CType(tr.GetObject(i, OpenMode.ForRead), DBText).TextString).ToList()
            ' Exactly one text each means neither station is drawn twice.
            Assert.Equal(1, texts.Where(Function(t) t = "1200").Count)
            Assert.Equal(1, texts.Where(Function(t) t = "1215").Count)
        End Using
    End Sub

    ' ------------------------------------------------------------------ profile update / move

    <Fact>
    Public Sub Profile_Update_RedrawsWithChangedContourHeight()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' This holds the old list, because ProfileLine assigns a fresh list to pts instead of
        ' refilling this one.
        Dim before As List(Of Point3d) = pts
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "LINE")
                Dim ln As Line = tr.GetObject(id, OpenMode.ForWrite)
                ' The middle contour is found by its start point. Both ends are raised to 410 so
                ' that the contour stays level.
                If ln.StartPoint.X = 50 AndAlso ln.StartPoint.Y = -10 Then ln.StartPoint = New Point3d(50, -10, 410) : ln.EndPoint = New Point3d(50, 10, 410)
            Next
            ' Without the commit, the update would still see height 405.
            tr.Commit()
        End Using
        TestHost.Answer(line)
        AppGlobal.updateProfile()
        Assert.False(ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts).IsNull)
        Assert.Equal(3, pts.Count)
        ' 400 / 410 / 402 now: the first rise doubles against the unchanged first point
        Assert.Equal(2.0 * (before(1).Y - before(0).Y), pts(1).Y - pts(0).Y, 6)
    End Sub

    <Fact>
    Public Sub Profile_Update_LeavesLinesOutsideTheDiagramUnprojected()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' a line on a projection layer between the drawing's origin and the diagram
        SymbolLibrary.AddEntity(doc, New Line(New Point3d(30, 50, 0), New Point3d(60, 60, 0)), "HMapPro_PROJ")
        TestHost.Answer(line)
        AppGlobal.updateProfile()
        Dim s As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' No entity at all may sit on the label layer, so the line outside the diagram got no
            ' station label.
            Assert.DoesNotContain(TestHost.ModelSpaceIds(doc), Function(id) CType(tr.GetObject(id, OpenMode.ForRead), Entity).Layer = s.HMapPro_ProfTextLayerLTG)
        End Using
    End Sub

    <Fact>
    Public Sub Profile_Update_KeepsTheStoredTextScaleOfProjectedLines()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' value 45 of the "HMapProf" record (group "Add02") is the text scale of projected lines
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The record is read as an array, one value is changed with its type code kept, and
            ' the whole record is written back.
            Dim ent As Entity = tr.GetObject(line, OpenMode.ForWrite)
            Dim xd As TypedValue() = ent.GetXDataForApplication("HMapProf").AsArray()
            xd(45) = New TypedValue(xd(45).TypeCode, 0.5)
            ent.XData = New ResultBuffer(xd)
            ' The changed scale must be committed before the update reads it.
            tr.Commit()
        End Using
        TestHost.Answer(line)
        AppGlobal.updateProfile()
        ' The value is read from the redrawn profile line.
        Assert.Equal(0.5, ProfileValue(doc, ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts), 45), 6)
    End Sub

    <Fact>
    Public Sub Profile_Update_VerticalLineInTheDiagram_UpdatesWithoutError()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' a line drawn upright in the diagram on a projection layer: both of its ends lie at one station
        SymbolLibrary.AddEntity(doc, New Line(New Point3d(pts(1).X, pts(0).Y, 0), New Point3d(pts(1).X, pts(1).Y, 0)), "HMapPro_PROJ")
        ' The id of the last message is taken before the update, so only errors raised by it
        ' count.
        Dim last As Long = TORTERIOMessaging.MessagesLastID()
        TestHost.Answer(line)
        AppGlobal.updateProfile()
        Assert.False(TORTERIOMessaging.MessagesErrOccured(last))
    End Sub

    <Fact>
    Public Sub Profile_Update_AfterSaveAndReopen_RedrawsTheProfile()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        Dim before As List(Of Point3d) = pts
        ' The Guid in "N" format gives a unique file name in the temp folder.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "prof_" & Guid.NewGuid().ToString("N") & ".dwg")
        doc.Database.SaveAs(file, DwgVersion.Current)
        ' Open returns a new document whose ObjectIds differ from those of the saved one.
        doc = Application.DocumentManager.Open(file)
        ' Handles persist in the DWG, so the reopened profile line is found by the old line's
        ' handle.
        TestHost.Answer(doc.Database.GetObjectId(False, line.Handle, 0))
        AppGlobal.updateProfile()
        Assert.False(ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts).IsNull)
        ' The redrawn vertices must equal the ones drawn before saving.
        Assert.Equal(before, pts)
    End Sub

    <Fact>
    Public Sub Profile_Move_ShiftsTheDiagram()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        Dim before As List(Of Point3d) = pts
        ' Base point (0, 0, 0) and destination (30, 40, 0) give the displacement (30, 40, 0).
        TestHost.Answer(line, New Point3d(0, 0, 0), New Point3d(30, 40, 0))
        AppGlobal.moveProfile()
        ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        ' The last vertex must move by exactly that displacement.
        Assert.Equal(before(2) + New Vector3d(30, 40, 0), pts(2))
    End Sub

    ' ------------------------------------------------------------------ reassign survey points

    ''' <summary>Loads a symbol library with the height point "HP" (attributes PNR and HOEHE).</summary>
    Private Shared Sub HeightPointSymbol()
        ' The symbol "HP" is written into a new folder with its group and two attribute lines.
        SymbolLibrary.WriteSymbol(SymbolLibrary.NewFolder(), "HP", "GROUP:Punkte" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}" & vbLf & "ATT:HOEHE{V}{HOEHE}{<HOEHE|D|0.00>}", "PNR", "HOEHE")
        Assert.True(HMapSymbols.InitSymbols())
    End Sub

    ''' <summary>Inserts the height point HP at (x, y) with the height h in its HOEHE attribute.</summary>
    Private Shared Function AddHeightPoint(doc As Document, x As Double, y As Double, h As Double) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim ms As BlockTableRecord = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite)
            ' The block is inserted at Z 0 on the current layer, with scale 1 and rotation 0.
            Dim id As ObjectId = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, ms, HMapSymbols.HMapBlockInfos("TORTERIOKey_HP").BlockFullName, New Point3d(x, y, 0), doc.Database.Clayer, New Scale3d(1), 0, True)
            Dim br As BlockReference = tr.GetObject(id, OpenMode.ForWrite)
            ' The invariant culture writes the height with "." as decimal separator in every
            ' locale: 410 becomes "410".
            TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefSetAttValue(tr, br.AttributeCollection, "HOEHE", h.ToString(Globalization.CultureInfo.InvariantCulture), False, False)
            tr.Commit()
            Return id
        End Using
    End Function

    <Fact>
    Public Sub Profile_ReassignPoints_PickedBlockJoinsAndLeavesTheProfile()
        Dim doc As Document = Start()
        HeightPointSymbol()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        Dim before As List(Of Point3d) = pts
        ' The block sits 3 units off the axis at station 35, with height 410.
        Dim blk As ObjectId = AddHeightPoint(doc, 35, 3, 410)
        ' The line, the block and an empty answer end the pick.
        TestHost.Answer(line, blk, "")
        AppGlobal.reselectProfileBaseBlocks()
        line = ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        ' The block adds a fourth vertex to the three contour crossings.
        Assert.Equal(4, pts.Count)
        ' station 35 lies half way between the contours at 20 (400) and 50 (405); its height is 410
        Assert.Equal((before(0).X + before(1).X) / 2, pts(1).X, 6)
        Assert.Equal(2.0 * (before(1).Y - before(0).Y), pts(1).Y - pts(0).Y, 6)
        ' picked again, it leaves the profile
        TestHost.Answer(line, blk, "")
        AppGlobal.reselectProfileBaseBlocks()
        ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        Assert.Equal(3, pts.Count)
    End Sub

    <Fact>
    Public Sub Profile_ReassignPoints_BlockOutsideTheSymbolLibraryIsRefused()
        Dim doc As Document = Start()
        HeightPointSymbol()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' "FREMD" is a plain block made by DefineBlock, not a symbol from the library.
        DefineBlock(doc, "FREMD", "HOEHE")
        Dim blk As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            blk = TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.BlockRefInsert(tr, doc, TORTERIO.TORTERIOAcadConn.TORTERIOAcTools.getModelSpace(tr, doc.Database, OpenMode.ForWrite), "FREMD", New Point3d(35, 3, 0), doc.Database.Clayer, New Scale3d(1), 0, True)
            tr.Commit()
        End Using
        TestHost.Answer(line, blk, "")
        AppGlobal.reselectProfileBaseBlocks()
        ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        Assert.Equal(3, pts.Count)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.Null(tr.GetObject(blk, OpenMode.ForRead).XData)
        End Using
    End Sub

    <Fact>
    Public Sub Profile_ManualPoints_AddedAndRemovedByHand()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' on a profile whose stations start at 1200 (offset 1165)
        TestHost.Answer(line, New Point3d(35, 0, 0), 1200.0)
        AppGlobal.setProfileBaseStationOffset()
        line = ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        ' two points picked in the diagram, then the first one picked again to remove it
        Dim a As New Point3d((pts(0).X + pts(1).X) / 2, pts(1).Y + 1, 0)
        Dim b As New Point3d((pts(1).X + pts(2).X) / 2, pts(1).Y + 1, 0)
        ' Point a, point b, "Entfernen", a again, and an empty answer.
        TestHost.Answer(line, a, b, "Entfernen", a, "")
        AppGlobal.addManualProfilePoints()
        ProfileLine(doc, TestHost.ModelSpaceIds(doc), pts)
        ' Three vertices, plus two picked, minus one removed, give 4.
        Assert.Equal(4, pts.Count)
        ' Point b lies between the second and third original vertices, so it is expected as the
        ' third vertex, at index 2.
        Assert.Equal(b.X, pts(2).X, 6)
        Assert.Equal(b.Y, pts(2).Y, 6)
    End Sub

    ' ------------------------------------------------------------------ profile style / freeze

    ''' <summary>The model space entities that carry the profile record "HMapProf" (the profile lines).</summary>
    Private Shared Function ProfileLines(doc As Document) As List(Of ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Unlike ProfileLine, every object type is tested, not only curves. ToList runs the
            ' query before the transaction is disposed.
            Return TestHost.ModelSpaceIds(doc).Where(Function(id) tr.GetObject(id, OpenMode.ForRead).GetXDataForApplication("HMapProf") IsNot Nothing).ToList()
        End Using
    End Function

    ''' <summary>Value i of the "HMapProf" record of a profile line (8 = X scale, 9 = Y scale).</summary>
    Private Shared Function ProfileValue(doc As Document, line As ObjectId, i As Integer) As Double
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' This throws if the entity has no "HMapProf" record or if index i is past its end.
            Return CDbl(tr.GetObject(line, OpenMode.ForRead).GetXDataForApplication("HMapProf").AsArray()(i).Value)
        End Using
    End Function

    <Fact>
    Public Sub Profile_TransferStyle_TargetTakesTheSourceScale()
        Dim doc As Document = Start()
        Dim s As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default
        Dim scaleY As Double = s.HMapPro_DiagScaleY
        Dim source As ObjectId
        ' Try/Finally puts the shared Y scale back even if creating the profile fails, so later
        ' tests see the default.
        Try
            s.HMapPro_DiagScaleY = scaleY * 2
            Dim pts As List(Of Point3d) = Nothing
            ' The source profile is drawn with twice the default Y scale.
            source = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        Finally
            s.HMapPro_DiagScaleY = scaleY
        End Try
        ' a second axis over the same contours, drawn with the default style further up
        Dim axis2 As ObjectId = AddPolyline(doc, 0, 5, 100, 5)
        TestHost.Answer(axis2, "Schnittpunkte", "ALL", "", New Point3d(0, 300, 0))
        AppGlobal.createHMapProfile()
        ' First throws if there is no profile line other than the source.
        Dim target As ObjectId = ProfileLines(doc).First(Function(id) id <> source)
        ' Before the transfer, the target holds the default Y scale at index 9.
        Assert.Equal(scaleY, ProfileValue(doc, target, 9), 6)
        ' The source, the target and an empty answer end the selection.
        TestHost.Answer(source, target, "")
        AppGlobal.transferProfileStyle()
        Dim lines As List(Of ObjectId) = ProfileLines(doc)
        ' The transfer must neither add nor remove profile lines.
        Assert.Equal(2, lines.Count)
        For Each id As ObjectId In lines
            ' Both lines must carry the doubled Y scale.
            Assert.Equal(scaleY * 2, ProfileValue(doc, id, 9), 6)
        Next
    End Sub

    ''' <summary>Starts a timer that works the next modal dialogs (forms, message boxes, file dialogs), each once it shows.</summary>
    Friend Shared Function OnModal(work As Action(Of System.Windows.Forms.Form), Optional count As Integer = 1) As System.Windows.Forms.Timer
        ' A WinForms timer ticks on the UI thread. A modal dialog keeps pumping messages, so ticks
        ' still arrive while the command waits in ShowDialog.
        Dim t As New System.Windows.Forms.Timer() With {.Interval = 100}
        ' HashSet.Add returns False for a form seen before, so each dialog is worked at most once.
        Dim done As New HashSet(Of System.Windows.Forms.Form)
        AddHandler t.Tick, Sub()
                               For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                   If f.Visible AndAlso f.Modal AndAlso done.Add(f) Then
                                       ' The timer stops before the count-th form is worked, so no
                                       ' further tick can reach a later dialog.
                                       If done.Count = count Then t.Stop()
                                       work(f)
                                       ' Only one form is worked per tick.
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
        ' Callers dispose the returned timer in a Using block, which stops it after the command
        ' returns.
        Return t
    End Function

    ''' <summary>Types a file name into an open or save file dialog and accepts it.</summary>
    Friend Shared Sub FileDialogAccept(f As System.Windows.Forms.Form, fileName As String)
        ' The exact-type check skips ComboBox subclasses. The editable DropDown box is taken as
        ' the file-name field, and First throws if none exists.
        Dim box As System.Windows.Forms.Control = f.Controls.OfType(Of System.Windows.Forms.ComboBox).First(Function(c) c.GetType() Is GetType(System.Windows.Forms.ComboBox) AndAlso c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown)
        box.Text = fileName
        ' AcceptButton must be set on the dialog, or this call fails with a
        ' NullReferenceException.
        f.AcceptButton.PerformClick()
    End Sub

    <Fact>
    Public Sub Profile_Freeze_Yes_DetachesTheProfile()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        TestHost.Answer(line, "")
        ' Setting DialogResult on a modal form closes it with that answer.
        Using t As System.Windows.Forms.Timer = OnModal(Sub(f) f.DialogResult = System.Windows.Forms.DialogResult.Yes)
            AppGlobal.disableProfile()
        End Using
        Assert.Empty(ProfileLines(doc))
        Assert.Contains(line, TestHost.ModelSpaceIds(doc))
    End Sub

    <Fact>
    Public Sub Profile_Freeze_No_KeepsTheProfile()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        TestHost.Answer(line, "")
        Using t As System.Windows.Forms.Timer = OnModal(Sub(f) f.DialogResult = System.Windows.Forms.DialogResult.No)
            AppGlobal.disableProfile()
        End Using
        ' After "No" the original line is still the only profile line.
        Assert.Equal({line}, ProfileLines(doc))
    End Sub

    ' ------------------------------------------------------------------ profile export to ASCII

    <Fact>
    Public Sub Profile_ExportToAscii_WritesStationsAndHeights()
        Dim doc As Document = Start()
        Dim pts As List(Of Point3d) = Nothing
        Dim line As ObjectId = ProfileLine(doc, CreateProfile(doc, AxisWithContours(doc)), pts)
        ' A fresh directory with a fixed file name makes the proposed export path predictable.
        Dim dwg As String = IO.Path.Combine(IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "prof_" & Guid.NewGuid().ToString("N"))).FullName, "plan.dwg")
        doc.Database.SaveAs(dwg, DwgVersion.Current)
        TestHost.Answer(line, "")
        ' the save dialog proposes the drawing's name with .txt: a timer accepts it
        Using t As System.Windows.Forms.Timer = OnModal(Sub(f) f.AcceptButton.PerformClick())
            AppGlobal.exportProfileToAscii()
        End Using
        ' The export is expected next to the drawing, as plan.txt.
        Dim txt As String = IO.Path.ChangeExtension(dwg, "txt")
        Assert.True(IO.File.Exists(txt))
        ' Only lines containing ";" are kept. Skip(1) drops the first of these before the
        ' station;height rows are compared.
        Dim rows As String() = IO.File.ReadAllLines(txt).Where(Function(l) l.Contains(";")).ToArray()
        ' With offset 0, stations equal axis distances 20, 50 and 80, written with three decimals
        ' beside their heights.
        Assert.Equal({"20.000;400.000", "50.000;405.000", "80.000;402.000"}, rows.Skip(1))
    End Sub

End Class
