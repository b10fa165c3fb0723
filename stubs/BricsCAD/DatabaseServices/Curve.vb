' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): Curve, the base of lines, arcs,
' circles and polylines of the in-memory drawing. Every curve is a chain of line and arc pieces
' (Seg) with parameters; points, distances, parameters, derivatives, nearest points, offsets,
' splits and projections are computed on that chain.
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public MustInherit Class Curve
        Inherits Entity

        ''' <summary>The pieces of the curve in parameter order.</summary>
        Friend MustOverride Function Segs() As List(Of Seg)

        ''' <summary>A curve of the same kind made of the given pieces (for splits and projections).</summary>
        Friend MustOverride Function FromSegs(pieces As List(Of Seg), closed As Boolean) As Curve

        Friend Overrides Function CurveSegs() As List(Of Seg)
            Return Segs()
        End Function

        Friend Function NonEmptySegs() As List(Of Seg)
            Dim s = Segs()
            If s.Count = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.DegenerateGeometry, "curve has no geometry")
            Return s
        End Function

        Public Overridable Property StartPoint As Point3d
            Get
                Return NonEmptySegs()(0).At(0).P()
            End Get
            Set(value As Point3d)
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable)
            End Set
        End Property

        Public Overridable Property EndPoint As Point3d
            Get
                Dim s = NonEmptySegs()
                Return s(s.Count - 1).At(1).P()
            End Get
            Set(value As Point3d)
                Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable)
            End Set
        End Property

        Public ReadOnly Property StartParam As Double
            Get
                Return NonEmptySegs()(0).P0
            End Get
        End Property

        Public ReadOnly Property EndParam As Double
            Get
                Dim s = NonEmptySegs()
                Return s(s.Count - 1).P1
            End Get
        End Property

        Public ReadOnly Property Closed As Boolean
            Get
                Return IsClosedCurve()
            End Get
        End Property

        ''' <summary>Whether the curve is closed (a polyline: its closed flag).</summary>
        Friend Overridable Function IsClosedCurve() As Boolean
            Return False
        End Function

        ''' <summary>Length of the whole curve.</summary>
        Friend Function TotalLength() As Double
            Return Segs().Sum(Function(s) s.Length)
        End Function

        ''' <summary>Area that the curve encloses (closed by its chord), in its own plane.</summary>
        Public Overridable ReadOnly Property Area As Double
            Get
                Dim s = Segs()
                If s.Count = 0 Then Return 0
                Dim n = PlaneNormal(s)
                Dim a = 0.0
                For Each sg In s
                    Dim p = ToOcs(n, sg.At(0)), q = ToOcs(n, sg.At(1))
                    a += (p.X * q.Y - q.X * p.Y) / 2
                    If sg.IsArc Then
                        Dim th = Math.Abs(sg.Sweep)
                        Dim segA = sg.R * sg.R * (th - Math.Sin(th)) / 2
                        a += If(sg.N.Dot(n) * sg.Sweep > 0, segA, -segA)
                    End If
                Next
                Dim l = s(s.Count - 1).At(1) : Dim f = s(0).At(0)
                Dim pl = ToOcs(n, l), pf = ToOcs(n, f)
                a += (pl.X * pf.Y - pf.X * pl.Y) / 2
                Return Math.Abs(a)
            End Get
        End Property

        Private Shared Function PlaneNormal(s As List(Of Seg)) As V3
            For Each sg In s
                If sg.IsArc Then Return sg.N
            Next
            Dim pts = s.Select(Function(x) x.At(0)).ToList()
            pts.Add(s(s.Count - 1).At(1))
            Dim n = V3.Zero
            For i = 0 To pts.Count - 1
                Dim a = pts(i), b = pts((i + 1) Mod pts.Count)
                n += New V3((a.Y - b.Y) * (a.Z + b.Z), (a.Z - b.Z) * (a.X + b.X), (a.X - b.X) * (a.Y + b.Y))
            Next
            If n.Length() < 1.0E-12 Then Return V3.ZAxis
            n = n.Unit()
            Return If(n.Z < 0, -n, n)
        End Function

        '--- parameters, points, distances -------------------------------------------------------------

        Private Function SegOfParam(p As Double, ByRef frac As Double) As Seg
            Return SegOfParam(NonEmptySegs(), p, frac)
        End Function

        Private Shared Function SegOfParam(s As List(Of Seg), p As Double, ByRef frac As Double) As Seg
            If s.Count = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.DegenerateGeometry, "curve has no geometry")
            Dim tol = 0.0000000001 * Math.Max(1, Math.Abs(p))
            If p < s(0).P0 - tol OrElse p > s(s.Count - 1).P1 + tol Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "parameter out of range")
            For Each sg In s
                If p <= sg.P1 + tol Then
                    frac = If(sg.P1 = sg.P0, 0, Math.Max(0, Math.Min(1, (p - sg.P0) / (sg.P1 - sg.P0))))
                    Return sg
                End If
            Next
            frac = 1
            Return s(s.Count - 1)
        End Function

        Public Function GetPointAtParameter(value As Double) As Point3d
            Dim f As Double
            Return SegOfParam(value, f).At(f).P()
        End Function

        Public Function GetParameterAtPoint(point As Point3d) As Double
            Dim p = V3.Of(point)
            Dim best As Seg = Nothing, bestF = 0.0, bestD = Double.MaxValue
            For Each sg In NonEmptySegs()
                Dim f = sg.ClosestFrac(p, False)
                Dim d = sg.At(f).Dist(p)
                If d < bestD Then bestD = d : best = sg : bestF = f
            Next
            If bestD > PointTol() Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "point is not on the curve")
            Return best.ParamAt(bestF)
        End Function

        Friend Function PointTol() As Double
            Dim size = 1.0
            For Each sg In Segs()
                size = Math.Max(size, Math.Max(Math.Abs(sg.A.X) + Math.Abs(sg.A.Y), Math.Abs(sg.B.X) + Math.Abs(sg.B.Y)))
            Next
            Return 0.00000001 * size
        End Function

        Public Function GetDistanceAtParameter(value As Double) As Double
            Dim f As Double
            Dim s = NonEmptySegs()
            Dim target = SegOfParam(s, value, f)
            Dim d = 0.0
            For Each sg In s
                If sg Is target Then Return d + sg.Length * f
                d += sg.Length
            Next
            Return d
        End Function

        Public Function GetParameterAtDistance(dist As Double) As Double
            Dim s = NonEmptySegs()
            Dim total = s.Sum(Function(x) x.Length)
            Dim tol = 0.0000000001 * Math.Max(1, total)
            If dist < -tol OrElse dist > total + tol Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "distance out of range")
            Dim d = 0.0
            For Each sg In s
                If dist <= d + sg.Length + tol OrElse sg Is s(s.Count - 1) Then
                    Dim f = If(sg.Length = 0, 0, Math.Max(0, Math.Min(1, (dist - d) / sg.Length)))
                    Return sg.ParamAt(f)
                End If
                d += sg.Length
            Next
            Return s(s.Count - 1).P1
        End Function

        Public Function GetPointAtDist(value As Double) As Point3d
            Return GetPointAtParameter(GetParameterAtDistance(value))
        End Function

        Public Function GetDistAtPoint(point As Point3d) As Double
            Return GetDistanceAtParameter(GetParameterAtPoint(point))
        End Function

        Public Function GetFirstDerivative(value As Double) As Vector3d
            Dim f As Double
            Dim sg = SegOfParam(value, f)
            Dim dp = sg.P1 - sg.P0
            If dp = 0 Then Return sg.Tangent(f).V()
            Return (sg.Tangent(f) * (1 / dp)).V()
        End Function

        Public Function GetFirstDerivative(point As Point3d) As Vector3d
            Return GetFirstDerivative(GetParameterAtPoint(point))
        End Function

        '--- nearest points -------------------------------------------------------------------------

        Public Function GetClosestPointTo(givenPoint As Point3d, extend As Boolean) As Point3d
            Dim p = V3.Of(givenPoint)
            Dim s = NonEmptySegs()
            Dim best = V3.Zero, bestD = Double.MaxValue
            For i = 0 To s.Count - 1
                Dim sg = s(i)
                Dim f = sg.ClosestFrac(p, extend AndAlso (s.Count = 1 OrElse Not sg.IsArc))
                If s.Count > 1 AndAlso extend AndAlso Not sg.IsArc Then
                    ' a chain is extended at its free ends only
                    If i > 0 Then f = Math.Max(0, f)
                    If i < s.Count - 1 Then f = Math.Min(1, f)
                End If
                Dim q = sg.At(f)
                Dim d = q.Dist(p)
                If d < bestD Then bestD = d : best = q
            Next
            Return best.P()
        End Function

        ''' <summary>The curve point nearest to the given point, both seen along a direction.</summary>
        Public Function GetClosestPointTo(givenPoint As Point3d, direction As Vector3d, extend As Boolean) As Point3d
            Dim dirV = V3.Of(direction).Unit()
            If dirV.Length() < 0.5 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "zero direction")
            Dim proj = Function(x As V3) x - dirV * x.Dot(dirV)
            Dim p = proj(V3.Of(givenPoint))
            Dim s = NonEmptySegs()
            Dim best = V3.Zero, bestD = Double.MaxValue
            For i = 0 To s.Count - 1
                Dim sg = s(i)
                Dim f As Double
                If Not sg.IsArc Then
                    Dim a = proj(sg.A), b = proj(sg.B)
                    Dim d = b - a
                    Dim l2 = d.Dot(d)
                    f = If(l2 < 1.0E-24, 0, (p - a).Dot(d) / l2)
                    Dim lo = If(extend AndAlso i = 0, Double.MinValue, 0.0)
                    Dim hi = If(extend AndAlso i = s.Count - 1, Double.MaxValue, 1.0)
                    f = Math.Max(lo, Math.Min(hi, f))
                ElseIf Math.Abs(Math.Abs(sg.N.Dot(dirV)) - 1) < 0.000000001 Then
                    Dim q = ToOcs(sg.N, V3.Of(givenPoint) - sg.C)
                    f = sg.FracOfAngle(Math.Atan2(q.Y, q.X), extend AndAlso s.Count = 1)
                Else
                    f = 0 : Dim bd = Double.MaxValue
                    For k = 0 To 720
                        Dim ff = k / 720.0
                        Dim dd = proj(sg.At(ff)).Dist(p)
                        If dd < bd Then bd = dd : f = ff
                    Next
                    Dim lo2 = Math.Max(0, f - 1 / 720.0), hi2 = Math.Min(1, f + 1 / 720.0)
                    For k = 0 To 60
                        Dim m1 = lo2 + (hi2 - lo2) / 3, m2 = hi2 - (hi2 - lo2) / 3
                        If proj(sg.At(m1)).Dist(p) < proj(sg.At(m2)).Dist(p) Then hi2 = m2 Else lo2 = m1
                    Next
                    f = (lo2 + hi2) / 2
                End If
                Dim pt = sg.At(f)
                Dim dist = proj(pt).Dist(p)
                If dist < bestD Then bestD = dist : best = pt
            Next
            Return best.P()
        End Function

        '--- derived curves -------------------------------------------------------------------------

        ''' <summary>Curves at a distance: positive to the right of the direction of travel (seen from the normal), outward for circles and arcs.</summary>
        Public Overridable Function GetOffsetCurves(offsetDist As Double) As DBObjectCollection
            Dim res As New DBObjectCollection
            Dim pieces = Offsets.OffsetChain(Segs(), offsetDist, Closed)
            If pieces IsNot Nothing AndAlso pieces.Count > 0 Then
                Dim c = FromSegs(pieces, Closed)
                c.SetPropertiesFrom(Me)
                res.Add(c)
            End If
            Return res
        End Function

        Public Function GetSplitCurves(params As DoubleCollection) As DBObjectCollection
            Dim l As New List(Of Double)
            For Each d In params
                l.Add(d)
            Next
            Return SplitAt(l)
        End Function

        Public Function GetSplitCurves(points As Point3dCollection) As DBObjectCollection
            Dim l As New List(Of Double)
            For Each p As Point3d In points
                l.Add(GetParameterAtPoint(GetClosestPointTo(p, False)))
            Next
            Return SplitAt(l)
        End Function

        Private Function SplitAt(params As List(Of Double)) As DBObjectCollection
            Dim s = NonEmptySegs()
            Dim p0 = s(0).P0, p1 = s(s.Count - 1).P1
            Dim tol = 0.000000001 * Math.Max(1, Math.Abs(p1))
            Dim cuts = params.Where(Function(p) p > p0 + tol AndAlso p < p1 - tol).Distinct().OrderBy(Function(p) p).ToList()
            Dim res As New DBObjectCollection
            Dim isClosed = Closed
            If isClosed AndAlso cuts.Count > 0 AndAlso Not TypeOf Me Is Circle Then
                ' a closed curve gives its last piece and its first piece as one
                Dim bounds As New List(Of Double)(cuts)
                For i = 0 To bounds.Count - 1
                    Dim a = bounds(i)
                    Dim b = If(i < bounds.Count - 1, bounds(i + 1), Double.NaN)
                    If Double.IsNaN(b) Then
                        Dim tail = SubSegs(s, a, p1)
                        tail.AddRange(SubSegs(s, p0, bounds(0)))
                        res.Add(Piece(tail))
                    Else
                        res.Add(Piece(SubSegs(s, a, b)))
                    End If
                Next
                Return res
            End If
            If TypeOf Me Is Circle AndAlso cuts.Count > 0 Then
                For i = 0 To cuts.Count - 1
                    Dim a = cuts(i)
                    Dim b = If(i < cuts.Count - 1, cuts(i + 1), cuts(0) + TwoPi)
                    res.Add(Piece(New List(Of Seg) From {ArcPart(s(0), a, b)}))
                Next
                Return res
            End If
            Dim bnd As New List(Of Double) From {p0}
            bnd.AddRange(cuts)
            bnd.Add(p1)
            For i = 0 To bnd.Count - 2
                res.Add(Piece(SubSegs(s, bnd(i), bnd(i + 1))))
            Next
            Return res
        End Function

        Private Function Piece(pieces As List(Of Seg)) As Curve
            Dim c = FromSegs(pieces, False)
            c.SetPropertiesFrom(Me)
            Return c
        End Function

        Private Shared Function ArcPart(sg As Seg, pa As Double, pb As Double) As Seg
            Dim fa = (pa - sg.P0) / (sg.P1 - sg.P0), fb = (pb - sg.P0) / (sg.P1 - sg.P0)
            Return Seg.Arc(sg.C, sg.R, sg.N, sg.A0 + sg.Sweep * fa, sg.Sweep * (fb - fa), pa, pb)
        End Function

        ''' <summary>The pieces between two parameters (cut where needed).</summary>
        Friend Shared Function SubSegs(s As List(Of Seg), pa As Double, pb As Double) As List(Of Seg)
            Dim res As New List(Of Seg)
            For Each sg In s
                If sg.P1 <= pa OrElse sg.P0 >= pb Then Continue For
                Dim a = Math.Max(pa, sg.P0), b = Math.Min(pb, sg.P1)
                If b - a < 1.0E-12 Then Continue For
                If sg.IsArc Then
                    res.Add(ArcPart(sg, a, b))
                Else
                    Dim fa = (a - sg.P0) / (sg.P1 - sg.P0), fb = (b - sg.P0) / (sg.P1 - sg.P0)
                    res.Add(Seg.Line(sg.At(fa), sg.At(fb), a, b))
                End If
            Next
            Return res
        End Function

        ''' <summary>The curve projected straight onto a plane.</summary>
        Public Function GetOrthoProjectedCurve(planeToProjectOn As Plane) As Curve
            Return GetProjectedCurve(planeToProjectOn, planeToProjectOn.Normal)
        End Function

        ''' <summary>The curve projected onto a plane along a direction.</summary>
        Public Function GetProjectedCurve(planeToProjectOn As Plane, projectionDirection As Vector3d) As Curve
            Dim n = V3.Of(planeToProjectOn.Normal).Unit()
            Dim o = V3.Of(planeToProjectOn.PointOnPlane)
            Dim d = V3.Of(projectionDirection).Unit()
            If Math.Abs(d.Dot(n)) < 0.000000001 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "direction parallel to the plane")
            Dim proj = Function(x As V3) x - d * ((x - o).Dot(n) / d.Dot(n))
            Dim res As New List(Of Seg)
            For Each sg In NonEmptySegs()
                If Not sg.IsArc Then
                    res.Add(Seg.Line(proj(sg.A), proj(sg.B), sg.P0, sg.P1))
                ElseIf Math.Abs(Math.Abs(sg.N.Dot(n)) - 1) < 0.000000001 AndAlso Math.Abs(Math.Abs(d.Dot(n)) - 1) < 0.000000001 Then
                    ' arc parallel to the plane, projected straight: the same arc moved
                    Dim c2 = proj(sg.C)
                    Dim a2 = proj(sg.A)
                    Dim q = ToOcs(sg.N, a2 - c2)
                    res.Add(Seg.Arc(c2, sg.R, sg.N, Math.Atan2(q.Y, q.X), sg.Sweep, sg.P0, sg.P1))
                Else
                    ' an arc seen at a slant is an ellipse: approximated by chords
                    Const k As Integer = 32
                    ' The real API returns an elliptical curve for an arc seen at a slant. This
                    ' stub returns 32 line pieces per arc instead, so points, lengths and the
                    ' number of pieces in the result differ from the real one.
                    For j = 0 To k - 1
                        Dim f0 = j / CDbl(k), f1 = (j + 1) / CDbl(k)
                        res.Add(Seg.Line(proj(sg.At(f0)), proj(sg.At(f1)), sg.ParamAt(f0), sg.ParamAt(f1)))
                    Next
                End If
            Next
            Dim c = FromSegs(res, Closed)
            c.SetPropertiesFrom(Me)
            Return c
        End Function

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Return SegExtents(Segs())
        End Function

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            Dim s = Segs()
            If s.Count = 0 Then Return
            For Each sg In s
                stretchPoints.Add(sg.At(0).P())
            Next
            If Not Closed Then stretchPoints.Add(s(s.Count - 1).At(1).P())
        End Sub

        ''' <summary>Lines and arcs of the curve's pieces.</summary>
        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            For Each sg In Segs()
                Dim e As Curve
                If sg.IsArc Then
                    e = Arc.OfSeg(sg)
                Else
                    e = New Line(sg.A.P(), sg.B.P())
                End If
                e.SetPropertiesFrom(Me)
                entitySet.Add(e)
            Next
        End Sub
    End Class
End Namespace
