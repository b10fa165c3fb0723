' Terrain model messages, longitudinal profiles, survey-code drawing and the draw-function tab.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports TORTERIO.HMap
Imports TORTERIO.TORTERIOTools

Public Class ProfileDrawTests

    ' ------------------------------------------------------------------ helpers

    Private Shared Function Start() As Document
        Dim doc As Document = TestHost.NewDrawing()
        AppGlobal.AcadDocHandler = New AcadDocHandler(Application.DocumentManager)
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

    Private Shared Function AddPolyline(doc As Document, ParamArray xy As Double()) As ObjectId
        Dim pl As New Polyline()
        For i As Integer = 0 To xy.Length - 1 Step 2
            pl.AddVertexAt(pl.NumberOfVertices, New Point2d(xy(i), xy(i + 1)), 0, 0, 0)
        Next
        Return AddEntity(doc, pl)
    End Function

    ''' <summary>An axis from (0,0) to (100,0) crossed by contour lines at x = 20, 50, 80 with heights 400, 405, 402.</summary>
    Private Shared Function AxisWithContours(doc As Document) As ObjectId
        Dim axis As ObjectId = AddPolyline(doc, 0, 0, 100, 0)
        Dim heights As Double() = {400, 405, 402}
        Dim xs As Double() = {20, 50, 80}
        For i As Integer = 0 To 2
            AddEntity(doc, New Line(New Point3d(xs(i), -10, heights(i)), New Point3d(xs(i), 10, heights(i))))
        Next
        Return axis
    End Function

    ''' <summary>Creates a profile through the palette's AppGlobal method; returns the model space ids added by it.</summary>
    Private Shared Function CreateProfile(doc As Document, axis As ObjectId) As List(Of ObjectId)
        Dim before As List(Of ObjectId) = TestHost.ModelSpaceIds(doc)
        TestHost.Answer(axis, "Schnittpunkte", "ALL", New Point3d(0, 100, 0))
        AppGlobal.createHMapProfile()
        Return TestHost.ModelSpaceIds(doc).Except(before).ToList()
    End Function

    ' ------------------------------------------------------------------ #43 terrain model

    <Fact>
    Public Sub Dgm_AnswersNotSupported()
        Start()
        Dim last As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.Err)
        AppGlobal.createDgmByPoints3(False)
        Assert.True(TORTERIOMessaging.MessagesErrOccured(last))
    End Sub

    ' ------------------------------------------------------------------ #44 profile creation

    <Fact>
    Public Sub Profile_CreateFromContourIntersections_DrawsDiagram()
        Dim doc As Document = Start()
        Dim axis As ObjectId = AxisWithContours(doc)
        Dim added As List(Of ObjectId) = CreateProfile(doc, axis)
        Assert.NotEmpty(added)
        For Each id As ObjectId In added
            Console.WriteLine(id.ObjectClass.DxfName)
        Next
    End Sub

End Class
