' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): the offset of a chain of line and
' arc pieces (used by Curve.GetOffsetCurves) and the intersections of the pieces of two entities
' (used by Entity.IntersectWith).
Imports Teigha.Geometry

Namespace Teigha.DatabaseServices

    Friend Module Offsets

        Friend Function ChainNormal(s As List(Of Seg)) As V3
            For Each sg In s
                If sg.IsArc Then Return If(sg.N.Z < 0, -sg.N, sg.N)
            Next
            Return V3.ZAxis
        End Function

        ''' <summary>The chain moved sideways by d (positive: right of the direction of travel), its pieces rejoined.</summary>
        Friend Function OffsetChain(s As List(Of Seg), d As Double, closed As Boolean) As List(Of Seg)
            If s.Count = 0 Then Return Nothing
            Dim n = ChainNormal(s)
            Dim moved As New List(Of Seg)
            For Each sg In s
                If sg.IsArc Then
                    Dim ccw = sg.N.Dot(n) * sg.Sweep > 0
                    Dim r2 = If(ccw, sg.R + d, sg.R - d)
                    If r2 <= 0.000000001 Then Continue For
                    moved.Add(Seg.Arc(sg.C, r2, sg.N, sg.A0, sg.Sweep, sg.P0, sg.P1))
                Else
                    Dim dir = (sg.B - sg.A)
                    If dir.Length() < 1.0E-12 Then Continue For
                    Dim right = dir.Cross(n).Unit()
                    moved.Add(Seg.Line(sg.A + right * d, sg.B + right * d, sg.P0, sg.P1))
                End If
            Next
            If moved.Count = 0 Then Return Nothing
            If moved.Count = 1 Then Return moved
            Dim res As New List(Of Seg)(moved)
            Dim last = If(closed, res.Count - 1, res.Count - 2)
            Dim inserts As New List(Of KeyValuePair(Of Integer, Seg))
            For i = 0 To last
                Dim j = (i + 1) Mod res.Count
                Dim a = res(i), b = res(j)
                Dim target = (a.At(1) + b.At(0)) * 0.5
                Dim pts = Intersections.Unbounded(a, b, n)
                If pts.Count = 0 Then
                    If a.At(1).Dist(b.At(0)) > 0.000000001 Then inserts.Add(New KeyValuePair(Of Integer, Seg)(i, Seg.Line(a.At(1), b.At(0), 0, 1)))
                    Continue For
                End If
                Dim p = pts.OrderBy(Function(x) x.Dist(target)).First()
                res(i) = WithEnd(a, p)
                res(j) = WithStart(res(j), p)
            Next
            For k = inserts.Count - 1 To 0 Step -1
                res.Insert(inserts(k).Key + 1, inserts(k).Value)
            Next
            Return res
        End Function

        Private Function WithEnd(sg As Seg, p As V3) As Seg
            If Not sg.IsArc Then Return Seg.Line(sg.A, p, sg.P0, sg.P1)
            Dim q = ToOcs(sg.N, p - sg.C)
            Dim ang = Math.Atan2(q.Y, q.X)
            Dim sw = NormAngle((ang - sg.A0) * Math.Sign(sg.Sweep))
            If sw < 1.0E-12 Then sw = TwoPi
            Return Seg.Arc(sg.C, sg.R, sg.N, sg.A0, sw * Math.Sign(sg.Sweep), sg.P0, sg.P1)
        End Function

        Private Function WithStart(sg As Seg, p As V3) As Seg
            If Not sg.IsArc Then Return Seg.Line(p, sg.B, sg.P0, sg.P1)
            Dim q = ToOcs(sg.N, p - sg.C)
            Dim ang = Math.Atan2(q.Y, q.X)
            Dim endAng = sg.A0 + sg.Sweep
            Dim sw = NormAngle((endAng - ang) * Math.Sign(sg.Sweep))
            If sw < 1.0E-12 Then sw = TwoPi
            Return Seg.Arc(sg.C, sg.R, sg.N, ang, sw * Math.Sign(sg.Sweep), sg.P0, sg.P1)
        End Function
    End Module

    Friend Module Intersections

        ''' <summary>Points where two entities meet. Without a plane: in space (pieces compared in the plan view, heights must agree);
        ''' with a plane: seen along its normal, the points lying on the first entity.</summary>
        Friend Function Find(a As Entity, b As Entity, mode As Intersect, plane As Plane) As List(Of V3)
            Dim res As New List(Of V3)
            If a Is Nothing OrElse b Is Nothing Then Return res
            Dim sa = a.CurveSegs(), sb = b.CurveSegs()
            If sa.Count = 0 OrElse sb.Count = 0 Then Return res
            Dim n = If(plane Is Nothing, V3.ZAxis, V3.Of(plane.Normal).Unit())
            Dim extA = mode = Intersect.ExtendThis OrElse mode = Intersect.ExtendBoth
            Dim extB = mode = Intersect.ExtendArgument OrElse mode = Intersect.ExtendBoth
            For ia = 0 To sa.Count - 1
                For ib = 0 To sb.Count - 1
                    For Each p In Unbounded(sa(ia), sb(ib), n)
                        Dim fa = PlanFrac(sa(ia), p, n), fb = PlanFrac(sb(ib), p, n)
                        If Not Inside(sa, ia, fa, extA) OrElse Not Inside(sb, ib, fb, extB) Then Continue For
                        Dim pa = sa(ia).At(fa), pb = sb(ib).At(fb)
                        If plane Is Nothing Then
                            Dim za = ToOcs(n, pa).Z, zb = ToOcs(n, pb).Z
                            If Math.Abs(za - zb) > 0.000001 * Math.Max(1, Math.Abs(za)) Then Continue For
                        End If
                        If Not res.Exists(Function(x) x.Dist(pa) < 0.000000001) Then res.Add(pa)
                    Next
                Next
            Next
            Return res
        End Function

        ''' <summary>Whether a fraction lies on its piece (with the chain's free ends extended when asked).</summary>
        Private Function Inside(s As List(Of Seg), i As Integer, f As Double, extend As Boolean) As Boolean
            Const e As Double = 0.000000001
            Dim sg = s(i)
            If extend Then
                If sg.IsArc AndAlso s.Count = 1 Then Return True
                If Not sg.IsArc Then
                    Dim lo = If(i = 0, Double.MinValue, -e), hi = If(i = s.Count - 1, Double.MaxValue, 1 + e)
                    Return f >= lo AndAlso f <= hi
                End If
            End If
            Return f >= -e AndAlso f <= 1 + e
        End Function

        ''' <summary>Crossings of the whole line/circle of two pieces, in the plan view along n (points on the first piece's plane level).</summary>
        Friend Function Unbounded(a As Seg, b As Seg, n As V3) As List(Of V3)
            Dim res As New List(Of V3)
            ' work in the OCS of n: x, y in the plane, z along n
            Dim a2 = Flat(a, n), b2 = Flat(b, n)
            Dim pts As New List(Of Double())
            If Not a2.IsArc AndAlso Not b2.IsArc Then
                Dim r = LineLine(a2.A, a2.B, b2.A, b2.B)
                If r IsNot Nothing Then pts.Add(r)
            ElseIf Not a2.IsArc Then
                pts.AddRange(LineCircle(a2.A, a2.B, b2.C, b2.R))
            ElseIf Not b2.IsArc Then
                pts.AddRange(LineCircle(b2.A, b2.B, a2.C, a2.R))
            Else
                pts.AddRange(CircleCircle(a2.C, a2.R, b2.C, b2.R))
            End If
            For Each p In pts
                ' back to space: the point of piece a above/below the plan point
                res.Add(a.At(PlanFrac(a, FromOcs(n, p(0), p(1), 0), n)))
            Next
            Return res
        End Function

        ''' <summary>Fraction of the point of a piece that lies over a plan point (seen along n), lines and circles extended.</summary>
        Friend Function PlanFrac(sg As Seg, p As V3, n As V3) As Double
            If sg.IsArc Then
                Dim q = ToOcs(sg.N, p - sg.C)
                Return sg.FracOfAngle(Math.Atan2(q.Y, q.X), True)
            End If
            Dim a = ToOcs(n, sg.A), b = ToOcs(n, sg.B), pp = ToOcs(n, p)
            Dim dx = b.X - a.X, dy = b.Y - a.Y
            Dim l2 = dx * dx + dy * dy
            If l2 < 1.0E-24 Then Return 0
            Return ((pp.X - a.X) * dx + (pp.Y - a.Y) * dy) / l2
        End Function

        Private Class FlatSeg
            Public IsArc As Boolean
            Public A As Double(), B As Double(), C As Double(), R As Double
        End Class

        Private Function Flat(s As Seg, n As V3) As FlatSeg
            Dim f As New FlatSeg With {.IsArc = s.IsArc}
            If s.IsArc Then
                Dim c = ToOcs(n, s.C)
                f.C = {c.X, c.Y}
                f.R = s.R
            Else
                Dim a = ToOcs(n, s.A), b = ToOcs(n, s.B)
                f.A = {a.X, a.Y} : f.B = {b.X, b.Y}
            End If
            Return f
        End Function

        Private Function LineLine(p1 As Double(), p2 As Double(), p3 As Double(), p4 As Double()) As Double()
            Dim d1x = p2(0) - p1(0), d1y = p2(1) - p1(1)
            Dim d2x = p4(0) - p3(0), d2y = p4(1) - p3(1)
            Dim den = d1x * d2y - d1y * d2x
            Dim scale = Math.Sqrt(d1x * d1x + d1y * d1y) * Math.Sqrt(d2x * d2x + d2y * d2y)
            If scale = 0 OrElse Math.Abs(den) < 0.000000000001 * scale Then Return Nothing
            Dim t = ((p3(0) - p1(0)) * d2y - (p3(1) - p1(1)) * d2x) / den
            Return {p1(0) + t * d1x, p1(1) + t * d1y}
        End Function

        Private Function LineCircle(p1 As Double(), p2 As Double(), c As Double(), r As Double) As List(Of Double())
            Dim res As New List(Of Double())
            Dim dx = p2(0) - p1(0), dy = p2(1) - p1(1)
            Dim a = dx * dx + dy * dy
            If a < 1.0E-24 Then Return res
            Dim fx = p1(0) - c(0), fy = p1(1) - c(1)
            Dim b = 2 * (fx * dx + fy * dy)
            Dim cc = fx * fx + fy * fy - r * r
            Dim disc = b * b - 4 * a * cc
            If disc < -0.000000001 * a * r * r Then Return res
            disc = Math.Max(0, disc)
            Dim sq = Math.Sqrt(disc)
            For Each t In {(-b - sq) / (2 * a), (-b + sq) / (2 * a)}
                res.Add({p1(0) + t * dx, p1(1) + t * dy})
                If sq = 0 Then Exit For
            Next
            Return res
        End Function

        Private Function CircleCircle(c1 As Double(), r1 As Double, c2 As Double(), r2 As Double) As List(Of Double())
            Dim res As New List(Of Double())
            Dim dx = c2(0) - c1(0), dy = c2(1) - c1(1)
            Dim d = Math.Sqrt(dx * dx + dy * dy)
            If d < 1.0E-12 OrElse d > r1 + r2 + 0.000000001 OrElse d < Math.Abs(r1 - r2) - 0.000000001 Then Return res
            Dim a = (r1 * r1 - r2 * r2 + d * d) / (2 * d)
            Dim h = Math.Sqrt(Math.Max(0, r1 * r1 - a * a))
            Dim mx = c1(0) + a * dx / d, my = c1(1) + a * dy / d
            res.Add({mx + h * dy / d, my - h * dx / d})
            If h > 0 Then res.Add({mx - h * dy / d, my + h * dx / d})
            Return res
        End Function
    End Module
End Namespace
