' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Point3d): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>A position in 3D space.</summary>
    Public Structure Point3d
        Private ReadOnly pX As Double
        Private ReadOnly pY As Double
        Private ReadOnly pZ As Double

        Public Sub New(x As Double, y As Double, z As Double)
            pX = x
            pY = y
            pZ = z
        End Sub

        ''' <summary>A point from {x, y, z}, as COM properties give it.</summary>
        Public Sub New(xyz As Double())
            Me.New(xyz(0), xyz(1), xyz(2))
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

        Public Shared ReadOnly Property Origin As Point3d
            Get
                Return New Point3d(0, 0, 0)
            End Get
        End Property

        Public Function DistanceTo(p As Point3d) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Function GetVectorTo(p As Point3d) As Vector3d
            Return New Vector3d(p.X - pX, p.Y - pY, p.Z - pZ)
        End Function

        ''' <summary>The vector from the origin to this point.</summary>
        Public Function GetAsVector() As Vector3d
            Return New Vector3d(pX, pY, pZ)
        End Function

        Public Function TransformBy(leftSide As Matrix3d) As Point3d
            Return leftSide * Me
        End Function

        ''' <summary>Scales the point's distance from center by factor.</summary>
        Public Function ScaleBy(factor As Double, center As Point3d) As Point3d
            Return center + center.GetVectorTo(Me) * factor
        End Function

        ''' <summary>{X, Y, Z}, as COM calls take a point.</summary>
        Public Function ToArray() As Double()
            Return New Double() {pX, pY, pZ}
        End Function

        ''' <summary>The point's coordinates in the plane's own coordinate system (projected onto the plane).</summary>
        Public Function Convert2d(plane As Plane) As Point2d
            Dim cs As CoordinateSystem3d = plane.GetCoordinateSystem()
            Dim v As Vector3d = cs.Origin.GetVectorTo(Me)
            Return New Point2d(v.DotProduct(cs.Xaxis), v.DotProduct(cs.Yaxis))
        End Function

        Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X + v.X, p.Y + v.Y, p.Z + v.Z)
        End Operator

        Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
            Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
        End Operator

        Public Shared Operator -(p As Point3d, q As Point3d) As Vector3d
            Return q.GetVectorTo(p)
        End Operator

        Public Shared Operator /(p As Point3d, f As Double) As Point3d
            Return New Point3d(p.X / f, p.Y / f, p.Z / f)
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is Point3d AndAlso DistanceTo(CType(obj, Point3d)) <= Tolerance.Global.EqualPoint
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return pX.GetHashCode() Xor (pY.GetHashCode() << 7) Xor (pZ.GetHashCode() << 13)
        End Function

        Public Overrides Function ToString() As String
            Return FormatCoordinates(pX, pY, pZ)
        End Function

        ''' <summary>"(x,y,z)" with invariant numbers.</summary>
        Friend Shared Function FormatCoordinates(ParamArray values As Double()) As String
            Return "(" & String.Join(",", values.Select(Function(d) d.ToString(Globalization.CultureInfo.InvariantCulture))) & ")"
        End Function
    End Structure

End Namespace
