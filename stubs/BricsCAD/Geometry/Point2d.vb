' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Point2d and Vector2d): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>A position in the plane.</summary>
    Public Structure Point2d
        Private ReadOnly pX As Double
        Private ReadOnly pY As Double

        Public Sub New(x As Double, y As Double)
            pX = x
            pY = y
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

        Public Shared ReadOnly Property Origin As Point2d
            Get
                Return New Point2d(0, 0)
            End Get
        End Property

        Public Function GetDistanceTo(p As Point2d) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Function GetVectorTo(p As Point2d) As Vector2d
            Return New Vector2d(p.X - pX, p.Y - pY)
        End Function

        Public Shared Operator +(p As Point2d, v As Vector2d) As Point2d
            Return New Point2d(p.X + v.X, p.Y + v.Y)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Point2d AndAlso GetDistanceTo(CType(obj, Point2d)) <= Tolerance.Global.EqualPoint
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return pX.GetHashCode() Xor (pY.GetHashCode() << 7)
        End Function

        Public Overrides Function ToString() As String
            Return Point3d.FormatCoordinates(pX, pY)
        End Function
    End Structure

    ''' <summary>A direction and length in the plane.</summary>
    Public Structure Vector2d
        Private ReadOnly pX As Double
        Private ReadOnly pY As Double

        Public Sub New(x As Double, y As Double)
            pX = x
            pY = y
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

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(pX * pX + pY * pY)
            End Get
        End Property

        ''' <summary>The angle (0..2PI) from the X axis, counterclockwise.</summary>
        Public ReadOnly Property Angle As Double
            Get
                Dim a As Double = Math.Atan2(pY, pX)
                If a < 0 Then a += 2 * Math.PI
                Return a
            End Get
        End Property

        ''' <summary>The vector turned counterclockwise by angle (radians).</summary>
        Public Function RotateBy(angle As Double) As Vector2d
            Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle)
            Return New Vector2d(pX * c - pY * s, pX * s + pY * c)
        End Function

        Public Shared Operator *(v As Vector2d, f As Double) As Vector2d
            Return New Vector2d(v.X * f, v.Y * f)
        End Operator

        Public Overrides Function ToString() As String
            Return Point3d.FormatCoordinates(pX, pY)
        End Function
    End Structure

End Namespace
