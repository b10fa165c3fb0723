' The start: loading through the host (licence check), HMapLoad/HMapUnLoad/HMapUnDock, the
' HMapCommand relay of the palette buttons, the LISP event switches, the document events that keep
' HMap objects in step, symbols along curves, HMapUpdateAllBlocks and the VALIS tab.
Imports System.IO
Imports Bricscad.ApplicationServices
Imports Bricscad.Windows
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools
Imports HSettings = TORTERIO.HMap.My.MySettings

''' <summary>
''' Every fact works on the shared plug-in state (settings, AppGlobal, the palette field), so tests
''' that unload or change settings put that state back before they end.
''' </summary>
Public Class StartupTests

    ' ------------------------------------------------------------ helpers

    Private Shared ReadOnly Property S As HSettings
        Get
            ' Every use of S reaches the one shared settings object, so a value written through S
            ' is what the plug-in reads; S(n) addresses a setting by its property name.
            Return HSettings.Default
        End Get
    End Property

    ''' <summary>A fresh drawing with the palette shown by the HMapLoad command.</summary>
    Private Shared Function Loaded() As Document
        Dim doc As Document = TestHost.NewDrawing()
        ' HMapLoad runs on this document, so the document handler it creates is bound to it; the
        ' first HMapLoad test checks this with Assert.Same.
        CommandLine.Execute(doc, "HMapLoad")
        Return doc
    End Function

    Private Shared Function Palette() As PaletteSet
        ' The palette set is held only in a private shared field of HMapLoad, read here by
        ' reflection; after HMapUnLoad or a quit the field is Nothing, which some tests assert.
        Return TestHost.SharedField(GetType(HMapLoad), "pHMapPaletteSet")
    End Function

    ''' <summary>Clicks a button of a palette tab as the user does (raises its Click event).</summary>
    Private Shared Sub Click(btn As Windows.Forms.Control)
        ' OnClick is protected, so it is found with NonPublic Or Instance; calling it raises Click
        ' on any control type, with no visible window or message loop needed.
        GetType(Windows.Forms.Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(btn, {EventArgs.Empty})
    End Sub

    ''' <summary>Runs the host program on the built plug-in with these input lines; its output.</summary>
    Private Shared Function RunHost(ParamArray lines As String()) As String
        ' Two folders above the folder of the test assembly: for tests built to bin\Tests\Debug
        ' this gives bin, beside which the host and the plug-in have their own Debug folders.
        Dim bin As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(StartupTests).Assembly.Location), "..", ".."))
        ' Both paths are quoted so spaces in them survive; input and output redirection require
        ' UseShellExecute = False.
        Dim psi As New ProcessStartInfo("mono", $"""{Path.Combine(bin, "BricsCADHost", "Debug", "BricsCADHost.exe")}"" ""{Path.Combine(bin, "TORTERIOHMap", "Debug", "TORTERIOHMap.dll")}""") With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            ' The trailing LF ends the last line as well, and closing the input gives the host end
            ' of input, so it does not wait for more commands.
            p.StandardInput.Write(String.Join(vbLf, lines) & vbLf)
            p.StandardInput.Close()
            ' The output is read to its end before waiting, so a host that fills the output pipe
            ' cannot block while the test waits for it to exit.
            Dim out As String = p.StandardOutput.ReadToEnd()
            ' The host gets 60000 ms to exit; a hang fails the test instead of stalling the run.
            Assert.True(p.WaitForExit(60000))
            Return out
        End Using
    End Function

    ' ------------------------------------------------------------ start through the host

    <Fact>
    Public Sub HostStart_LicenceRefused_LoadFailsAndHMapLoadDoesNothing()
        ' QUIT is the last line so the host exits after trying both plug-in commands.
        Dim out As String = RunHost("HMapLoad", "HMapCommand", "QUIT")
        Assert.Contains("Fehler bei Registrierung der HMap-Lizenz", out)
        Assert.Contains("Failed to load TORTERIOHMap.dll: Initialize threw Exception: Fehler bei Registrierung der HMap-Lizenz", out)
        ' a plug-in whose load failed offers no commands: HMapLoad and HMapCommand are unknown, no palette
        Dim after As String = out.Substring(out.IndexOf("Command: HMapLoad"))
        Assert.Contains("Unknown command ""HMapLoad"".", after)
        Assert.Contains("Unknown command ""HMapCommand"".", after)
        Assert.DoesNotContain("loaded", after)
        Assert.DoesNotContain("error", after)
        Assert.DoesNotContain("UserInterface", after)
    End Sub

    ' ------------------------------------------------------------ HMapLoad / HMapUnDock / HMapUnLoad

    <Fact>
    Public Sub HMapLoad_ShowsPaletteAndAttachesHandler_UnDockAndUnLoad()
        Dim doc As Document = Loaded()
        Dim ps As PaletteSet = Palette()
        Assert.True(ps.Visible)
        Assert.NotNull(AppGlobal.AcadDocHandler)
        Assert.Same(doc, AcadDocHandler.AcadDoc)

        ' The palette is docked first so that HMapUnDock has a dock side to change.
        ps.Dock = DockSides.Left
        CommandLine.Execute(doc, "HMapUnDock")
        Assert.Equal(DockSides.None, ps.Dock)

        ' Unloading must dispose the palette, clear the shared field and drop the document
        ' handler; all three are asserted.
        CommandLine.Execute(doc, "HMapUnLoad")
        Assert.True(ps.IsDisposed)
        Assert.Null(Palette())
        Assert.Null(AppGlobal.AcadDocHandler)
        ' The connection is set up again after the unload for the tests that follow in the same
        ' process.
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
    End Sub

    <Fact>
    Public Sub BeginQuit_SavesTheSettings()
        ' The returned document is not needed; only the load with its quit handling matters.
        Loaded()
        S.AppForm_Point_VorgabePNR = "Q17"
        Application.Quit()
        ' The in-memory value is overwritten after the quit, so Reload can bring back "Q17" only
        ' if the quit saved the settings.
        S.AppForm_Point_VorgabePNR = "unsaved"
        S.Reload()
        Assert.Equal("Q17", S.AppForm_Point_VorgabePNR)
        ' The quit also unloads the palette, so the shared field is empty afterwards.
        Assert.Null(Palette())
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
    End Sub

    ' ------------------------------------------------------------ HMapCommand relay

    <Fact>
    Public Sub PaletteButton_RelaysThroughHMapCommand()
        ' The block FIG003 is built by hand with one hidden GNR definition, so the reference's
        ' attribute starts hidden too, since SetAttributeFromBlock copies the definition's flags.
        Dim doc As Document = Loaded()
        Dim att As ObjectId, defId As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
            Dim def As New BlockTableRecord With {.Name = "FIG003"}
            defId = bt.Add(def)
            tr.AddNewlyCreatedDBObject(def, True)
            Dim ad As New AttributeDefinition(Point3d.Origin, "", "GNR", "GNR", ObjectId.Null) With {.Invisible = True}
            def.AppendEntity(ad)
            tr.AddNewlyCreatedDBObject(ad, True)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim br As New BlockReference(New Point3d(5, 5, 0), def.ObjectId)
            ms.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)
            Dim ar As New AttributeReference()
            ar.SetAttributeFromBlock(ad, br.BlockTransform)
            ar.TextString = "123/4"
            att = br.AttributeCollection.AppendAttribute(ar)
            tr.AddNewlyCreatedDBObject(ar, True)
            tr.Commit()
        End Using

        ' The button does not act directly; its click is relayed through HMapCommand, which runs
        ' HMapDkmAttVisible on the active document.
        Click(AppGlobal.HMapMainUI.CMD_DKMAttsVisible)

        ' the relayed HMapDkmAttVisible shows the attribute and its definition
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.False(CType(tr.GetObject(att, OpenMode.ForRead), AttributeReference).Invisible)
            Dim def As BlockTableRecord = tr.GetObject(defId, OpenMode.ForRead)
            ' Single also asserts that the block holds exactly one attribute definition.
            Assert.False(def.Cast(Of ObjectId).Select(Function(i) tr.GetObject(i, OpenMode.ForRead)).OfType(Of AttributeDefinition).Single().Invisible)
        End Using
    End Sub

    <Fact>
    Public Sub Relay_RestoresLayerAndOsmodeChangedDuringTheCommand()
        Dim doc As Document = Loaded()
        ' OSMODE is set to 33 so the test can see that the value comes back after the command has
        ' set it to 0.
        Application.SetSystemVariable("OSMODE", 33)
        ' A start number is given so the renumbering command reaches its prompts.
        AppGlobal.HMapMainUI.TXT_Point_VorgabePNr.Text = "1"
        ' during the relayed renumbering the user changes layer and osnap transparently, then cancels
        TestHost.Answer("'-LAYER", "Make", "NEU", "", "(setvar ""OSMODE"" 0)")
        Click(AppGlobal.HMapMainUI.CMD_AcadRenumberPoints)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' The new layer is kept in the database; only the current layer and OSMODE are put
            ' back by the relay.
            Assert.True(CType(tr.GetObject(doc.Database.LayerTableId, OpenMode.ForRead), LayerTable).Has("NEU"))
        End Using
        Assert.Equal("0", Application.GetSystemVariable("CLAYER"))
        Assert.Equal(33, CInt(Application.GetSystemVariable("OSMODE")))
    End Sub

    <Fact>
    Public Sub Relay_OfAMissingMethod_ReportsTheFailedCall()
        Loaded()
        ' The id of the newest message of any type is noted, so any message written by the failed
        ' call has a greater id.
        Dim last As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMessages)
        ' An unknown method name must be logged as a message; an exception escaping here would
        ' fail the test.
        AppGlobal.HMapCommandStartFromInternal("noSuchFunction")
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.AllMessages) > last)
    End Sub

    <Fact>
    Public Sub TypedAutografCommand_RepeatsTheLastPaletteFunction()
        Dim doc As Document = Loaded()
        ' The click records DKMAttsVisible as the last palette function before anything is drawn.
        Click(AppGlobal.HMapMainUI.CMD_DKMAttsVisible)
        ' a DKM symbol with a hidden attribute drawn afterwards; the typed command shows it
        Dim br As ObjectId = SymbolLibrary.AddReference(doc, "FIG003", Point3d.Origin, {"GNR"}, {"123/4"})
        Dim att As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' AddReference defines FIG003 with the single tag GNR, so index 0 is that attribute.
            att = CType(tr.GetObject(br, OpenMode.ForRead), BlockReference).AttributeCollection(0)
            CType(tr.GetObject(att, OpenMode.ForWrite), AttributeReference).Invisible = True
            tr.Commit()
        End Using
        ' The typed command has no palette click of its own, so it can only repeat the recorded
        ' function, and the symbol drawn after the click shows the repeat ran.
        CommandLine.Execute(doc, "AutografCommand")
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Assert.False(CType(tr.GetObject(att, OpenMode.ForRead), AttributeReference).Invisible)
        End Using
    End Sub

    ' ------------------------------------------------------------ LISP event switches

    <Fact>
    Public Sub LispFunctions_SwitchTheDocumentEventsOffAndOn()
        Dim doc As Document = Loaded()
        CommandLine.Execute(doc, "(HMapLSP_EventsDisable)")
        Assert.False(AcadDocHandler.EnableEvents)
        ' Disabling is checked on the DB instance and enabling on the ED instance, so both running
        ' instances follow the LISP switches.
        Assert.False(TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB.RunningInstance.EnableEvents)
        CommandLine.Execute(doc, "(HMapLSP_EventsEnable)")
        Assert.True(AcadDocHandler.EnableEvents)
        Assert.True(TORTERIO.TORTERIOAcadConn.TORTERIOAcDocED.RunningInstance.EnableEvents)
    End Sub

    ' ------------------------------------------------------------ document events

    ''' <summary>A slope signature between two lines (top y=10, bottom y=0); returns the edges.</summary>
    Private Shared Function Slope(doc As Document) As ObjectId()
        ' Both edges are 20 long and 10 apart; the signature lengths asserted later depend on that
        ' distance.
        Dim top As ObjectId = SymbolLibrary.AddEntity(doc, New Line(New Point3d(0, 10, 0), New Point3d(20, 10, 0)))
        Dim bottom As ObjectId = SymbolLibrary.AddEntity(doc, New Line(New Point3d(0, 0, 0), New Point3d(20, 0, 0)))
        ' The two edge picks are queued for the prompts of createSigBoesch, top edge first.
        TestHost.Answer(top, bottom)
        AppGlobal.createSigBoesch()
        Return {top, bottom}
    End Function

    ''' <summary>The lengths of the lines in the signature block(s).</summary>
    Private Shared Function SigLineLengths(doc As Document) As List(Of Double)
        Dim lens As New List(Of Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "INSERT")
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                ' Only inserts carrying HMapSig XData are signature blocks; other inserts are
                ' skipped.
                If br.GetXDataForApplication("HMapSig") Is Nothing Then Continue For
                For Each eid As ObjectId In CType(tr.GetObject(br.BlockTableRecord, OpenMode.ForRead), BlockTableRecord)
                    Dim ln As Line = TryCast(tr.GetObject(eid, OpenMode.ForRead), Line)
                    ' Lengths are rounded to 6 decimals so small floating errors do not break the
                    ' exact array comparisons; the order is that of the block record.
                    If ln IsNot Nothing Then lens.Add(Math.Round(ln.Length, 6))
                Next
            Next
        End Using
        Return lens
    End Function

    Private Shared Function HasHMapXData(doc As Document, id As ObjectId) As Boolean
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim rb As ResultBuffer = tr.GetObject(id, OpenMode.ForRead).XData
            ' Type code 1001 holds an XData application name; the uppercase prefix test matches
            ' any HMap application name in any letter case.
            Return rb IsNot Nothing AndAlso rb.AsArray().Any(Function(tv) tv.TypeCode = 1001 AndAlso tv.Value.ToString().ToUpper().StartsWith("HMAP"))
        End Using
    End Function

    <Fact>
    Public Sub MovingASlopeEdge_RedrawsTheSignature()
        Dim doc As Document = Loaded()
        Dim edges As ObjectId() = Slope(doc)
        ' With the edges 10 apart the five lines are 10, 5, 10, 5, 10, each the distance or half
        ' of it.
        Assert.Equal(New Double() {10, 5, 10, 5, 10}, SigLineLengths(doc).ToArray)
        ' The answers select the bottom edge, end the selection, and move it from 0,0 to 0,-10.
        TestHost.Answer(New ObjectId() {edges(1)}, "", "0,0", "0,-10")
        CommandLine.Execute(doc, "MOVE")
        ' The distance is now 20, so the redrawn lines are 20, 10, 20, 10, 20: the document events
        ' rebuilt the signature after the MOVE.
        Assert.Equal(New Double() {20, 10, 20, 10, 20}, SigLineLengths(doc).ToArray)
    End Sub

    <Fact>
    Public Sub SelectingASlopeEdge_FillsThePropertySelection()
        Dim doc As Document = Loaded()
        Dim edges As ObjectId() = Slope(doc)
        ' Setting the implied selection raises the selection event that the document handler uses
        ' to fill the property selection.
        doc.Editor.SetImpliedSelection(New ObjectId() {edges(0)})
        Assert.NotNull(AcadDocHandler.HMapSelectedObjects)
        Dim items As IEnumerable(Of String) = AppGlobal.HMapMainUI.COMB_HMapProperties_SelectedObjects.Items.Cast(Of Object).Select(Function(o) o.ToString())
        ' The combo lists the selected object under an entry beginning with the signature type
        ' name.
        Assert.Contains(items, Function(t) t.StartsWith("HMapSignatur-Böschungen"))
        Assert.NotNull(HMapSelection.PGSelectedObjects)
        ' An empty selection must clear the handler's selected objects again.
        doc.Editor.SetImpliedSelection(New ObjectId() {})
        Assert.Null(AcadDocHandler.HMapSelectedObjects)
    End Sub

    <Fact>
    Public Sub CopyingASlopeEdge_TheCopyLosesTheHMapXData()
        Dim doc As Document = Loaded()
        Dim edges As ObjectId() = Slope(doc)
        Assert.True(HasHMapXData(doc, edges(0)))
        ' The lines present before the copy are noted so the copy is the single new line
        ' afterwards.
        Dim before As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "LINE")
        TestHost.Answer(New ObjectId() {edges(0)}, "", "0,0", "0,50")
        CommandLine.Execute(doc, "COPY")
        Dim copy As ObjectId = TestHost.ModelSpaceIds(doc, "LINE").Except(before).Single()
        ' Only the copy loses the XData; the edge keeps it, so the copy is not linked to the
        ' signature.
        Assert.False(HasHMapXData(doc, copy))
        Assert.True(HasHMapXData(doc, edges(0)))
    End Sub

    ' ------------------------------------------------------------ symbols along curves

    ''' <summary>The symbol PKT (with a PNR attribute) in a new symbol folder, read in by HMapReinitSymbols and chosen on the HMap tab.</summary>
    Private Shared Sub SymbolPKT(doc As Document)
        ' NewFolder points the settings at the new folder; the .cfg puts PKT in group Punkte with
        ' a PNR attribute line.
        SymbolLibrary.WriteSymbol(SymbolLibrary.NewFolder(), "PKT", "GROUP:Punkte" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}", "PNR")
        CommandLine.Execute(doc, "HMapReinitSymbols")
        Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
        ' Clearing the group first makes selecting Punkte a real change even if it was already
        ' selected, so the code list is refilled.
        ui.COMB_AcadBlockCodeGroups.SelectedIndex = -1
        ui.COMB_AcadBlockCodeGroups.SelectedItem = "Punkte"
        ui.COMB_AcadBlockCodes.SelectedItem = "PKT"
        ' Setting SelectedItem to an item not in the list changes nothing, so the Text check shows
        ' that PKT was read in.
        Assert.Equal("PKT", ui.COMB_AcadBlockCodes.Text)
    End Sub

    Private Shared Function PolyOf3(doc As Document) As ObjectId
        Dim pl As New Polyline()
        ' Three vertices with zero bulge and width: straight segments from (2,1) to (10,1) to
        ' (10,5).
        pl.AddVertexAt(0, New Point2d(2, 1), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(10, 1), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(10, 5), 0, 0, 0)
        Return SymbolLibrary.AddEntity(doc, pl)
    End Function

    Private Shared Function InsertPositions(doc As Document, name As String) As List(Of Point3d)
        Dim pts As New List(Of Point3d)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc, "INSERT")
                Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
                If br.Name = name Then pts.Add(br.Position)
            Next
        End Using
        Return pts
    End Function

    <Fact>
    Public Sub PointOnPoly_InsertsTheCurrentCodeAtEveryVertex()
        Dim doc As Document = Loaded()
        SymbolPKT(doc)
        Dim pl As ObjectId = PolyOf3(doc)
        ' The start number 5 is set in the settings before the command runs.
        TORTERIO.HMap.My.MySettings.Default.AppForm_Point_VorgabePNR = "5"
        ' The answers select the polyline and end the selection.
        TestHost.Answer(New ObjectId() {pl}, "")
        CommandLine.Execute(doc, "HMapPointOnPoly")
        ' Positions are sorted by X*100+Y, giving 201, 1001 and 1005 here, so insert order does
        ' not matter; this key stays in order only while Y is below 100.
        Assert.Equal({New Point3d(2, 1, 0), New Point3d(10, 1, 0), New Point3d(10, 5, 0)}, InsertPositions(doc, "PKT").OrderBy(Function(p) p.X * 100 + p.Y).ToArray)
        ' the post-processing of each insert is committed: the numbers 5, 6, 7
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            ' Only PKT inserts are in model space here, so the first attribute of each is its PNR;
            ' string order works for the single digits 5, 6 and 7.
            Assert.Equal({"5", "6", "7"}, TestHost.ModelSpaceIds(doc, "INSERT").Select(Function(id) CType(tr.GetObject(CType(tr.GetObject(id, OpenMode.ForRead), BlockReference).AttributeCollection(0), OpenMode.ForRead), AttributeReference).TextString).OrderBy(Function(t) t).ToArray)
        End Using
    End Sub

    <Fact>
    Public Sub PointAlongCurve_InsertsTheNamedBlockAtEveryParameter()
        Dim doc As Document = Loaded()
        SymbolPKT(doc)
        Dim pl As ObjectId = PolyOf3(doc)
        ' The answers give the block name PKT, then select the polyline and end the selection.
        TestHost.Answer("PKT", New ObjectId() {pl}, "")
        CommandLine.Execute(doc, "HMapPointAlongCurve")
        ' One insert is expected for each of the three vertices of the polyline.
        Assert.Equal(3, InsertPositions(doc, "PKT").Count)
    End Sub

    ' ------------------------------------------------------------ HMapUpdateAllBlocks

    <Fact>
    Public Sub UpdateAllBlocks_WithoutTheMasterFolder_ReportsAndChangesNothing()
        Dim doc As Document = Loaded()
        ' The returned folder is not needed; the settings now point at a root with no master
        ' folder.
        SymbolLibrary.NewFolder() ' an install root without Symbols\HMap\MUSTER
        Dim before As Integer = TestHost.ModelSpaceIds(doc).Count
        ' Ids of the newest message and the newest error are noted, to tell afterwards a new
        ' warning from a new error.
        Dim last As Long = TORTERIOMessaging.MessagesLastID()
        Dim lastErr As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
        CommandLine.Execute(doc, "HMapUpdateAllBlocks")
        Assert.True(TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Attention) > last)
        ' The entity count in model space is unchanged, so nothing was drawn or removed.
        Assert.Equal(before, TestHost.ModelSpaceIds(doc).Count)
        ' the message log's rule: a warning alone is no error
        Assert.False(TORTERIOMessaging.MessagesErrOccured(last))
        Assert.Equal(lastErr, TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err))
    End Sub

    <Fact>
    Public Sub UpdateAllBlocks_RedefinesTheBlocksFromTheMasterFolderOfTheInstallRoot()
        Dim doc As Document = Loaded()
        ' The master folder MUSTER is made inside the new symbol folder Symbols\HMap of the new
        ' root.
        Dim dir As String = Path.Combine(SymbolLibrary.NewFolder(), "MUSTER")
        Directory.CreateDirectory(dir)
        ' The master PKT has PNR and HOEHE, while the drawing's PKT, made by AddReference, has
        ' only PNR.
        SymbolLibrary.WriteSymbol(dir, "PKT", "GROUP:Punkte", "PNR", "HOEHE")
        Dim br As ObjectId = SymbolLibrary.AddReference(doc, "PKT", Point3d.Origin, {"PNR"}, {"7"})
        CommandLine.Execute(doc, "HMapUpdateAllBlocks")
        ' the reference has the attributes of the master symbol, its value kept
        Assert.Equal("7", SymbolLibrary.Att(doc, br, "PNR"))
        ' HOEHE comes from the master definition with its empty default value.
        Assert.Equal("", SymbolLibrary.Att(doc, br, "HOEHE"))
    End Sub

    ' ------------------------------------------------------------ the shipped install root

    <Fact>
    Public Sub HMapLoad_OnTheShippedInstallRoot_ShowsTheFiveTabsWithFilledCombosAndNoMessage()
        ' the build's install root (bin/TORTERIOHMap/install); the format base file one folder
        ' above the plug-in's folder, as in the install root (HMapNET\BricsCAD\TORTERIOHMap.dll)
        Dim dllDir As String = Path.GetDirectoryName(GetType(UC_HMapAsciiInOut).Assembly.Location)
        Dim root As String = SymbolLibrary.ShippedInstallRoot()
        ' Both format files are looked for one folder above the plug-in's folder.
        Dim formats As String() = {Path.Combine(dllDir, "..", "AsciiFormats_base.dat"), Path.Combine(dllDir, "..", "AsciiFormats.dat")}
        ' Which files existed is recorded so that the cleanup deletes only files this test caused.
        Dim hadFormats As Boolean() = formats.Select(Function(f) File.Exists(f)).ToArray
        If Not hadFormats(0) Then File.Copy(Path.Combine(root, "HMapNET", "AsciiFormats_base.dat"), formats(0))
        Dim names As String() = {"TORTERIOAcadAppsPath", "HMapSymbolDir", "HMapSymbolDirPreferred", "HMapConfigFile_Verkehr", "HMapConfigFile_AutoRotate", "AppForm_AsciiFormatName"}
        ' The six settings are saved so the Finally block can put them back after they are reset
        ' to their defaults.
        Dim saved As Object() = names.Select(Function(n) S(n)).ToArray
        Dim verkDB As Boolean = M_Declaration.ModuleEnabled_VerkehrDB
        TestHost.NewDrawing()
        ' The palette from the fresh drawing's load is removed, so the HMapLoad below builds it
        ' anew on the shipped root.
        HMapLoad.HMapCommands.HMapUnLoad()
        TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
        For Each n As String In names
            S(n) = S.Properties(n).DefaultValue
        Next
        ' The trailing backslash is part of the path as the plug-in sets it.
        S.TORTERIOAcadAppsPath = root & "\" ' as Initialize sets it after the licence check
        ' Forced on so the traffic combos are built and can be checked.
        M_Declaration.ModuleEnabled_VerkehrDB = True
        Try
            Dim last As Long = TORTERIOMessaging.MessagesLastID()
            CommandLine.Execute(Application.DocumentManager.MdiActiveDocument, "HMapLoad")
            Dim ps As PaletteSet = Palette()
            Assert.Equal({"HMap", "HMapDraw", "AsciiInOut", "Einstellungen", "DevEnv"}, Enumerable.Range(0, ps.Count).Select(Function(i) ps(i).Name))
            For i As Integer = ps.Count - 1 To 0 Step -1
                ' Each tab is activated from the last to the first, so every tab loads and the
                ' first ends active.
                ps.Activate(i)
            Next
            ' No message was written while loading and activating the tabs on the shipped root.
            Assert.Equal(last, TORTERIOMessaging.MessagesLastID())
            Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
            For Each combo As Windows.Forms.ComboBox In {ui.COMB_AcadBlockCodeGroups, ui.COMB_AcadBlockCodes, HMapLoad.HMapDrawUI.COMB_HMapDrawMain_ConfigFile,
                                                         HMapLoad.HMapAsciiInOut.COMB_AsciiInOut_FileFormat, ui.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ,
                                                         ui.COMB_Verkehr_BodenMarkierungen_Linien_Typ, ui.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ}
                ' The combo's name is the failure message, naming the empty list.
                Assert.True(combo.Items.Count > 0, combo.Name)
            Next
            Assert.True(HMapLoad.HMapDrawUI.TREE_HMapDraw_Functions.Nodes.Count > 0)
        Finally
            HMapLoad.HMapCommands.HMapUnLoad()
            For i As Integer = 0 To names.Length - 1
                S(names(i)) = saved(i)
            Next
            M_Declaration.ModuleEnabled_VerkehrDB = verkDB
            For i As Integer = 0 To formats.Length - 1
                ' Files that existed before are left in place; AsciiFormats.dat is deleted too
                ' when it was absent before.
                If Not hadFormats(i) Then File.Delete(formats(i))
            Next
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
        End Try
    End Sub

    ' ------------------------------------------------------------ VALIS tab

    <Fact>
    Public Sub ValisModule_AddsTheValisTab_WhichSwitchesEventsOff()
        TestHost.NewDrawing()
        HMapLoad.HMapCommands.HMapUnLoad()
        S.ModuleUse_Valis = True
        Try
            CommandLine.Execute(Application.DocumentManager.MdiActiveDocument, "HMapLoad")
            Dim ps As PaletteSet = Palette()
            Dim idx As Integer = -1
            For i As Integer = 0 To ps.Count - 1
                ' The loop keeps the last tab named VALIS; -1 stays when there is none.
                If ps(i).Name = "VALIS" Then idx = i
            Next
            ' Greater than 0 means the tab exists and is not the first one.
            Assert.True(idx > 0)
            Assert.IsType(Of UC_ValisMain)(ValisApp.pUIValisControl)
            ps.Activate(idx)
            ' Activating the VALIS tab switches the document events off and returning to tab 0
            ' switches them on again.
            Assert.False(AcadDocHandler.EnableEvents)
            ps.Activate(0)
            Assert.True(AcadDocHandler.EnableEvents)
        Finally
            ' The module switch is reset first so the following unload and later loads build no
            ' VALIS tab.
            S.ModuleUse_Valis = False
            HMapLoad.HMapCommands.HMapUnLoad()
            ValisApp.pUIValisControl = Nothing ' the unload leaves it behind; other tests build the tab afresh
            TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcConnect()
        End Try
    End Sub

End Class
