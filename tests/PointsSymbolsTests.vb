' Survey point symbols: inserting a symbol (palette drag), reloading and listing the symbol library,
' CAD points to symbols, draw order, readable texts, block rotation and DKM symbol scaling (DKM attributes shown: StartupTests' relay test).
' Each test builds a small symbol library of its own in a temporary folder (symbol drawings in the
' stand-in's drawing format, with the .cfg files that HMapSymbols reads).
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports TORTERIO.HMap

''' <summary>
''' Tests how survey point symbols are loaded from a symbol folder and then placed or changed in a
''' drawing: palette drag insertion, library reload and listing, preferred and skipped folders,
''' point numbering, draw order, readable texts, block rotation, plan scaling and converting CAD
''' points. NewSymbolLibrary writes the HP point symbol and the BAUM symbol, and SymbolDrawing
''' reloads the library after that so HMapSymbols and the palette combos know both. Most tests then
''' insert through InsertSymbol, which takes the same path as a palette drop, run one command and
''' read the result back. Settings and AppGlobal values are shared by every test, and several tests
''' restore what they change.
''' </summary>
Public Class PointsSymbolsTests

    ''' <summary>
    ''' Shared settings object. Changes made here remain in place for the tests that run afterwards.
    ''' </summary>
    Private Shared ReadOnly Settings As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default

    ''' <summary>A symbol library with a height point (PNR, HOEHE, KGNR) and a plain tree symbol; returns its folder.</summary>
    Private Shared Function NewSymbolLibrary() As String
        Dim dir As String = SymbolLibrary.NewFolder()
        ' HP is the only symbol with PNR, HOEHE and KGNR attributes. The tests expect it alone in
        ' BlockNames_PNR.
        SymbolLibrary.WriteSymbol(dir, "HP", "GROUP:Punkte" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}" & vbLf & "ATT:HOEHE{V}{HOEHE}{<HOEHE|D|0.00>}" & vbLf & "ATT:KGNR{V}{KGNR}{<KGNR>}", "PNR", "HOEHE", "KGNR")
        ' The WIPEOUT line is what puts BAUM into BlockNames_WIPEOUT and makes it subject to the
        ' draw-order command.
        SymbolLibrary.WriteSymbol(dir, "BAUM", "GROUP:Vegetation" & vbLf & "WIPEOUT:1")
        Return dir
    End Function

    ''' <summary>A fresh drawing with the palette, the document handler and the symbols loaded by HMapReinitSymbols.</summary>
    Private Shared Function SymbolDrawing() As Document
        Dim doc As Document = TestHost.NewDrawing()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        ' The document handler is global and is created only on the first call.
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Bricscad.ApplicationServices.Application.DocumentManager)
        ' The returned folder is not needed here. HMapReinitSymbols on the next line loads the
        ' library, including the palette groups.
        NewSymbolLibrary()
        HMapLoad.HMapCommands.HMapReinitSymbols()
        Return doc
    End Function

    ''' <summary>The attribute values of a block reference by tag.</summary>
    Private Shared Function Atts(doc As Document, id As ObjectId) As Dictionary(Of String, String)
        ' Keyed by tag. A repeated tag keeps the last value, and looking up a tag that is absent
        ' throws KeyNotFoundException.
        Dim d As New Dictionary(Of String, String)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
            For Each aid As ObjectId In br.AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                d(ar.Tag) = ar.TextString
            Next
        End Using
        Return d
    End Function

    <Fact>
    Public Sub PaletteDrag_InsertsPointSymbolWithNextNumber()
        Dim doc As Document = SymbolDrawing()
        Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
        Dim layerId As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' A fresh layer made current before the drag, so the assertions can show the insert
            ' lands on the current layer.
            Dim lt As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite)
            Dim ltr As New LayerTableRecord With {.Name = "VERM"}
            layerId = lt.Add(ltr)
            tr.AddNewlyCreatedDBObject(ltr, True)
            tr.Commit()
        End Using
        doc.Database.Clayer = layerId
        Settings.AppForm_Point_VorgabePNR = "A09"
        ' With plan scale 500 the expected block scale is 0.5, so the scale is divided by 1000.
        ' The DKM test later checks 250 against 0.25.
        AppGlobal.HMapDWGMassstab = 500
        ' Clearing the group first makes the next assignment a real change of selection, so the
        ' combo's change handling runs even when Punkte was already selected.
        ui.COMB_AcadBlockCodeGroups.SelectedIndex = -1
        ui.COMB_AcadBlockCodeGroups.SelectedItem = "Punkte"
        ui.COMB_AcadBlockCodes.SelectedItem = "HP"
        ' The drop point is queued before the mouse move, because the drag asks for it while it
        ' runs.
        TestHost.Answer(New Point3d(100, 200, 0))
        ' Calls the protected OnMouseMove on the thumbnail with the left button down, which starts
        ' the palette drag.
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ui.PIC_DWGThumbNail_FileName, {New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0)})

        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Assert.Single(ids)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(ids(0), OpenMode.ForRead)
            Assert.Equal("HP", br.Name)
            Assert.Equal(layerId, br.LayerId)
            Assert.Equal(0.5, br.ScaleFactors.X, 6)
            ' Only a distance under 2 is required, not an exact match with the answered point.
            Assert.True(br.Position.DistanceTo(New Point3d(100, 200, 0)) < 2)
        End Using
        Assert.Equal("A09", Atts(doc, ids(0))("PNR"))
        ' The A09 preset was used for this insert, and the counter moved on to A10.
        Assert.Equal("A10", Settings.AppForm_Point_VorgabePNR)
        ' The current layer is unchanged after the insert.
        Assert.Equal(layerId, doc.Database.Clayer)
    End Sub

    ''' <summary>Inserts a library symbol the way the drop does (no drop point prompt) at pt.</summary>
    Private Shared Function InsertSymbol(doc As Document, name As String, pt As Point3d) As ObjectId
        ' True and the explicit point make the insert run without a drop-point prompt.
        AppGlobal.AcadInsertSimulate(HMapSymbols.getPointDef(name).BlockFullName, True, pt)
        ' Assumes ModelSpaceIds lists the newest insert last.
        Return TestHost.ModelSpaceIds(doc, "INSERT").Last()
    End Function

    <Fact>
    Public Sub InsertSimulate_ZBecomesHeight_AndPresetKeepsKgNr()
        Dim doc As Document = SymbolDrawing()
        ' Zto0 on: the block is placed at Z 0 and the given Z 7.25 is expected to end up in HOEHE.
        Settings.AppForm_Point_Zto0 = True
        Settings.AppForm_Point_KGNrUsed = True
        ' With KGNrUsed on, "7@K1" splits into PNR 7 and KGNR K1.
        Settings.AppForm_Point_VorgabePNR = "7@K1"
        Dim id As ObjectId = InsertSymbol(doc, "HP", New Point3d(30, 40, 7.25))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.Equal(0.0, CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Position.Z, 6)
        End Using
        Dim a As Dictionary(Of String, String) = Atts(doc, id)
        Assert.Equal(7.25, Val(a("HOEHE")), 6)
        Assert.Equal("7", a("PNR"))
        Assert.Equal("K1", a("KGNR"))
        ' Only the number part advances, and "@K1" is kept.
        Assert.Equal("8@K1", Settings.AppForm_Point_VorgabePNR)
        ' Clears the preset and the KGNr flag so tests that run later do not inherit them.
        Settings.AppForm_Point_VorgabePNR = ""
        Settings.AppForm_Point_KGNrUsed = False
    End Sub

    <Fact>
    Public Sub ReinitSymbols_FillsTheGroupCombo_AndReportsAnEmptyFolder()
        SymbolDrawing()
        Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
        Assert.Contains("Punkte", ui.COMB_AcadBlockCodeGroups.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        Assert.Contains("Vegetation", ui.COMB_AcadBlockCodeGroups.Items.Cast(Of Object).Select(Function(o) o.ToString()))
        ' Block name lists are comma-separated with a comma at each end. Only HP is a PNR symbol
        ' and only BAUM a wipeout symbol.
        Assert.Equal(",HP,", HMapSymbols.BlockNames_PNR)
        Assert.Equal(",BAUM,", HMapSymbols.BlockNames_WIPEOUT)

        ' Points the symbol folder to a new, empty temporary folder with a unique name.
        Settings.HMapSymbolDir = IO.Path.Combine(IO.Path.GetTempPath(), "pts1_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Settings.HMapSymbolDir)
        Dim before As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID()
        HMapLoad.HMapCommands.HMapReinitSymbols()
        ' Reloading from an empty folder must log an error after the saved message ID.
        Assert.True(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(before))
        ' With no symbols loaded, the list is only the single comma.
        Assert.Equal(",", HMapSymbols.BlockNames_ALL)
    End Sub

    <Fact>
    Public Sub InitSymbols_PreferredFolderHidesStandardSymbol_AndDontUseIsSkipped()
        TestHost.NewDrawing()
        Dim dir As String = NewSymbolLibrary()
        ' The preferred folder lies under the apps path and is referenced below through the
        ' placeholder.
        Dim pref As String = IO.Path.Combine(Settings.TORTERIOAcadAppsPath, "PREF")
        IO.Directory.CreateDirectory(IO.Path.Combine(pref, "DONTUSE"))
        ' A second BAUM in the preferred folder, in a different group than the standard one.
        SymbolLibrary.WriteSymbol(pref, "BAUM", "GROUP:Eigene")
        ' A symbol placed in the DONTUSE subfolder, which must not be loaded.
        SymbolLibrary.WriteSymbol(IO.Path.Combine(pref, "DONTUSE"), "ALT", "GROUP:Alt")
        Settings.HMapSymbolDirPreferred = "<TORTERIOAcadAppsPath>\Pref"
        Assert.True(HMapSymbols.InitSymbols())
        ' The group shows that BAUM was taken from the preferred folder and hid the standard one.
        Assert.Equal("Eigene", HMapSymbols.getPointDef("BAUM").GroupName)
        Assert.True(HMapSymbols.torteRioMapKnownBlock("HP", True, True))
        Assert.False(HMapSymbols.torteRioMapKnownBlock("ALT"))
        ' This check on BAUM fails once the preferred BAUM, whose cfg has only a group line,
        ' replaces the standard one.
        Assert.False(HMapSymbols.torteRioMapKnownBlock("BAUM", True))
    End Sub

    <Fact>
    Public Sub InitSymbols_ACfgThatCannotBeRead_IsReportedAndSkipped_TheOthersLoad()
        TestHost.NewDrawing()
        Dim dir As String = NewSymbolLibrary()
        ' the same attribute twice
        SymbolLibrary.WriteSymbol(dir, "STEIN", "GROUP:Steine" & vbLf & "ATT:NR{V}{NR}{<NR>}" & vbLf & "ATT:NR{V}{NR}{<NR>}", "NR")
        ' Stores the last error ID so that only errors raised by this load are counted.
        Dim lastErr As Long = TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes.Err)
        ' One unreadable cfg does not make the whole load fail.
        Assert.True(HMapSymbols.InitSymbols())
        Assert.True(TORTERIO.TORTERIOTools.TORTERIOMessaging.MessagesErrOccured(lastErr))
        Assert.False(HMapSymbols.torteRioMapKnownBlock("STEIN"))
        ' HP and BAUM still load next to the rejected STEIN.
        Assert.Equal(",HP,", HMapSymbols.BlockNames_PNR)
        Assert.Equal(",BAUM,", HMapSymbols.BlockNames_WIPEOUT)
    End Sub

    <Fact>
    Public Sub PointAlongCurve_InsertsASymbolFromAGroupSubfolder()
        Dim doc As Document = SymbolDrawing()
        ' A group subfolder under Symbols\HMap in the apps path, filled after the library was
        ' already loaded.
        Dim group As String = IO.Path.Combine(Settings.TORTERIOAcadAppsPath, "Symbols", "HMap", "Vegetation")
        IO.Directory.CreateDirectory(group)
        SymbolLibrary.WriteSymbol(group, "STRAUCH", "GROUP:Vegetation")
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(10, 0), 0, 0, 0)
        ' Answers the symbol name, the selection holding the 10-unit polyline, and an empty reply
        ' that ends it.
        TestHost.Answer("STRAUCH", New ObjectId() {SymbolLibrary.AddEntity(doc, pl)}, "")
        HMapLoad.HMapCommands.HMapPointAlongCurve()
        ' Two inserts are expected along this line. The STRAUCH symbol had to be found in the
        ' subfolder.
        Assert.Equal(2, TestHost.ModelSpaceIds(doc, "INSERT").Count)
    End Sub

    <Fact>
    Public Sub NextPointNumber_CountsTheNumericTail()
        Settings.HMapAG_BlockInsert_PnrCount = True
        ' The numeric tail is counted up and can grow wider: A09 becomes A10.
        Assert.Equal("A10", HMapSymbols.getNextPNr("A09"))
        ' A number without digits gets 1 appended.
        Assert.Equal("B1", HMapSymbols.getNextPNr("B"))
        Settings.HMapAG_BlockInsert_PnrCount = False
        ' With counting off the number comes back unchanged, and the flag is set back on for the
        ' tests that follow.
        Assert.Equal("A09", HMapSymbols.getNextPNr("A09"))
        Settings.HMapAG_BlockInsert_PnrCount = True
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_ListsTheFilteredGroupWithNames()
        Dim doc As Document = SymbolDrawing()
        ' Limits the listing to the Punkte group, so only HP is placed.
        TestHost.Answer("Punkte")
        HMapLoad.HMapCommands.HMapInsertAllBlocks()
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Assert.Single(ids)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.Equal("HP", CType(tr.GetObject(ids(0), OpenMode.ForRead), BlockReference).Name)
            Dim txt As DBText = tr.GetObject(TestHost.ModelSpaceIds(doc, "TEXT").Single(), OpenMode.ForRead)
            ' The label is the block name, six dots and the group name, with two blanks on each
            ' side of the dots.
            Assert.Equal("HP  ......  Punkte", txt.TextString)
        End Using
    End Sub

    <Fact>
    Public Sub InsertAllBlocks_OnTheShippedInstallRoot_PlacesEverySymbolWithItsName()
        Dim doc As Document = SymbolDrawing()
        Dim old As String = Settings.TORTERIOAcadAppsPath
        ' Points the apps path to the installation root for this test. It is restored in the
        ' Finally block.
        Settings.TORTERIOAcadAppsPath = SymbolLibrary.ShippedInstallRoot() & "\"
        Dim out As New IO.StringWriter()
        Dim oldOut As IO.TextWriter = Bricscad.EditorInput.Editor.Output
        ' Captures the command-line output so the listing's error text can be searched. The old
        ' writer is put back in the Finally block.
        Bricscad.EditorInput.Editor.Output = out
        Try
            CommandLine.Execute(doc, "HMapReinitSymbols")
            ' The answer is queued before the command starts, and "*" asks for every group.
            TestHost.Answer("*")
            CommandLine.Execute(doc, "HMapInsertAllBlocks")
        Finally
            Bricscad.EditorInput.Editor.Output = oldOut
            Settings.TORTERIOAcadAppsPath = old
        End Try
        Assert.DoesNotContain("Fehler bei Block", out.ToString())
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim labels As List(Of String) = TestHost.ModelSpaceIds(doc, "TEXT").Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), DBText).TextString).ToList()
            ' One label per loaded symbol shows that every symbol in the library was placed.
            Assert.Equal(HMapSymbols.HMapBlockInfos.Count, labels.Count)
            Assert.Contains("TS2  ......  DKM", labels)
            Assert.Contains("TS4  ......  DKM", labels)
        End Using
    End Sub

    <Fact>
    Public Sub DrawOrder_BringsWipeoutSymbolsToTheTop()
        Dim doc As Document = SymbolDrawing()
        ' The wipeout symbol is added before the line, so without the command the line would come
        ' later in draw order.
        Dim tree As ObjectId = InsertSymbol(doc, "BAUM", New Point3d(5, 5, 0))
        Dim line As ObjectId = SymbolLibrary.AddEntity(doc, New Line(New Point3d(0, 5, 0), New Point3d(10, 5, 0)))
        AppGlobal.setHMapSymbDrawOrder()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForRead)
            Dim dot As DrawOrderTable = tr.GetObject(ms.DrawOrderTableId, OpenMode.ForRead)
            ' The full draw order comes from a non-public method reached by reflection, so a
            ' rename there breaks only this test.
            Dim order As List(Of ObjectId) = dot.GetType().GetMethod("FullOrder", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dot, Nothing)
            ' After the command the symbol comes later than the line, so it is drawn on top of it.
            Assert.True(order.IndexOf(tree) > order.IndexOf(line))
        End Using
    End Sub

    <Fact>
    Public Sub TextLesbar_TurnsUpsideDownTexts()
        Dim doc As Document = SymbolDrawing()
        Dim down As ObjectId = SymbolLibrary.AddEntity(doc, New DBText With {.TextString = "unten", .Position = New Point3d(0, 0, 0), .Height = 1, .Rotation = Math.PI})
        Dim up As ObjectId = SymbolLibrary.AddEntity(doc, New DBText With {.TextString = "oben", .Position = New Point3d(0, 5, 0), .Height = 1, .Rotation = 0.3})
        HMapLoad.HMapCommands.HMapTextLesbar()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Comparing sine and cosine accepts both 0 and 2π for the turned text. A text rotated
            ' by π must end up upright.
            Assert.Equal(0.0, Math.Sin(CType(tr.GetObject(down, OpenMode.ForRead), DBText).Rotation), 6)
            Assert.Equal(1.0, Math.Cos(CType(tr.GetObject(down, OpenMode.ForRead), DBText).Rotation), 6)
            ' A rotation of 0.3 is already readable and must not change.
            Assert.Equal(0.3, CType(tr.GetObject(up, OpenMode.ForRead), DBText).Rotation, 6)
        End Using
    End Sub

    <Fact>
    Public Sub BlockRotation_FollowsUcsWcsAndTheConfiguredType()
        Dim doc As Document = SymbolDrawing()
        ' The first line starts with an apostrophe, which marks it as a comment. The entry gives
        ' BAUM type 3 and angle 90.
        IO.File.WriteAllText(IO.Path.Combine(Settings.TORTERIOAcadAppsPath, "rot.cfg"), "' Block;Typ;Winkel" & vbCrLf & "BAUM;3;90" & vbCrLf)
        Settings.HMapConfigFile_SymbViewRotate = "<TORTERIOAcadAppsPath>\rot.cfg"
        Dim tree As ObjectId = InsertSymbol(doc, "BAUM", New Point3d(5, 5, 0))
        Dim hp As ObjectId = InsertSymbol(doc, "HP", New Point3d(8, 5, 0))
        ' The UCS is rotated 30 degrees about Z, so blocks that follow the UCS are expected to get
        ' π/6.
        doc.Editor.CurrentUserCoordinateSystem = Matrix3d.Rotation(Math.PI / 6, Vector3d.ZAxis, Point3d.Origin)
        HMapLoad.HMapCommands.HMapBlRotToUCS()
        ' Each read opens its own read-only transaction, so it sees the state committed by the
        ' last command.
        Dim rot = Function(id As ObjectId)
                      Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
                          Return CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).Rotation
                      End Using
                  End Function
        Assert.Equal(Math.PI / 6, rot(hp), 6)
        ' BAUM, with its cfg entry, keeps 0 under the UCS command, while HP follows the UCS.
        Assert.Equal(0.0, rot(tree), 6)
        HMapLoad.HMapCommands.HMapBlRotToWCS()
        Assert.Equal(0.0, rot(hp), 6)
        ' Under the WCS command HP returns to 0 and BAUM takes its configured 90 degrees (π/2).
        Assert.Equal(Math.PI / 2, rot(tree), 6)
    End Sub

    <Fact>
    Public Sub AutoRotateLocalBlock_FollowsTheLineAtTheInsertionPoint()
        Dim doc As Document = SymbolDrawing()
        IO.File.WriteAllText(IO.Path.Combine(Settings.TORTERIOAcadAppsPath, "autorot.cfg"), "BAUM;3;0" & vbCrLf)
        Dim old As String = Settings.HMapConfigFile_AutoRotate
        Settings.HMapConfigFile_AutoRotate = "<TORTERIOAcadAppsPath>\autorot.cfg"
        ' The library is reloaded while the auto-rotate file is set, then the setting is restored.
        ' The reload is expected to keep the loaded rotation data.
        HMapLoad.HMapCommands.HMapReinitSymbols()
        Settings.HMapConfigFile_AutoRotate = old
        ' a diagonal line far off (its extents hold the point) and a line through the point at 30 degrees
        SymbolLibrary.AddEntity(doc, New Line(New Point3d(0, 0, 0), New Point3d(100, 100, 0)))
        SymbolLibrary.AddEntity(doc, New Line(New Point3d(80, 20, 0), New Point3d(80 + Math.Sqrt(3), 21, 0)))
        ' The line through the point runs in direction (√3, 1), and atan2(1, √3) = π/6. The
        ' 45-degree diagonal must not be used.
        Dim tree As ObjectId = InsertSymbol(doc, "BAUM", New Point3d(80, 20, 0))
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.Equal(Math.PI / 6, CType(tr.GetObject(tree, OpenMode.ForRead), BlockReference).Rotation, 6)
        End Using
    End Sub

    <Fact>
    Public Sub DkmSymbScaleable_ScalesSymbolsToThePlanScale()
        Dim doc As Document = SymbolDrawing()
        ' The symbol is inserted at plan scale 1000 and then rescaled to 250, which must give the
        ' factor 0.25.
        AppGlobal.HMapDWGMassstab = 1000
        Dim tree As ObjectId = InsertSymbol(doc, "BAUM", New Point3d(5, 5, 0))
        AppGlobal.HMapDWGMassstab = 250
        HMapLoad.HMapCommands.HMap_DkmSymbScaleable()
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.Equal(0.25, CType(tr.GetObject(tree, OpenMode.ForRead), BlockReference).ScaleFactors.X, 6)
        End Using
    End Sub

    <Fact>
    Public Sub CadPoints_BecomeDefaultSymbolsWithTheirHeight()
        Dim doc As Document = SymbolDrawing()
        SymbolLibrary.AddEntity(doc, New DBPoint(New Point3d(1, 2, 3.5)))
        SymbolLibrary.AddEntity(doc, New DBPoint(New Point3d(4, 5, 6)))
        ' Points without a number are imported as HP because the no-PNR switch is on.
        Settings.AppForm_AsciiInOut_DefaultSymbolName = "HP"
        Settings.HMapAsciiInOut_ImportIncludeNoPNR = True
        Dim ui As UC_HMapAsciiInOut = HMapLoad.HMapAsciiInOut
        ui.COMB_LayerSourceToUseForImport.SelectedIndex = 0
        ' Answers the selection with ALL and ends it with an empty reply.
        TestHost.Answer("ALL", "")
        AppGlobal.AcadPointToHMapSymbol()
        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Assert.Equal(2, ids.Count)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(ids(0), OpenMode.ForRead)
            Assert.Equal("HP", br.Name)
            ' The first insert is expected at the first CAD point (X 1), and its Z of 3.5 is
            ' expected in HOEHE.
            Assert.Equal(1.0, br.Position.X, 6)
        End Using
        Assert.Equal(3.5, Val(Atts(doc, ids(0))("HOEHE")), 6)
    End Sub

End Class
