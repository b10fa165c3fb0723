' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Scale3d): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>Scale factors along X, Y and Z. New Scale3d without values is all zero, as a value type is.</summary>
    Public Structure Scale3d
        Private ReadOnly pX As Double
        Private ReadOnly pY As Double
        Private ReadOnly pZ As Double

        Public Sub New(factor As Double)
            Me.New(factor, factor, factor)
        End Sub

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

        Public Shared Operator *(s As Scale3d, f As Double) As Scale3d
            Return New Scale3d(s.X * f, s.Y * f, s.Z * f)
        End Operator

        Public Shared Operator =(a As Scale3d, b As Scale3d) As Boolean
            Dim t As Double = Tolerance.Global.EqualVector
            Return Math.Abs(a.X - b.X) <= t AndAlso Math.Abs(a.Y - b.Y) <= t AndAlso Math.Abs(a.Z - b.Z) <= t
        End Operator

        Public Shared Operator <>(a As Scale3d, b As Scale3d) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Scale3d AndAlso CType(obj, Scale3d) = Me
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return pX.GetHashCode() Xor (pY.GetHashCode() << 7) Xor (pZ.GetHashCode() << 13)
        End Function

        Public Overrides Function ToString() As String
            Return Point3d.FormatCoordinates(pX, pY, pZ)
        End Function
    End Structure

End Namespace
