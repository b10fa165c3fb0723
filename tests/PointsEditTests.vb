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

Public Class PointsEditTests

    Private Shared ReadOnly Tags As String() = {"PNR", "HOEHE", "LCODE"}

    ''' <summary>A fresh drawing with the plug-in's palette, its document handler and the symbol PKT.</summary>
    Private Shared Function PointDrawing() As Document
        Dim doc As Document = TestHost.NewDrawing()
        HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hmap_pts2_symbols")
        Directory.CreateDirectory(dir)
        Using sym As New Database(True, True)
            Using tr As Transaction = sym.TransactionManager.StartTransaction()
                Dim ms As BlockTableRecord = tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(sym), OpenMode.ForWrite)
                For i As Integer = 0 To Tags.Length - 1
                    Dim ad As New AttributeDefinition(New Point3d(1, -i, 0), "", Tags(i), Tags(i), ObjectId.Null)
                    ms.AppendEntity(ad)
                    tr.AddNewlyCreatedDBObject(ad, True)
                Next
                tr.Commit()
            End Using
            sym.SaveAs(Path.Combine(dir, "PKT.dwg"), DwgVersion.Current)
        End Using
        File.WriteAllText(Path.Combine(dir, "PKT.cfg"), "GROUP:Punkte" & vbCrLf & String.Join(vbCrLf, Tags.Select(Function(t) $"ATT:{t}{{V}}{{{t}}}{{<{t}>}}")) & vbCrLf)
        My.MySettings.Default.HMapSymbolDir = dir
        My.MySettings.Default.HMapSymbolDirPreferred = ""
        Assert.True(HMapSymbols.InitSymbols())
        Return doc
    End Function

    ''' <summary>Inserts a PKT block at (x, y, z) with its attribute values PNR, HOEHE, LCODE.</summary>
    Private Shared Function AddPoint(doc As Document, x As Double, y As Double, z As Double, ParamArray values As String()) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForWrite)
            If Not bt.Has("PKT") Then
                Dim def As New BlockTableRecord With {.Name = "PKT"}
                bt.Add(def)
                tr.AddNewlyCreatedDBObject(def, True)
                For i As Integer = 0 To Tags.Length - 1
                    Dim ad As New AttributeDefinition(New Point3d(1, -i, 0), "", Tags(i), Tags(i), ObjectId.Null)
                    def.AppendEntity(ad)
                    tr.AddNewlyCreatedDBObject(ad, True)
                Next
            End If
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim br As New BlockReference(New Point3d(x, y, z), bt("PKT"))
            ms.AppendEntity(br)
            tr.AddNewlyCreatedDBObject(br, True)
            Dim i2 As Integer = 0
            For Each id As ObjectId In CType(tr.GetObject(bt("PKT"), OpenMode.ForRead), BlockTableRecord)
                Dim ad As AttributeDefinition = TryCast(tr.GetObject(id, OpenMode.ForRead), AttributeDefinition)
                If ad Is Nothing Then Continue For
                Dim ar As New AttributeReference()
                ar.SetAttributeFromBlock(ad, br.BlockTransform)
                ar.TextString = If(i2 < values.Length, values(i2), "")
                br.AttributeCollection.AppendAttribute(ar)
                tr.AddNewlyCreatedDBObject(ar, True)
                i2 += 1
            Next
            tr.Commit()
            Return br.ObjectId
        End Using
    End Function

    ''' <summary>The attribute value of a tag of a block reference.</summary>
    Private Shared Function Att(doc As Document, id As ObjectId, tag As String) As String
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim br As BlockReference = tr.GetObject(id, OpenMode.ForRead)
            For Each aid As ObjectId In br.AttributeCollection
                Dim ar As AttributeReference = tr.GetObject(aid, OpenMode.ForRead)
                If ar.Tag = tag Then Return ar.TextString
            Next
        End Using
        Return Nothing
    End Function

    <Fact>
    Public Sub RenumberPoints_Mehrfach_NumbersTheSelectedBlocksFromThePreset()
        Dim doc As Document = PointDrawing()
        Dim p1 As ObjectId = AddPoint(doc, 0, 0, 0, "1", "10.5")
        Dim p2 As ObjectId = AddPoint(doc, 5, 0, 0, "2", "11.5")
        My.MySettings.Default.AppForm_Point_VorgabePNR = "A7"
        AppGlobal.HMapMainUI.TXT_Point_VorgabePNr.Text = "A7"
        AppGlobal.HMapMainUI.CHK_Point_KGNrUsed.Checked = False
        TestHost.Answer("Mehrfach", New ObjectId() {p1, p2}, "")
        AppGlobal.renumPoints()
        Assert.Equal("A7", Att(doc, p1, "PNR"))
        Assert.Equal("A8", Att(doc, p2, "PNR"))
        Assert.Equal("A9", My.MySettings.Default.AppForm_Point_VorgabePNR)
    End Sub

End Class
