' Drawing scale, signatures (slope, wall, fence, stairs) and dimensions of the HMap tab.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap

Public Class SignatureDimensionTests

    ' ------------------------------------------------------------ helpers
    Private Shared sDbg As Boolean

    ''' <summary>A fresh drawing with the palette loaded (the HMapLoad command attaches the document handler).</summary>
    Private Shared Function Start() As Document
        Dim doc As Document = TestHost.NewDrawing()
        If Not sDbg Then sDbg = True : AddHandler AppDomain.CurrentDomain.FirstChanceException, Sub(o, e) Console.WriteLine("FCE: " & e.Exception.GetType.Name & ": " & e.Exception.Message & vbLf & e.Exception.StackTrace)
        If AppGlobal.AcadDocHandler Is Nothing Then HMapLoad.HMapCommands.HMapLoad()
        Return doc
    End Function

    Private Shared Function AddEnt(doc As Document, ent As Entity) As ObjectId
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(doc.Database.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim id As ObjectId = ms.AppendEntity(ent)
            tr.AddNewlyCreatedDBObject(ent, True)
            tr.Commit()
            Return id
        End Using
    End Function

    Private Shared Function AddLine(doc As Document, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As ObjectId
        Return AddEnt(doc, New Line(New Point3d(x1, y1, 0), New Point3d(x2, y2, 0)))
    End Function

    ''' <summary>The model space entities that carry XData of the application.</summary>
    Private Shared Function WithXData(doc As Document, app As String) As List(Of ObjectId)
        Dim ids As New List(Of ObjectId)
        Using tr As Transaction = doc.Database.TransactionManager.StartTransaction()
            For Each id As ObjectId In TestHost.ModelSpaceIds(doc)
                If tr.GetObject(id, OpenMode.ForRead).GetXDataForApplication(app) IsNot Nothing Then ids.Add(id)
            Next
            tr.Commit()
        End Using
        Return ids
    End Function

    ' ------------------------------------------------------------ signatures

    <Fact>
    Public Sub Boeschung_CreatesSlopeLinesBetweenTheEdges()
        Dim doc As Document = Start()
        Dim top As ObjectId = AddLine(doc, 0, 10, 20, 10)
        Dim bottom As ObjectId = AddLine(doc, 0, 0, 20, 0)
        TestHost.Answer(top, bottom)
        AppGlobal.createSigBoesch()
        Dim lines As List(Of ObjectId) = WithXData(doc, "HMapSig")
        Console.WriteLine("ms: " & TestHost.ModelSpaceIds(doc).Count & " sig: " & lines.Count)
        Assert.True(lines.Count > 2)
    End Sub

End Class
