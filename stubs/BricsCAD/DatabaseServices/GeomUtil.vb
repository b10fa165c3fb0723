' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): the vector arithmetic that the
' in-memory drawing's entities compute with (kept inside the stand-in; Teigha.Geometry values
' are converted at the edges), and the line/arc pieces that every curve is made of.
Imports Teigha.Geometry

Namespace Teigha.DatabaseServices

    ''' <summary>A 3D vector/point for the stand-in's own arithmetic.</summary>
    Friend Structure V3
        Public X As Double, Y As Double, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub

        Public Shared Function [Of](p As Point3d) As V3
            Return New V3(p.X, p.Y, p.Z)
        End Function

        Public Shared Function [Of](v As Vector3d) As V3
            Return New V3(v.X, v.Y, v.Z)
        End Function

        Public Function P() As Point3d
            Return New Point3d(X, Y, Z)
        End Function

        Public Function V() As Vector3d
            Return New Vector3d(X, Y, Z)
        End Function

        Public Shared Operator +(a As V3, b As V3) As V3
            Return New V3(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator -(a As V3, b As V3) As V3
            Return New V3(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Operator

        Public Shared Operator -(a As V3) As V3
            Return New V3(-a.X, -a.Y, -a.Z)
        End Operator

        Public Shared Operator *(a As V3, s As Double) As V3
            Return New V3(a.X * s, a.Y * s, a.Z * s)
        End Operator

        Public Shared Operator *(s As Double, a As V3) As V3
            Return New V3(a.X * s, a.Y * s, a.Z * s)
        End Operator

        Public Function Dot(b As V3) As Double
            Return X * b.X + Y * b.Y + Z * b.Z
        End Function

        Public Function Cross(b As V3) As V3
            Return New V3(Y * b.Z - Z * b.Y, Z * b.X - X * b.Z, X * b.Y - Y * b.X)
        End Function

        Public Function Length() As Double
            Return Math.Sqrt(X * X + Y * Y + Z * Z)
        End Function

        Public Function Unit() As V3
            Dim l = Length()
            If l < 1.0E-300 Then Return Me
            Return Me * (1 / l)
        End Function

        Public Function Dist(b As V3) As Double
            Return (Me - b).Length()
        End Function

        Public Function ToTransformed(m As Matrix3d) As V3
            Return [Of](P().TransformBy(m))
        End Function

        Public Function VecTransformed(m As Matrix3d) As V3
            Return [Of](V().TransformBy(m))
        End Function

        Public Shared ReadOnly Zero As New V3(0, 0, 0)
        Public Shared ReadOnly ZAxis As New V3(0, 0, 1)
    End Structure

    Friend Module GeomUtil
        Public Const Tol As Double = 0.000000001
        Public Const TwoPi As Double = 2 * Math.PI

        ''' <summary>The x axis of the object coordinate system of a normal (arbitrary axis algorithm).</summary>
        Public Function OcsX(n As V3) As V3
            n = n.Unit()
            Dim ax As V3
            If Math.Abs(n.X) < 1 / 64.0 AndAlso Math.Abs(n.Y) < 1 / 64.0 Then
                ax = New V3(0, 1, 0).Cross(n)
            Else
                ax = V3.ZAxis.Cross(n)
            End If
            Return ax.Unit()
        End Function

        Public Function OcsY(n As V3) As V3
            Return n.Unit().Cross(OcsX(n)).Unit()
        End Function

        ''' <summary>WCS point of OCS coordinates.</summary>
        Public Function FromOcs(n As V3, x As Double, y As Double, z As Double) As V3
            Return OcsX(n) * x + OcsY(n) * y + n.Unit() * z
        End Function

        Public Function ToOcs(n As V3, p As V3) As V3
            Return New V3(p.Dot(OcsX(n)), p.Dot(OcsY(n)), p.Dot(n.Unit()))
        End Function

        Public Function NormAngle(a As Double) As Double
            a = a Mod TwoPi
            If a < 0 Then a += TwoPi
            Return a
        End Function

        ''' <summary>The transform of a matrix, read off the images of the origin and the unit axes.</summary>
        Public Sub Decompose(m As Matrix3d, ByRef o As V3, ByRef ex As V3, ByRef ey As V3, ByRef ez As V3)
            o = V3.Zero.ToTransformed(m)
            ex = New V3(1, 0, 0).VecTransformed(m)
            ey = New V3(0, 1, 0).VecTransformed(m)
            ez = New V3(0, 0, 1).VecTransformed(m)
        End Sub

        ''' <summary>A matrix from the images of the origin and the axes.</summary>
        Public Function Compose(o As V3, ex As V3, ey As V3, ez As V3) As Matrix3d
            Return New Matrix3d(New Double() {ex.X, ey.X, ez.X, o.X, ex.Y, ey.Y, ez.Y, o.Y, ex.Z, ey.Z, ez.Z, o.Z, 0, 0, 0, 1})
        End Function

        ''' <summary>Points whose box is the box of the pieces (ends and the outermost points of arcs).</summary>
        Public Function SegExtents(segs As List(Of Seg)) As List(Of V3)
            Dim pts As New List(Of V3)
            For Each sg In segs
                pts.Add(sg.At(0)) : pts.Add(sg.At(1))
                If sg.IsArc Then
                    Dim ux = OcsX(sg.N), uy = OcsY(sg.N)
                    For Each comp In {New V3(ux.X, uy.X, 0), New V3(ux.Y, uy.Y, 0), New V3(ux.Z, uy.Z, 0)}
                        If Math.Abs(comp.X) + Math.Abs(comp.Y) < 1.0E-15 Then Continue For
                        Dim a = Math.Atan2(comp.Y, comp.X)
                        For Each ang In {a, a + Math.PI}
                            Dim rel = NormAngle((ang - sg.A0) * Math.Sign(sg.Sweep))
                            If rel <= Math.Abs(sg.Sweep) Then pts.Add(sg.At(rel / Math.Abs(sg.Sweep)))
                        Next
                    Next
                End If
            Next
            Return pts
        End Function

        Public Function Determinant(ex As V3, ey As V3, ez As V3) As Double
            Return ex.Dot(ey.Cross(ez))
        End Function
    End Module

    ''' <summary>A straight or circular piece of a curve, with the curve parameters at its ends.</summary>
    Friend Class Seg
        Public IsArc As Boolean
        Public A As V3, B As V3                      ' ends of a line
        Public C As V3, R As Double, N As V3         ' arc: centre, radius, normal
        Public A0 As Double, Sweep As Double         ' arc: start angle in the normal's OCS, signed sweep
        Public P0 As Double, P1 As Double            ' curve parameters at the ends

        Public Shared Function Line(a As V3, b As V3, p0 As Double, p1 As Double) As Seg
            Return New Seg With {.IsArc = False, .A = a, .B = b, .P0 = p0, .P1 = p1}
        End Function

        Public Shared Function Arc(c As V3, r As Double, n As V3, a0 As Double, sweep As Double, p0 As Double, p1 As Double) As Seg
            Dim s = New Seg With {.IsArc = True, .C = c, .R = r, .N = n.Unit(), .A0 = a0, .Sweep = sweep, .P0 = p0, .P1 = p1}
            s.A = s.At(0) : s.B = s.At(1)
            Return s
        End Function

        ''' <summary>The arc that a polyline bulge makes from a to b (normal n).</summary>
        Public Shared Function FromBulge(a As V3, b As V3, bulge As Double, n As V3, p0 As Double, p1 As Double) As Seg
            If Math.Abs(bulge) < 1.0E-12 OrElse a.Dist(b) < 1.0E-12 Then Return Line(a, b, p0, p1)
            Dim oa = ToOcs(n, a), ob = ToOcs(n, b)
            Dim chord = ob - oa
            Dim c = New V3(chord.X, chord.Y, 0).Length()
            Dim d = c / 2, s = bulge * d
            Dim k = (d * d - s * s) / (2 * s)
            Dim left = New V3(-chord.Y / c, chord.X / c, 0)
            Dim mid = (oa + ob) * 0.5
            Dim oc = New V3(mid.X + left.X * k, mid.Y + left.Y * k, oa.Z)
            Dim r = Math.Sqrt((oa.X - oc.X) ^ 2 + (oa.Y - oc.Y) ^ 2)
            Dim a0 = Math.Atan2(oa.Y - oc.Y, oa.X - oc.X)
            Dim sg = Arc(FromOcs(n, oc.X, oc.Y, oc.Z), r, n, a0, 4 * Math.Atan(bulge), p0, p1)
            sg.A = a : sg.B = b
            Return sg
        End Function

        Public Function At(f As Double) As V3
            If Not IsArc Then Return A + (B - A) * f
            Dim ang = A0 + Sweep * f
            Return C + (OcsX(N) * Math.Cos(ang) + OcsY(N) * Math.Sin(ang)) * R
        End Function

        ''' <summary>d(point)/d(fraction).</summary>
        Public Function Tangent(f As Double) As V3
            If Not IsArc Then Return B - A
            Dim ang = A0 + Sweep * f
            Return (OcsX(N) * -Math.Sin(ang) + OcsY(N) * Math.Cos(ang)) * (R * Sweep)
        End Function

        Public ReadOnly Property Length As Double
            Get
                If IsArc Then Return Math.Abs(Sweep) * R
                Return A.Dist(B)
            End Get
        End Property

        Public Function ParamAt(f As Double) As Double
            Return P0 + (P1 - P0) * f
        End Function

        ''' <summary>Fraction of the point on the piece nearest to p (extended: the whole line/circle).</summary>
        Public Function ClosestFrac(p As V3, extend As Boolean) As Double
            If Not IsArc Then
                Dim d = B - A
                Dim l2 = d.Dot(d)
                If l2 < 1.0E-24 Then Return 0
                Dim f = (p - A).Dot(d) / l2
                If Not extend Then f = Math.Max(0, Math.Min(1, f))
                Return f
            End If
            Dim q = ToOcs(N, p - C)
            If Math.Abs(q.X) < 1.0E-15 AndAlso Math.Abs(q.Y) < 1.0E-15 Then Return 0
            Return FracOfAngle(Math.Atan2(q.Y, q.X), extend)
        End Function

        ''' <summary>Fraction of an angle on the arc; outside the arc the nearer end (extended: the angle itself).</summary>
        Public Function FracOfAngle(ang As Double, extend As Boolean) As Double
            Dim rel = NormAngle((ang - A0) * Math.Sign(Sweep))
            Dim sw = Math.Abs(Sweep)
            If rel > TwoPi - 1.0E-12 Then rel = 0
            Dim f = rel / sw
            If extend OrElse f <= 1 Then Return f
            Return If(rel - sw < TwoPi - rel, 1, 0)
        End Function

        Public Function Transformed(m As Matrix3d) As Seg
            If Not IsArc Then Return Line(A.ToTransformed(m), B.ToTransformed(m), P0, P1)
            Dim c2 = C.ToTransformed(m)
            Dim n2 = N.VecTransformed(m)
            Dim o As V3, ex As V3, ey As V3, ez As V3
            Decompose(m, o, ex, ey, ez)
            Dim mirror = Determinant(ex, ey, ez) < 0
            Dim xr = OcsX(N).VecTransformed(m)
            Dim r2 = R * xr.Length()
            Dim a2 = A.ToTransformed(m)
            Dim q = ToOcs(n2.Unit(), a2 - c2)
            Dim a0 = Math.Atan2(q.Y, q.X)
            Dim sg = Arc(c2, r2, n2.Unit(), a0, If(mirror, -Sweep, Sweep), P0, P1)
            Return sg
        End Function

        Public Function Reversed() As Seg
            If Not IsArc Then Return Line(B, A, P0, P1)
            Return Arc(C, R, N, A0 + Sweep, -Sweep, P0, P1)
        End Function
    End Class
End Namespace
