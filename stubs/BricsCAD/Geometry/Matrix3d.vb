' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Matrix3d): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>A 4x4 transformation matrix (row-major; points are columns: p' = M * p).
    ''' A matrix made with New Matrix3d is the zero matrix, as in the host API.</summary>
    Public Structure Matrix3d
        Private ReadOnly pM As Double()

        ''' <summary>A matrix from 16 values, row by row.</summary>
        Public Sub New(data As Double())
            If data Is Nothing OrElse data.Length <> 16 Then Throw New ArgumentException("16 values expected", NameOf(data))
            pM = CType(data.Clone(), Double())
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Double
            Get
                If row < 0 OrElse row > 3 OrElse column < 0 OrElse column > 3 Then Throw New ArgumentOutOfRangeException()
                If pM Is Nothing Then Return 0
                Return pM(row * 4 + column)
            End Get
        End Property

        Public Shared ReadOnly Property Identity As Matrix3d
            Get
                Return New Matrix3d(New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1})
            End Get
        End Property

        ''' <summary>A matrix with the given axes as its first three columns and origin as translation.</summary>
        Private Shared Function FromAxes(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d, zAxis As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {xAxis.X, yAxis.X, zAxis.X, origin.X,
                                              xAxis.Y, yAxis.Y, zAxis.Y, origin.Y,
                                              xAxis.Z, yAxis.Z, zAxis.Z, origin.Z,
                                              0, 0, 0, 1})
        End Function

        Public Shared Function Displacement(vector As Vector3d) As Matrix3d
            Return New Matrix3d(New Double() {1, 0, 0, vector.X, 0, 1, 0, vector.Y, 0, 0, 1, vector.Z, 0, 0, 0, 1})
        End Function

        ''' <summary>Turning by angle (radians, right-hand rule) about the axis through center.</summary>
        Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
            If axis.IsZeroLength() Then Throw New ArgumentException("zero length axis", NameOf(axis))
            Dim k As Vector3d = axis.GetNormal()
            Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle), t As Double = 1 - c
            Dim r As Double() = {t * k.X * k.X + c, t * k.X * k.Y - s * k.Z, t * k.X * k.Z + s * k.Y, 0,
                                 t * k.X * k.Y + s * k.Z, t * k.Y * k.Y + c, t * k.Y * k.Z - s * k.X, 0,
                                 t * k.X * k.Z - s * k.Y, t * k.Y * k.Z + s * k.X, t * k.Z * k.Z + c, 0,
                                 0, 0, 0, 1}
            Return Displacement(center.GetAsVector()) * New Matrix3d(r) * Displacement(center.GetAsVector().Negate())
        End Function

        ''' <summary>Uniform scaling by factor about center.</summary>
        Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
            Dim f As Double = scaleAll
            Return New Matrix3d(New Double() {f, 0, 0, center.X * (1 - f),
                                              0, f, 0, center.Y * (1 - f),
                                              0, 0, f, center.Z * (1 - f),
                                              0, 0, 0, 1})
        End Function

        ''' <summary>The matrix that carries the "from" coordinate system onto the "to" one.</summary>
        Public Shared Function AlignCoordinateSystem(fromOrigin As Point3d, fromXAxis As Vector3d, fromYAxis As Vector3d, fromZAxis As Vector3d,
                                                     toOrigin As Point3d, toXAxis As Vector3d, toYAxis As Vector3d, toZAxis As Vector3d) As Matrix3d
            Return FromAxes(toOrigin, toXAxis, toYAxis, toZAxis) * FromAxes(fromOrigin, fromXAxis, fromYAxis, fromZAxis).Inverse()
        End Function

        ''' <summary>From the coordinate system of a plane through the origin with this normal to world coordinates.</summary>
        Public Shared Function PlaneToWorld(normal As Vector3d) As Matrix3d
            Return PlaneToWorld(New Plane(Point3d.Origin, normal))
        End Function

        Public Shared Function PlaneToWorld(plane As Plane) As Matrix3d
            Dim cs As CoordinateSystem3d = plane.GetCoordinateSystem()
            Return FromAxes(cs.Origin, cs.Xaxis, cs.Yaxis, cs.Zaxis)
        End Function

        ''' <summary>The translation part (last column).</summary>
        Public ReadOnly Property Translation As Vector3d
            Get
                Return New Vector3d(Item(0, 3), Item(1, 3), Item(2, 3))
            End Get
        End Property

        ''' <summary>The coordinate system that the matrix carries the world system to.</summary>
        Public ReadOnly Property CoordinateSystem3d As CoordinateSystem3d
            Get
                Return New CoordinateSystem3d(Translation.AsPoint(),
                                              New Vector3d(Item(0, 0), Item(1, 0), Item(2, 0)),
                                              New Vector3d(Item(0, 1), Item(1, 1), Item(2, 1)),
                                              New Vector3d(Item(0, 2), Item(1, 2), Item(2, 2)))
            End Get
        End Property

        ''' <summary>The inverse matrix (Gauss-Jordan with partial pivoting); a singular matrix throws.</summary>
        Public Function Inverse() As Matrix3d
            Dim a(3, 7) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    a(r, c) = Item(r, c)
                Next
                a(r, 4 + r) = 1
            Next
            For col As Integer = 0 To 3
                Dim piv As Integer = col
                For r As Integer = col + 1 To 3
                    If Math.Abs(a(r, col)) > Math.Abs(a(piv, col)) Then piv = r
                Next
                If Math.Abs(a(piv, col)) < 1.0E-300 Then Throw New InvalidOperationException("Matrix3d is singular and has no inverse.")
                If piv <> col Then
                    For c As Integer = 0 To 7
                        Dim tmp As Double = a(col, c) : a(col, c) = a(piv, c) : a(piv, c) = tmp
                    Next
                End If
                Dim d As Double = a(col, col)
                For c As Integer = 0 To 7
                    a(col, c) /= d
                Next
                For r As Integer = 0 To 3
                    If r <> col AndAlso a(r, col) <> 0 Then
                        Dim f As Double = a(r, col)
                        For c As Integer = 0 To 7
                            a(r, c) -= f * a(col, c)
                        Next
                    End If
                Next
            Next
            Dim res(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    res(r * 4 + c) = a(r, 4 + c)
                Next
            Next
            Return New Matrix3d(res)
        End Function

        Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
            Dim res(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    Dim s As Double = 0
                    For k As Integer = 0 To 3
                        s += a(r, k) * b(k, c)
                    Next
                    res(r * 4 + c) = s
                Next
            Next
            Return New Matrix3d(res)
        End Operator

        Public Shared Operator *(m As Matrix3d, p As Point3d) As Point3d
            Dim w As Double = m(3, 0) * p.X + m(3, 1) * p.Y + m(3, 2) * p.Z + m(3, 3)
            If w = 0 Then w = 1
            Return New Point3d((m(0, 0) * p.X + m(0, 1) * p.Y + m(0, 2) * p.Z + m(0, 3)) / w,
                               (m(1, 0) * p.X + m(1, 1) * p.Y + m(1, 2) * p.Z + m(1, 3)) / w,
                               (m(2, 0) * p.X + m(2, 1) * p.Y + m(2, 2) * p.Z + m(2, 3)) / w)
        End Operator

        ''' <summary>Vectors take the linear part only (no translation).</summary>
        Public Shared Operator *(m As Matrix3d, v As Vector3d) As Vector3d
            Return New Vector3d(m(0, 0) * v.X + m(0, 1) * v.Y + m(0, 2) * v.Z,
                                m(1, 0) * v.X + m(1, 1) * v.Y + m(1, 2) * v.Z,
                                m(2, 0) * v.X + m(2, 1) * v.Y + m(2, 2) * v.Z)
        End Operator

    End Structure

End Namespace
