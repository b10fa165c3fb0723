' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): the curves of the in-memory drawing:
' Line, Arc, Circle and the light-weight Polyline (vertices with bulges), each giving its pieces
' to Curve and taking transforms.
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>
    ''' Line, Circle, Arc and the light-weight Polyline each break themselves into pieces through
    ''' Segs and are rebuilt from pieces through FromSegs. FromSegs keeps the same kind where a
    ''' single piece fits it and otherwise falls back to Polyline.OfSegs. That method stores each
    ''' piece start in the chain's object coordinates and turns each arc into a bulge of
    ''' tan(sweep/4), signed by how the arc normal faces the chain normal. It adds a final vertex
    ''' unless a closed chain ends where it began. Circle and Arc transform by rebuilding from a
    ''' transformed piece. Polyline flips its bulges under a mirroring transform and scales its
    ''' widths by the length of the transformed X axis.
    ''' </summary>
    Public Class Line
        Inherits Curve

        Friend mStart As V3, mEnd As V3
        Friend mNormal As V3 = V3.ZAxis
        Friend mThickness As Double

        Public Sub New()
        End Sub

        Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
            mStart = V3.Of(pointer1)
            mEnd = V3.Of(pointer2)
        End Sub

        Public Overrides Property StartPoint As Point3d
            Get
                Return mStart.P()
            End Get
            Set(value As Point3d)
                mStart = V3.Of(value)
            End Set
        End Property

        Public Overrides Property EndPoint As Point3d
            Get
                Return mEnd.P()
            End Get
            Set(value As Point3d)
                mEnd = V3.Of(value)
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

        Public Property Thickness As Double
            Get
                Return mThickness
            End Get
            Set(value As Double)
                mThickness = value
            End Set
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return mStart.Dist(mEnd)
            End Get
        End Property

        ''' <summary>Angle of the line in the plan (from the X axis, counter-clockwise, 0..2pi).</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim d = ToOcs(mNormal, mEnd - mStart)
                Return NormAngle(Math.Atan2(d.Y, d.X))
            End Get
        End Property

        Friend Overrides Function Segs() As List(Of Seg)
            Return New List(Of Seg) From {Seg.Line(mStart, mEnd, 0, mStart.Dist(mEnd))}
        End Function

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            If pieces.Count = 1 AndAlso Not pieces(0).IsArc Then
                Dim l As New Line(pieces(0).A.P(), pieces(0).B.P())
                l.mNormal = mNormal
                Return l
            End If
            Return Polyline.OfSegs(pieces, closed)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            mStart = mStart.ToTransformed(transform)
            mEnd = mEnd.ToTransformed(transform)
            mNormal = mNormal.VecTransformed(transform).Unit()
        End Sub

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "a line can't be exploded")
        End Sub
    End Class

    Public Class Circle
        Inherits Curve

        Friend mCenter As V3
        Friend mRadius As Double
        Friend mNormal As V3 = V3.ZAxis

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            mCenter = V3.Of(center)
            mNormal = V3.Of(normal).Unit()
            mRadius = radius
        End Sub

        Public Property Center As Point3d
            Get
                Return mCenter.P()
            End Get
            Set(value As Point3d)
                mCenter = V3.Of(value)
            End Set
        End Property

        Public Property Radius As Double
            Get
                Return mRadius
            End Get
            Set(value As Double)
                If value <= 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "radius must be positive")
                mRadius = value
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

        Friend Overrides Function IsClosedCurve() As Boolean
            Return True
        End Function

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "a circle can't be exploded")
        End Sub

        Friend Overrides Function Segs() As List(Of Seg)
            Return New List(Of Seg) From {Seg.Arc(mCenter, mRadius, mNormal, 0, TwoPi, 0, TwoPi)}
        End Function

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            If pieces.Count = 1 AndAlso pieces(0).IsArc Then
                Dim sg = pieces(0)
                If closed AndAlso Math.Abs(Math.Abs(sg.Sweep) - TwoPi) < 0.000000001 Then Return New Circle(sg.C.P(), sg.N.V(), sg.R)
                Return Arc.OfSeg(sg)
            End If
            Return Polyline.OfSegs(pieces, closed)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim sg = Segs()(0).Transformed(transform)
            mCenter = sg.C
            mRadius = sg.R
            mNormal = sg.N
        End Sub

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            stretchPoints.Add(mCenter.P())
        End Sub
    End Class

    Public Class Arc
        Inherits Curve

        Friend mCenter As V3
        Friend mRadius As Double
        Friend mNormal As V3 = V3.ZAxis
        Friend mStartAngle As Double, mEndAngle As Double

        Public Sub New()
        End Sub

        Public Sub New(center As Point3d, radius As Double, startAngle As Double, endAngle As Double)
            mCenter = V3.Of(center)
            mRadius = radius
            mStartAngle = NormAngle(startAngle)
            mEndAngle = NormAngle(endAngle)
        End Sub

        Public Sub New(center As Point3d, normal As Vector3d, radius As Double, startAngle As Double, endAngle As Double)
            Me.New(center, radius, startAngle, endAngle)
            mNormal = V3.Of(normal).Unit()
        End Sub

        ''' <summary>The arc of a piece (turned to run counter-clockwise about its normal).</summary>
        Friend Shared Function OfSeg(sg As Seg) As Arc
            Dim a As New Arc With {.mCenter = sg.C, .mRadius = sg.R, .mNormal = sg.N}
            If sg.Sweep >= 0 Then
                a.mStartAngle = NormAngle(sg.A0)
                a.mEndAngle = NormAngle(sg.A0 + sg.Sweep)
            Else
                a.mStartAngle = NormAngle(sg.A0 + sg.Sweep)
                a.mEndAngle = NormAngle(sg.A0)
            End If
            Return a
        End Function

        Public Property Center As Point3d
            Get
                Return mCenter.P()
            End Get
            Set(value As Point3d)
                mCenter = V3.Of(value)
            End Set
        End Property

        Public Property Radius As Double
            Get
                Return mRadius
            End Get
            Set(value As Double)
                mRadius = value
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

        Public Property StartAngle As Double
            Get
                Return mStartAngle
            End Get
            Set(value As Double)
                mStartAngle = NormAngle(value)
            End Set
        End Property

        Public ReadOnly Property TotalAngle As Double
            Get
                Dim sw = NormAngle(mEndAngle - mStartAngle)
                Return If(sw = 0, TwoPi, sw)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return TotalAngle * mRadius
            End Get
        End Property

        Friend Overrides Function Segs() As List(Of Seg)
            Return New List(Of Seg) From {Seg.Arc(mCenter, mRadius, mNormal, mStartAngle, TotalAngle, mStartAngle, mStartAngle + TotalAngle)}
        End Function

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            If pieces.Count = 1 AndAlso pieces(0).IsArc Then Return OfSeg(pieces(0))
            Return Polyline.OfSegs(pieces, closed)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim a = OfSeg(Segs()(0).Transformed(transform))
            mCenter = a.mCenter : mRadius = a.mRadius : mNormal = a.mNormal
            mStartAngle = a.mStartAngle : mEndAngle = a.mEndAngle
        End Sub

        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "an arc can't be exploded")
        End Sub
    End Class

    ''' <summary>A vertex of a light-weight polyline in its object coordinate system.</summary>
    Friend Structure PolyVertex
        Public X As Double, Y As Double, Bulge As Double, StartWidth As Double, EndWidth As Double
    End Structure

    ''' <summary>Light-weight polyline: 2D vertices with bulges at one elevation.</summary>
    Public Class Polyline
        Inherits Curve

        Friend mVerts As New List(Of PolyVertex)
        Friend mClosed As Boolean
        Friend mElevation As Double
        Friend mNormal As V3 = V3.ZAxis

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The vertex count is ignored here, while the library constructor only reserves room for
        ''' that many vertices, so both start with no vertices.
        ''' </summary>
        Public Sub New(vertices As Integer)
        End Sub

        ''' <summary>A polyline through the ends of the pieces (arcs as bulges).</summary>
        Friend Shared Function OfSegs(pieces As List(Of Seg), closed As Boolean) As Polyline
            Dim pl As New Polyline()
            If pieces.Count = 0 Then Return pl
            Dim n = Offsets.ChainNormal(pieces)
            pl.mNormal = n
            pl.mElevation = ToOcs(n, pieces(0).A).Z
            For Each sg In pieces
                Dim q = ToOcs(n, sg.A)
                Dim b = 0.0
                If sg.IsArc Then b = Math.Tan(sg.Sweep * Math.Sign(sg.N.Dot(n)) / 4)
                pl.mVerts.Add(New PolyVertex With {.X = q.X, .Y = q.Y, .Bulge = b})
            Next
            Dim lastPt = pieces(pieces.Count - 1).B
            If closed AndAlso lastPt.Dist(pieces(0).A) < 0.000000001 Then
                pl.mClosed = True
            Else
                Dim q = ToOcs(n, lastPt)
                pl.mVerts.Add(New PolyVertex With {.X = q.X, .Y = q.Y})
                pl.mClosed = closed
            End If
            Return pl
        End Function

        Friend mPlinegen As Boolean
        Friend mThickness As Double

        ''' <summary>Linetype pattern generated along the whole polyline (not per segment).</summary>
        Public Property Plinegen As Boolean
            Get
                Return mPlinegen
            End Get
            Set(value As Boolean)
                mPlinegen = value
            End Set
        End Property

        Public Property Thickness As Double
            Get
                Return mThickness
            End Get
            Set(value As Double)
                mThickness = value
            End Set
        End Property

        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return mVerts.Count
            End Get
        End Property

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

        Public ReadOnly Property Length As Double
            Get
                Return TotalLength()
            End Get
        End Property

        Private Sub CheckIndex(index As Integer, count As Integer)
            If index < 0 OrElse index >= count Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidIndex, "vertex index out of range")
        End Sub

        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            CheckIndex(index, mVerts.Count + 1)
            mVerts.Insert(index, New PolyVertex With {.X = pt.X, .Y = pt.Y, .Bulge = bulge, .StartWidth = startWidth, .EndWidth = endWidth})
        End Sub

        Public Function GetPoint2dAt(index As Integer) As Point2d
            CheckIndex(index, mVerts.Count)
            Return New Point2d(mVerts(index).X, mVerts(index).Y)
        End Function

        Public Function GetPoint3dAt(index As Integer) As Point3d
            CheckIndex(index, mVerts.Count)
            Return VertexWcs(index).P()
        End Function

        Public Sub SetPointAt(index As Integer, pt As Point2d)
            CheckIndex(index, mVerts.Count)
            Dim v = mVerts(index)
            v.X = pt.X : v.Y = pt.Y
            mVerts(index) = v
        End Sub

        Public Function GetBulgeAt(index As Integer) As Double
            CheckIndex(index, mVerts.Count)
            Return mVerts(index).Bulge
        End Function

        Friend Function VertexWcs(i As Integer) As V3
            Return FromOcs(mNormal, mVerts(i).X, mVerts(i).Y, mElevation)
        End Function

        Friend Overrides Function Segs() As List(Of Seg)
            Dim res As New List(Of Seg)
            Dim n = mVerts.Count
            If n < 2 Then Return res
            Dim last = If(mClosed, n - 1, n - 2)
            For i = 0 To last
                Dim j = (i + 1) Mod n
                res.Add(Seg.FromBulge(VertexWcs(i), VertexWcs(j), mVerts(i).Bulge, mNormal, i, i + 1))
            Next
            Return res
        End Function

        Public Overrides ReadOnly Property Area As Double
            Get
                If mVerts.Count < 2 Then Return 0
                Return MyBase.Area
            End Get
        End Property

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            Return OfSegs(pieces, closed)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim o As V3, ex As V3, ey As V3, ez As V3
            Decompose(transform, o, ex, ey, ez)
            Dim mirror = Determinant(ex, ey, ez) < 0
            Dim pts = Enumerable.Range(0, mVerts.Count).Select(Function(i) VertexWcs(i).ToTransformed(transform)).ToList()
            Dim n2 = mNormal.VecTransformed(transform).Unit()
            Dim w = ex.Length()
            mNormal = n2
            For i = 0 To mVerts.Count - 1
                Dim q = ToOcs(n2, pts(i))
                Dim v = mVerts(i)
                v.X = q.X : v.Y = q.Y
                If mirror Then v.Bulge = -v.Bulge
                v.StartWidth *= w : v.EndWidth *= w
                mVerts(i) = v
                If i = 0 Then mElevation = q.Z
            Next
        End Sub
    End Class
End Namespace
