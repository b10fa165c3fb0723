' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Vector3d): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>A direction and length in 3D space.</summary>
    Public Structure Vector3d
        Private ReadOnly pX As Double
        Private ReadOnly pY As Double
        Private ReadOnly pZ As Double

        Public Sub New(x As Double, y As Double, z As Double)
            pX = x
            pY = y
            pZ = z
        End Sub

        Public ReadOnly Property X As Double
            Get
                Return pX
            End Get
        End Property

        Public ReadOnly Property Y As Double
            Get
                Return pY
            End Get
        End Property

        Public ReadOnly Property Z As Double
            Get
                Return pZ
            End Get
        End Property

        Public Shared ReadOnly Property XAxis As Vector3d
            Get
                Return New Vector3d(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property YAxis As Vector3d
            Get
                Return New Vector3d(0, 1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property ZAxis As Vector3d
            Get
                Return New Vector3d(0, 0, 1)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(pX * pX + pY * pY + pZ * pZ)
            End Get
        End Property

        Public Function IsZeroLength() As Boolean
            Return Length <= Tolerance.Global.EqualVector
        End Function

        ''' <summary>The unit vector of the same direction (the zero vector stays zero).</summary>
        Public Function GetNormal() As Vector3d
            Dim len As Double = Length
            If len = 0 Then Return Me
            Return New Vector3d(pX / len, pY / len, pZ / len)
        End Function

        Public Function MultiplyBy(factor As Double) As Vector3d
            Return Me * factor
        End Function

        Public Function Negate() As Vector3d
            Return New Vector3d(-pX, -pY, -pZ)
        End Function

        Public Function DotProduct(v As Vector3d) As Double
            Return pX * v.X + pY * v.Y + pZ * v.Z
        End Function

        Public Function CrossProduct(v As Vector3d) As Vector3d
            Return New Vector3d(pY * v.Z - pZ * v.Y, pZ * v.X - pX * v.Z, pX * v.Y - pY * v.X)
        End Function

        ''' <summary>The angle (0..2PI) of the vector projected into the plane, counted from the plane's
        ''' X axis counterclockwise about its normal.</summary>
        Public Function AngleOnPlane(plane As Plane) As Double
            Dim cs As CoordinateSystem3d = plane.GetCoordinateSystem()
            Dim a As Double = Math.Atan2(DotProduct(cs.Yaxis), DotProduct(cs.Xaxis))
            If a < 0 Then a += 2 * Math.PI
            Return a
        End Function

        Public Function TransformBy(leftSide As Matrix3d) As Vector3d
            Return leftSide * Me
        End Function

        ''' <summary>The point that this vector leads to from the origin.</summary>
        Friend Function AsPoint() As Point3d
            Return New Point3d(pX, pY, pZ)
        End Function

        ''' <summary>
        ''' Unlike Teigha's Vector3d, this stub defines only multiplication by a scalar on the
        ''' right. It has no addition, subtraction, division, equality or scalar-first
        ''' multiplication operators, so code that uses them builds against the host but not against
        ''' this stub.
        ''' </summary>
        Public Shared Operator *(a As Vector3d, f As Double) As Vector3d
            Return New Vector3d(a.X * f, a.Y * f, a.Z * f)
        End Operator

        Public Overrides Function ToString() As String
            Return Point3d.FormatCoordinates(pX, pY, pZ)
        End Function
    End Structure

End Namespace
