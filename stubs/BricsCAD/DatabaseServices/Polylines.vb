' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): the heavy polylines of the in-memory
' drawing (Polyline2d with bulges, Polyline3d), whose vertices are objects of their own that the
' polyline owns (enumerated as ObjectIds, opened like any object).
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public MustInherit Class Vertex
        Inherits Entity

        Friend mPos As V3

        Public Property Position As Point3d
            Get
                Return mPos.P()
            End Get
            Set(value As Point3d)
                mPos = V3.Of(value)
            End Set
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            mPos = mPos.ToTransformed(transform)
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Return {mPos}
        End Function
    End Class

    Public Class Vertex2d
        Inherits Vertex

        Friend mBulge As Double, mStartWidth As Double, mEndWidth As Double

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The tangent argument is ignored, so the vertex keeps no tangent, unlike the library's
        ''' Vertex2d, which stores it as its Tangent.
        ''' </summary>
        Public Sub New(position As Point3d, bulge As Double, startWidth As Double, endWidth As Double, tangent As Double)
            mPos = V3.Of(position)
            mBulge = bulge
            mStartWidth = startWidth
            mEndWidth = endWidth
        End Sub

        Public Property Bulge As Double
            Get
                Return mBulge
            End Get
            Set(value As Double)
                mBulge = value
            End Set
        End Property
    End Class

    Public Class PolylineVertex3d
        Inherits Vertex

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d)
            mPos = V3.Of(position)
        End Sub
    End Class

    ''' <summary>What the two heavy polylines share: their vertex objects.</summary>
    Public MustInherit Class HeavyPolyline
        Inherits Curve
        Implements IEnumerable

        Friend mVertexIds As New List(Of ObjectId)
        <NoState> Friend mPending As New List(Of Vertex)
        Friend mClosed As Boolean

        Friend Function Vertices() As List(Of Vertex)
            If mDb Is Nothing Then Return New List(Of Vertex)(mPending)
            Dim res As New List(Of Vertex)
            For Each oid In mVertexIds
                Dim v = TryCast(oid.Target, Vertex)
                If v IsNot Nothing AndAlso Not v.IsErased Then res.Add(v)
            Next
            Return res
        End Function

        Friend Overrides Sub OnAddedToDatabase()
            For Each v In mPending
                mVertexIds.Add(mDb.AddObject(v, ObjectId))
            Next
            mPending = New List(Of Vertex)
        End Sub

        Friend Overrides Sub OnCloned(original As DBObject)
            Dim o = DirectCast(original, HeavyPolyline)
            mVertexIds = New List(Of ObjectId)
            mPending = o.Vertices().Select(Function(v) DirectCast(v.Clone(), Vertex)).ToList()
        End Sub

        Friend Overrides Sub OnErased(erasing As Boolean)
            MyBase.OnErased(erasing)
            For Each oid In mVertexIds
                Dim v = oid.Target
                If v IsNot Nothing AndAlso v.mErased <> erasing Then v.Erase(erasing)
            Next
        End Sub

        Friend Overrides Sub ForgetOwned(id As ObjectId)
            mVertexIds.Remove(id)
        End Sub

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return mVertexIds
        End Function

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mVertexIds = mVertexIds.Select(map).ToList()
        End Sub

        ''' <summary>The ObjectIds of the vertices.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Vertices().Select(Function(v) v.ObjectId).ToList().GetEnumerator()
        End Function

        Public Shadows Property Closed As Boolean
            Get
                Return mClosed
            End Get
            Set(value As Boolean)
                mClosed = value
            End Set
        End Property

        Friend Overrides Function IsClosedCurve() As Boolean
            Return mClosed
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return TotalLength()
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            For Each v In Vertices()
                If v.mDb IsNot Nothing Then v.mDb.TransactionManager.RecordWrite(v)
                v.TransformBy(transform)
            Next
        End Sub
    End Class

    Public Class Polyline2d
        Inherits HeavyPolyline

        Friend mElevation As Double
        Friend mNormal As V3 = V3.ZAxis
        Friend mType As Poly2dType

        Public Sub New()
        End Sub

        Public Sub New(type As Poly2dType, vertices As Point3dCollection, elevation As Double, closed As Boolean, startWidth As Double, endWidth As Double, bulges As DoubleCollection)
            mType = type
            mElevation = elevation
            mClosed = closed
            Dim i = 0
            For Each p As Point3d In vertices
                Dim b = If(bulges IsNot Nothing AndAlso i < bulges.Count, bulges(i), 0.0)
                mPending.Add(New Vertex2d(New Point3d(p.X, p.Y, elevation), b, startWidth, endWidth, 0))
                i += 1
            Next
        End Sub

        Friend mLinetypeGeneration As Boolean

        Public Property LinetypeGenerationOn As Boolean
            Get
                Return mLinetypeGeneration
            End Get
            Set(value As Boolean)
                mLinetypeGeneration = value
            End Set
        End Property

        Public Property Elevation As Double
            Get
                Return mElevation
            End Get
            Set(value As Double)
                mElevation = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return mNormal.V()
            End Get
            Set(value As Vector3d)
                mNormal = V3.Of(value).Unit()
            End Set
        End Property

        Friend Overrides Function Segs() As List(Of Seg)
            Dim vs = Vertices()
            Dim res As New List(Of Seg)
            If vs.Count < 2 Then Return res
            Dim last = If(mClosed, vs.Count - 1, vs.Count - 2)
            For i = 0 To last
                Dim a = vs(i), b = vs((i + 1) Mod vs.Count)
                res.Add(Seg.FromBulge(a.mPos, b.mPos, DirectCast(a, Vertex2d).mBulge, mNormal, i, i + 1))
            Next
            Return res
        End Function

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            Dim pl = Polyline.OfSegs(pieces, closed)
            Dim res As New Polyline2d With {.mNormal = pl.mNormal, .mElevation = pl.mElevation, .mClosed = pl.Closed}
            For i = 0 To pl.NumberOfVertices - 1
                res.mPending.Add(New Vertex2d(pl.GetPoint3dAt(i), pl.GetBulgeAt(i), 0, 0, 0))
            Next
            Return res
        End Function
    End Class

    Public Class Polyline3d
        Inherits HeavyPolyline

        Friend mType As Poly3dType

        Public Sub New()
        End Sub

        Public Sub New(type As Poly3dType, vertices As Point3dCollection, closed As Boolean)
            mType = type
            mClosed = closed
            For Each p As Point3d In vertices
                mPending.Add(New PolylineVertex3d(p))
            Next
        End Sub

        Friend Overrides Function Segs() As List(Of Seg)
            Dim vs = Vertices()
            Dim res As New List(Of Seg)
            If vs.Count < 2 Then Return res
            Dim last = If(mClosed, vs.Count - 1, vs.Count - 2)
            For i = 0 To last
                res.Add(Seg.Line(vs(i).mPos, vs((i + 1) Mod vs.Count).mPos, i, i + 1))
            Next
            Return res
        End Function

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            Dim res As New Polyline3d With {.mClosed = closed}
            For Each sg In pieces
                If sg.IsArc Then
                    For k = 0 To 31
                        res.mPending.Add(New PolylineVertex3d(sg.At(k / 32.0).P()))
                    Next
                Else
                    res.mPending.Add(New PolylineVertex3d(sg.A.P()))
                End If
            Next
            If pieces.Count > 0 AndAlso Not (closed AndAlso pieces(pieces.Count - 1).B.Dist(pieces(0).A) < 0.000000001) Then
                res.mPending.Add(New PolylineVertex3d(pieces(pieces.Count - 1).B.P()))
            End If
            Return res
        End Function
    End Class
End Namespace
