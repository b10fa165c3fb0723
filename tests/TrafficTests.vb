' Traffic jobs (#60-#73): road markings, traffic points, signs and their database.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap

Public Class TrafficTests

    ''' <summary>A fresh drawing with the palette built, the document handler attached and the marking types of a small config file.</summary>
    Private Shared Function Start() As Document
        Dim doc As Document = TestHost.NewDrawing()
        If AppGlobal.HMapMainUI Is Nothing Then HMapLoad.HMapInitialize.InitializeValues_UserInterface()
        If AppGlobal.AcadDocHandler Is Nothing Then AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
        Dim cfg As String = IO.Path.Combine(IO.Path.GetTempPath(), "hmap_verk_types.dat")
        IO.File.WriteAllText(cfg, "; Typ;ID;Name;Beschreibung;..." & vbCrLf &
            "L;1;Leitlinie;Leitlinie 12cm;0;0.12;0;0;0;0;VT_BM_L;1;VT_BM_L1;2;VT_BM_L2;3" & vbCrLf)
        Global.TORTERIO.HMap.My.MySettings.Default.HMapConfigFile_Verkehr = cfg
        Dim ui As UC_HMapMainUI = AppGlobal.HMapMainUI
        HMapObjects.HMapVerkBase.HMapVerkTypes.getConfigFileData(ui.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ, ui.COMB_Verkehr_BodenMarkierungen_Linien_Typ, ui.COMB_Verkehr_BodenMarkierungen_ParkplatzLinien_Typ)
        Return doc
    End Function

    Private Shared Function AddEntity(doc As Document, ent As Entity) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim id As ObjectId = ms.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            tr.Commit()
            Return id
        End Using
    End Function

    Private Shared Function Pline(ParamArray xy As Double()) As Polyline
        Dim pl As New Polyline()
        For i As Integer = 0 To xy.Length - 1 Step 2
            pl.AddVertexAt(i \ 2, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return pl
    End Function

    <Fact>
    Public Sub MarkingLine_DrawsBothEdgesOfTheLineType()
        Dim doc As Document = Start()
        Dim id As ObjectId = AddEntity(doc, Pline(0, 0, 10, 0))
        AppGlobal.HMapMainUI.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Text = "Leitlinie"
        TestHost.Answer(New ObjectId() {id}, "")
        AppGlobal.addVerkehrObj_Linie()
        Dim lines As New List(Of Double)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each eid As ObjectId In TestHost.ModelSpaceIds(doc)
                Dim c As Curve = TryCast(tr.GetObject(eid, OpenMode.ForRead), Curve)
                If c IsNot Nothing AndAlso c.Layer = "VT_BM_L" Then lines.Add(c.StartPoint.Y)
            Next
        End Using
        lines.Sort()
        Assert.Equal(2, lines.Count)
        Assert.Equal(-0.06, lines(0), 6)
        Assert.Equal(0.06, lines(1), 6)
    End Sub

End Class
