' Survey point symbols: inserting a symbol (palette drag), reloading and listing the symbol library,
' CAD points to symbols, draw order, readable texts, block rotation, DKM attributes and scaling.
' Each test builds a small symbol library of its own in a temporary folder (symbol drawings in the
' stand-in's drawing format, with the .cfg files that HMapSymbols reads).
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports TORTERIO.HMap

Public Class PointsSymbolsTests

    Private Shared ReadOnly Settings As TORTERIO.HMap.My.MySettings = TORTERIO.HMap.My.MySettings.Default

    ''' <summary>Writes a symbol drawing (a circle and the given attribute definitions) with its .cfg.</summary>
    Private Shared Sub WriteSymbol(dir As String, name As String, cfg As String, ParamArray tags As String())
        Using db As New Database(True, True)
            Using tr As Transaction = db.TransactionManager.StartTransaction()
                Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim c As New Circle(Point3d.Origin, Vector3d.ZAxis, 0.5)
                ms.AppendEntity(c)
                tr.AddNewlyCreatedDBObject(c, True)
                Dim y As Double = 0
                For Each tag As String In tags
                    Dim ad As New AttributeDefinition(New Point3d(0.6, y, 0), "", tag, tag, ObjectId.Null) With {.Height = 0.25}
                    ms.AppendEntity(ad)
                    tr.AddNewlyCreatedDBObject(ad, True)
                    y -= 0.3
                Next
                tr.Commit()
            End Using
            db.SaveAs(IO.Path.Combine(dir, name & ".DWG"), DwgVersion.Current)
        End Using
        IO.File.WriteAllText(IO.Path.Combine(dir, name & ".cfg"), cfg.Replace(vbLf, vbCrLf))
    End Sub

    ''' <summary>A symbol library with a height point (PNR, HOEHE, KGNR) and a plain tree symbol; returns its folder.</summary>
    Private Shared Function NewSymbolLibrary() As String
        Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "pts1_" & Guid.NewGuid().ToString("N"))
        Dim dir As String = IO.Path.Combine(root, "Symbols", "HMap")
        IO.Directory.CreateDirectory(dir)
        WriteSymbol(dir, "HP", "GROUP:Punkte" & vbLf & "ATT:PNR{V}{PNR}{<PNR>}" & vbLf & "ATT:HOEHE{V}{HOEHE}{<HOEHE|D|0.00>}" & vbLf & "ATT:KGNR{V}{KGNR}{<KGNR>}", "PNR", "HOEHE", "KGNR")
        WriteSymbol(dir, "BAUM", "GROUP:Vegetation" & vbLf & "SCALETOPLANSCALE:1")
        Settings.TORTERIOAcadAppsPath = root
        Settings.HMapSymbolDir = "<TORTERIOAcadAppsPath>\Symbols\HMap"
        Settings.HMapSymbolDirPreferred = ""
        Return dir
    End Function

    ''' <summary>A fresh drawing with the palette, the document handler and the symbols loaded by HMapReinitSymbols.</summary>
    Private Shared Function SymbolDrawing() As Document
        Dim doc As Document = TestHost.NewDrawing()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Bricscad.ApplicationServices.Application.DocumentManager)
        NewSymbolLibrary()
        HMapLoad.HMapCommands.HMapReinitSymbols()
        Return doc
    End Function

    ''' <summary>The attribute values of a block reference by tag.</summary>
    Private Shared Function Atts(doc As Document, id As ObjectId) As Dictionary(Of String, String)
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
            Dim lt As LayerTable = tr.GetObject(doc.Database.LayerTableId, OpenMode.ForWrite)
            Dim ltr As New LayerTableRecord With {.Name = "VERM"}
            layerId = lt.Add(ltr)
            tr.AddNewlyCreatedDBObject(ltr, True)
            tr.Commit()
        End Using
        doc.Database.Clayer = layerId
        Settings.AppForm_Point_VorgabePNR = "A09"
        AppGlobal.HMapDWGMassstab = 500
        ui.COMB_AcadBlockCodeGroups.SelectedItem = "Punkte"
        ui.COMB_AcadBlockCodes.SelectedItem = "HP"
        TestHost.Answer(New Point3d(100, 200, 0))
        GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ui.PIC_DWGThumbNail_FileName, {New MouseEventArgs(MouseButtons.Left, 0, 5, 5, 0)})

        Dim ids As List(Of ObjectId) = TestHost.ModelSpaceIds(doc, "INSERT")
        Assert.Single(ids)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(ids(0), OpenMode.ForRead)
            Assert.Equal("HP", br.Name)
            Assert.Equal(layerId, br.LayerId)
            Assert.Equal(0.5, br.ScaleFactors.X, 6)
            Assert.True(br.Position.DistanceTo(New Point3d(100, 200, 0)) < 2)
        End Using
        Assert.Equal("A09", Atts(doc, ids(0))("PNR"))
        Assert.Equal("A10", Settings.AppForm_Point_VorgabePNR)
        Assert.Equal(layerId, doc.Database.Clayer)
    End Sub

End Class
