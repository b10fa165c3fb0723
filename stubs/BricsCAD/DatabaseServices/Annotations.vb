' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): the other entities of the in-memory
' drawing: hatches (loops kept as bulged polygons), dimensions (aligned, rotated, ordinate; the
' measurement is computed from their points), 3D faces, paper space viewports and splines (kept
' as their fit points).
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    <Flags>
    Public Enum HatchLoopTypes
        [Default] = 0
        External = 1
        Polyline = 2
        ''' <summary>
        ''' The library's HatchLoopTypes also has further flags, such as Derived (4) and Textbox
        ''' (8), which this stub leaves out.
        ''' </summary>
        Outermost = 16
    End Enum

    Public Enum HatchPatternType
        ''' <summary>
        ''' The library's HatchPatternType also has UserDefined (0) and CustomDefined (2); this stub
        ''' offers only PreDefined.
        ''' </summary>
        PreDefined = 1
    End Enum

    Public Enum HatchStyle
        ''' <summary>
        ''' The library's HatchStyle also has Outer (1) and Ignore (2); this stub offers only
        ''' Normal.
        ''' </summary>
        Normal = 0
    End Enum

    Public Class BulgeVertex
        Private mVertex As Point2d
        Private mBulge As Double

        Public Sub New(vertex As Point2d, bulge As Double)
            mVertex = vertex
            mBulge = bulge
        End Sub

        Public Property Vertex As Point2d
            Get
                Return mVertex
            End Get
            Set(value As Point2d)
                mVertex = value
            End Set
        End Property

        Public Property Bulge As Double
            Get
                Return mBulge
            End Get
            Set(value As Double)
                mBulge = value
            End Set
        End Property
    End Class

    Public Class BulgeVertexCollection
        Inherits System.Collections.ObjectModel.Collection(Of BulgeVertex)
    End Class

    ''' <summary>A boundary loop of a hatch: a closed polygon with bulges in the hatch's plane.</summary>
    Public Class HatchLoop
        Implements ICloneable

        Friend mType As HatchLoopTypes
        Friend mVerts As New List(Of PolyVertex)

        Friend Sub New()
        End Sub

        Public ReadOnly Property LoopType As HatchLoopTypes
            Get
                Return mType
            End Get
        End Property

        ''' <summary>The stand-in keeps every loop as a polygon with bulges.</summary>
        Public ReadOnly Property IsPolyline As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Polyline As BulgeVertexCollection
            Get
                Dim c As New BulgeVertexCollection
                For Each v In mVerts
                    c.Add(New BulgeVertex(New Point2d(v.X, v.Y), v.Bulge))
                Next
                Return c
            End Get
        End Property

        ''' <summary>Empty: the loop is a polygon (see Polyline).</summary>
        Public ReadOnly Property Curves As Curve2dCollection
            Get
                Return New Curve2dCollection()
            End Get
        End Property

        Public Function Clone() As Object Implements ICloneable.Clone
            Return New HatchLoop With {.mType = mType, .mVerts = New List(Of PolyVertex)(mVerts)}
        End Function
    End Class

    Public Class Hatch
        Inherits Entity

        Friend mLoops As New List(Of HatchLoop)
        Friend mPatternType As HatchPatternType = HatchPatternType.PreDefined
        Friend mPatternName As String = "SOLID"
        Friend mStyle As HatchStyle = HatchStyle.Normal
        Friend mAssociative As Boolean
        Friend mNormal As V3 = V3.ZAxis
        Friend mElevation As Double

        Public Sub New()
        End Sub

        Public Sub SetHatchPattern(patType As HatchPatternType, patName As String)
            mPatternType = patType
            mPatternName = patName
        End Sub

        Public ReadOnly Property PatternName As String
            Get
                Return mPatternName
            End Get
        End Property

        Public Property HatchStyle As HatchStyle
            Get
                Return mStyle
            End Get
            Set(value As HatchStyle)
                mStyle = value
            End Set
        End Property

        Public Property Associative As Boolean
            Get
                Return mAssociative
            End Get
            Set(value As Boolean)
                mAssociative = value
            End Set
        End Property

        Public ReadOnly Property NumberOfLoops As Integer
            Get
                Return mLoops.Count
            End Get
        End Property

        Public Function GetLoopAt(loopIndex As Integer) As HatchLoop
            If loopIndex < 0 OrElse loopIndex >= mLoops.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidIndex)
            Return DirectCast(mLoops(loopIndex).Clone(), HatchLoop)
        End Function

        ''' <summary>A loop from closed curves of the drawing (their pieces, in the hatch's plane).</summary>
        Public Sub AppendLoop(loopType As HatchLoopTypes, dbObjIds As ObjectIdCollection)
            ' In the library, a loop built from boundary objects that are not polylines is an edge
            ' loop, read through Curves with IsPolyline false. This stub turns every piece into a
            ' bulged vertex and always adds the Polyline flag, so callers never see the edge form.
            Dim lp As New HatchLoop With {.mType = loopType Or HatchLoopTypes.Polyline}
            For Each oid In dbObjIds
                Dim e = TryCast(oid.Target, Entity)
                If e Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "boundary object not found")
                Dim segs = e.CurveSegs()
                If segs.Count = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "boundary object is no curve")
                For Each sg In segs
                    Dim q = ToOcs(mNormal, sg.A)
                    Dim b = If(sg.IsArc, Math.Tan(sg.Sweep * Math.Sign(sg.N.Dot(mNormal)) / 4), 0.0)
                    If Math.Abs(Math.Abs(sg.Sweep) - TwoPi) < 0.000000001 Then
                        ' a whole circle: two half circles
                        Dim half = Seg.Arc(sg.C, sg.R, sg.N, sg.A0, sg.Sweep / 2, 0, 1)
                        lp.mVerts.Add(New PolyVertex With {.X = q.X, .Y = q.Y, .Bulge = Math.Sign(b) * 1.0})
                        Dim qm = ToOcs(mNormal, half.At(1))
                        lp.mVerts.Add(New PolyVertex With {.X = qm.X, .Y = qm.Y, .Bulge = Math.Sign(b) * 1.0})
                    Else
                        lp.mVerts.Add(New PolyVertex With {.X = q.X, .Y = q.Y, .Bulge = b})
                    End If
                    mElevation = q.Z
                Next
            Next
            mLoops.Add(lp)
        End Sub

        ''' <summary>A loop from polygon vertices and their bulges.</summary>
        Public Sub AppendLoop(loopType As HatchLoopTypes, vertices As Point2dCollection, bulges As DoubleCollection)
            Dim lp As New HatchLoop With {.mType = loopType Or HatchLoopTypes.Polyline}
            Dim i = 0
            For Each p As Point2d In vertices
                Dim b = If(bulges IsNot Nothing AndAlso i < bulges.Count, bulges(i), 0.0)
                lp.mVerts.Add(New PolyVertex With {.X = p.X, .Y = p.Y, .Bulge = b})
                i += 1
            Next
            ' a closing vertex equal to the first is dropped
            If lp.mVerts.Count > 1 AndAlso Math.Abs(lp.mVerts(0).X - lp.mVerts(lp.mVerts.Count - 1).X) < 0.000000001 AndAlso Math.Abs(lp.mVerts(0).Y - lp.mVerts(lp.mVerts.Count - 1).Y) < 0.000000001 Then
                lp.mVerts.RemoveAt(lp.mVerts.Count - 1)
            End If
            mLoops.Add(lp)
        End Sub

        ''' <summary>Checks the loops (the stand-in draws no pattern lines).</summary>
        Public Sub EvaluateHatch(underEstimateNumLines As Boolean)
            ' The underEstimateNumLines argument is ignored in this stub.
            For Each lp In mLoops
                If lp.mVerts.Count < 2 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "hatch loop with less than two vertices")
            Next
        End Sub

        Private Function LoopSegs(lp As HatchLoop) As List(Of Seg)
            Dim res As New List(Of Seg)
            Dim n = lp.mVerts.Count
            For i = 0 To n - 1
                Dim a = lp.mVerts(i), b = lp.mVerts((i + 1) Mod n)
                res.Add(Seg.FromBulge(FromOcs(mNormal, a.X, a.Y, mElevation), FromOcs(mNormal, b.X, b.Y, mElevation), a.Bulge, mNormal, i, i + 1))
            Next
            Return res
        End Function

        Friend Overrides Function CurveSegs() As List(Of Seg)
            Dim res As New List(Of Seg)
            For Each lp In mLoops
                res.AddRange(LoopSegs(lp))
            Next
            Return res
        End Function

        ''' <summary>Area of the outer loops less the area of the loops inside them (by nesting depth).</summary>
        Public ReadOnly Property Area As Double
            Get
                Dim polys = mLoops.Select(Function(l) Polyline.OfSegs(LoopSegs(l), True)).ToList()
                Dim total = 0.0
                For i = 0 To polys.Count - 1
                    If polys(i).NumberOfVertices < 2 Then Continue For
                    Dim p0 = polys(i).GetPoint2dAt(0)
                    Dim depth = 0
                    For j = 0 To polys.Count - 1
                        If j <> i AndAlso Inside(polys(j), p0.X, p0.Y) Then depth += 1
                    Next
                    total += If(depth Mod 2 = 0, 1, -1) * polys(i).Area
                Next
                Return total
            End Get
        End Property

        Private Shared Function Inside(pl As Polyline, x As Double, y As Double) As Boolean
            Dim n = pl.NumberOfVertices, c = False
            For i = 0 To n - 1
                Dim a = pl.GetPoint2dAt(i), b = pl.GetPoint2dAt((i + 1) Mod n)
                If ((a.Y > y) <> (b.Y > y)) AndAlso x < (b.X - a.X) * (y - a.Y) / (b.Y - a.Y) + a.X Then c = Not c
            Next
            Return c
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Return SegExtents(CurveSegs())
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim newLoops As New List(Of HatchLoop)
            Dim n2 = mNormal.VecTransformed(transform).Unit()
            For Each lp In mLoops
                Dim segs = LoopSegs(lp).Select(Function(s) s.Transformed(transform)).ToList()
                Dim nl As New HatchLoop With {.mType = lp.mType}
                For Each sg In segs
                    Dim q = ToOcs(n2, sg.A)
                    nl.mVerts.Add(New PolyVertex With {.X = q.X, .Y = q.Y, .Bulge = If(sg.IsArc, Math.Tan(sg.Sweep * Math.Sign(sg.N.Dot(n2)) / 4), 0.0)})
                    mElevation = q.Z
                Next
                newLoops.Add(nl)
            Next
            mLoops = newLoops
            mNormal = n2
        End Sub
    End Class

    Public MustInherit Class Dimension
        Inherits Entity

        Friend mStyle As String = "Standard"
        Friend mText As String = ""
        Friend mTextPos As V3
        Friend mTextRotation As Double
        Friend mDimscale As Double = Double.NaN
        Friend mNormal As V3 = V3.ZAxis

        Protected Sub InitStyle(dimStyle As ObjectId)
            Dim r = TryCast(dimStyle.Target, DimStyleTableRecord)
            If r IsNot Nothing Then mStyle = r.Name
        End Sub

        Public Property DimensionStyle As ObjectId
            Get
                Dim db = If(mDb, HostApplicationServices.WorkingDatabase)
                If db Is Nothing Then Return ObjectId.Null
                Return db.SymbolId(db.DimStyleTableId, mStyle)
            End Get
            Set(value As ObjectId)
                InitStyle(value)
            End Set
        End Property

        Public Property DimensionText As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = If(value, "")
            End Set
        End Property

        Public Property TextPosition As Point3d
            Get
                Return mTextPos.P()
            End Get
            Set(value As Point3d)
                mTextPos = V3.Of(value)
            End Set
        End Property

        Public Property TextRotation As Double
            Get
                Return mTextRotation
            End Get
            Set(value As Double)
                mTextRotation = value
            End Set
        End Property

        ''' <summary>The dimension's own scale, or its style's.</summary>
        Public Property Dimscale As Double
            Get
                If Not Double.IsNaN(mDimscale) Then Return mDimscale
                Dim r = TryCast(DimensionStyle.Target, DimStyleTableRecord)
                Return If(r Is Nothing, 1.0, r.Dimscale)
            End Get
            Set(value As Double)
                mDimscale = value
            End Set
        End Property

        Public MustOverride ReadOnly Property Measurement As Double

        Friend MustOverride Function DefPoints() As List(Of V3)
        Friend MustOverride Sub SetDefPoints(pts As List(Of V3))

        Public Overrides Sub TransformBy(transform As Matrix3d)
            SetDefPoints(DefPoints().Select(Function(p) p.ToTransformed(transform)).ToList())
            mTextPos = mTextPos.ToTransformed(transform)
            mNormal = mNormal.VecTransformed(transform).Unit()
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Dim l = DefPoints()
            l.Add(mTextPos)
            Return l
        End Function

        Friend Overrides Function CurveSegs() As List(Of Seg)
            Dim p = DefPoints()
            Dim res As New List(Of Seg)
            For i = 0 To p.Count - 2
                res.Add(Seg.Line(p(i), p(i + 1), i, i + 1))
            Next
            Return res
        End Function
    End Class

    Public Class AlignedDimension
        Inherits Dimension

        Friend mX1 As V3, mX2 As V3, mDimLine As V3

        Public Sub New()
        End Sub

        Public Sub New(xLine1Point As Point3d, xLine2Point As Point3d, dimLinePoint As Point3d, dimText As String, dimStyle As ObjectId)
            mX1 = V3.Of(xLine1Point) : mX2 = V3.Of(xLine2Point) : mDimLine = V3.Of(dimLinePoint)
            mText = If(dimText, "")
            InitStyle(dimStyle)
            mTextPos = (mX1 + mX2) * 0.5 + (mDimLine - mX1) - (mX2 - mX1).Unit() * (mDimLine - mX1).Dot((mX2 - mX1).Unit())
        End Sub

        ''' <summary>Distance of the two points in the dimension's plane.</summary>
        Public Overrides ReadOnly Property Measurement As Double
            Get
                Dim a = ToOcs(mNormal, mX1), b = ToOcs(mNormal, mX2)
                Return Math.Sqrt((a.X - b.X) ^ 2 + (a.Y - b.Y) ^ 2)
            End Get
        End Property

        Friend Overrides Function DefPoints() As List(Of V3)
            Return New List(Of V3) From {mX1, mX2, mDimLine}
        End Function

        Friend Overrides Sub SetDefPoints(pts As List(Of V3))
            mX1 = pts(0) : mX2 = pts(1) : mDimLine = pts(2)
        End Sub
    End Class

    Public Class OrdinateDimension
        Inherits Dimension

        Friend mUseX As Boolean
        Friend mDefining As V3, mLeaderEnd As V3, mOrigin As V3
        Friend mXAxis As V3 = New V3(1, 0, 0) ' the UCS X axis at creation: the axes measured along

        Public Sub New()
        End Sub

        Public Sub New(useXAxis As Boolean, definingPoint As Point3d, leaderEndPoint As Point3d, dimText As String, dimStyle As ObjectId)
            mUseX = useXAxis
            mDefining = V3.Of(definingPoint) : mLeaderEnd = V3.Of(leaderEndPoint)
            mText = If(dimText, "")
            InitStyle(dimStyle)
            mTextPos = mLeaderEnd
        End Sub

        Public Property Origin As Point3d
            Get
                Return mOrigin.P()
            End Get
            Set(value As Point3d)
                mOrigin = V3.Of(value)
            End Set
        End Property

        ''' <summary>The X (or Y) distance of the defining point from the origin, along the axes of the UCS it was made in.</summary>
        Public Overrides ReadOnly Property Measurement As Double
            Get
                Dim d = mDefining - mOrigin
                Return Math.Abs(d.Dot(If(mUseX, mXAxis, mNormal.Cross(mXAxis).Unit())))
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            MyBase.TransformBy(transform)
            mXAxis = mXAxis.VecTransformed(transform).Unit()
        End Sub

        Friend Overrides Function DefPoints() As List(Of V3)
            Return New List(Of V3) From {mDefining, mLeaderEnd, mOrigin}
        End Function

        Friend Overrides Sub SetDefPoints(pts As List(Of V3))
            mDefining = pts(0) : mLeaderEnd = pts(1) : mOrigin = pts(2)
        End Sub

        Friend Overrides Function CurveSegs() As List(Of Seg)
            Return New List(Of Seg) From {Seg.Line(mDefining, mLeaderEnd, 0, 1)}
        End Function
    End Class

    ''' <summary>A 3D face of three or four corners.</summary>
    Public Class Face
        Inherits Entity

        Friend mCorners As New List(Of V3) From {V3.Zero, V3.Zero, V3.Zero, V3.Zero}
        Friend mEdgeVisible As New List(Of Boolean) From {True, True, True, True}

        Public Sub New()
        End Sub

        Public Sub New(pt0 As Point3d, pt1 As Point3d, pt2 As Point3d, pt3 As Point3d, edge1Visibility As Boolean, edge2Visibility As Boolean, edge3Visibility As Boolean, edge4Visibility As Boolean)
            mCorners = New List(Of V3) From {V3.Of(pt0), V3.Of(pt1), V3.Of(pt2), V3.Of(pt3)}
            mEdgeVisible = New List(Of Boolean) From {edge1Visibility, edge2Visibility, edge3Visibility, edge4Visibility}
        End Sub

        Public Function GetVertexAt(vertexIndex As Short) As Point3d
            If vertexIndex < 0 OrElse vertexIndex > 3 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidIndex)
            Return mCorners(vertexIndex).P()
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            mCorners = mCorners.Select(Function(p) p.ToTransformed(transform)).ToList()
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Return mCorners
        End Function

        Friend Overrides Function CurveSegs() As List(Of Seg)
            Dim res As New List(Of Seg)
            For i = 0 To 3
                If mCorners(i).Dist(mCorners((i + 1) Mod 4)) > 0 Then res.Add(Seg.Line(mCorners(i), mCorners((i + 1) Mod 4), i, i + 1))
            Next
            Return res
        End Function

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            For Each p In mCorners
                stretchPoints.Add(p.P())
            Next
        End Sub
    End Class

    ''' <summary>A window of a paper space layout onto model space.</summary>
    Public Class Viewport
        Inherits Entity

        Friend mCenter As V3
        Friend mWidth As Double, mHeight As Double
        Friend mViewCenter As V3
        Friend mViewTarget As V3
        Friend mViewDirection As V3 = V3.ZAxis
        Friend mTwist As Double
        Friend mCustomScale As Double = 1
        Friend mOn As Boolean
        Friend mLocked As Boolean
        Friend mGridOn As Boolean
        Friend mAnnoScale As String = ""
        Friend mFrozen As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Property CenterPoint As Point3d
            Get
                Return mCenter.P()
            End Get
            Set(value As Point3d)
                mCenter = V3.Of(value)
            End Set
        End Property

        Public Property Width As Double
            Get
                Return mWidth
            End Get
            Set(value As Double)
                mWidth = value
            End Set
        End Property

        Public Property Height As Double
            Get
                Return mHeight
            End Get
            Set(value As Double)
                mHeight = value
            End Set
        End Property

        Public Property ViewCenter As Point2d
            Get
                Return New Point2d(mViewCenter.X, mViewCenter.Y)
            End Get
            Set(value As Point2d)
                mViewCenter = New V3(value.X, value.Y, 0)
            End Set
        End Property

        Public Property ViewTarget As Point3d
            Get
                Return mViewTarget.P()
            End Get
            Set(value As Point3d)
                mViewTarget = V3.Of(value)
            End Set
        End Property

        Public Property ViewDirection As Vector3d
            Get
                Return mViewDirection.V()
            End Get
            Set(value As Vector3d)
                mViewDirection = V3.Of(value)
            End Set
        End Property

        Public Property TwistAngle As Double
            Get
                Return mTwist
            End Get
            Set(value As Double)
                mTwist = value
            End Set
        End Property

        ''' <summary>Paper units per model unit.</summary>
        Public Property CustomScale As Double
            Get
                Return mCustomScale
            End Get
            Set(value As Double)
                mCustomScale = value
            End Set
        End Property

        Public Property [On] As Boolean
            Get
                Return mOn
            End Get
            Set(value As Boolean)
                mOn = value
            End Set
        End Property

        Public Property GridOn As Boolean
            Get
                Return mGridOn
            End Get
            Set(value As Boolean)
                mGridOn = value
            End Set
        End Property

        Public Property AnnotationScale As AnnotationScale
            Get
                Dim db = If(mDb, HostApplicationServices.WorkingDatabase)
                Dim name = If(mAnnoScale.Length > 0, mAnnoScale, If(db Is Nothing, "", db.hCannoscale))
                If db Is Nothing Then Return Nothing
                Return db.mScales.FirstOrDefault(Function(s) String.Equals(s.mName, name, StringComparison.OrdinalIgnoreCase))
            End Get
            Set(value As AnnotationScale)
                mAnnoScale = If(value Is Nothing, "", value.Name)
            End Set
        End Property

        Public Sub FreezeLayersInViewport(layerIds As IEnumerator)
            Do While layerIds.MoveNext()
                Dim id = DirectCast(layerIds.Current, ObjectId)
                If Not mFrozen.Contains(id) Then mFrozen.Add(id)
            Loop
        End Sub

        Public Sub ThawLayersInViewport(layerIds As IEnumerator)
            Do While layerIds.MoveNext()
                mFrozen.Remove(DirectCast(layerIds.Current, ObjectId))
            Loop
        End Sub

        Public Sub ThawAllLayersInViewport()
            mFrozen.Clear()
        End Sub

        Public Function IsLayerFrozenInViewport(layerId As ObjectId) As Boolean
            Return mFrozen.Contains(layerId)
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim w = New V3(1, 0, 0).VecTransformed(transform).Length()
            mCenter = mCenter.ToTransformed(transform)
            mWidth *= w : mHeight *= w
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Dim dx = New V3(mWidth / 2, 0, 0), dy = New V3(0, mHeight / 2, 0)
            Return {mCenter - dx - dy, mCenter + dx + dy}
        End Function

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mFrozen = mFrozen.Select(map).Where(Function(i) Not i.IsNull).ToList()
        End Sub
    End Class

    ''' <summary>A spline, kept as its fit points (its pieces are the chords between them).</summary>
    Public Class Spline
        Inherits Curve

        Friend mFit As New List(Of V3)
        Friend mClosed As Boolean

        Public Sub New()
        End Sub

        Friend Overrides Function Segs() As List(Of Seg)
            Dim res As New List(Of Seg)
            For i = 0 To mFit.Count - 2
                res.Add(Seg.Line(mFit(i), mFit(i + 1), i, i + 1))
            Next
            Return res
        End Function

        Friend Overrides Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve
            Dim s As New Spline With {.mClosed = closed}
            For Each sg In pieces
                s.mFit.Add(sg.A)
            Next
            If pieces.Count > 0 Then s.mFit.Add(pieces(pieces.Count - 1).B)
            Return s
        End Function

        Public Overrides Sub TransformBy(transform As Matrix3d)
            mFit = mFit.Select(Function(p) p.ToTransformed(transform)).ToList()
        End Sub

        Friend Overrides Function IsClosedCurve() As Boolean
            Return mClosed
        End Function
    End Class
End Namespace
