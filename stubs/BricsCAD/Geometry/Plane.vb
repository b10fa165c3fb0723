' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Plane and CoordinateSystem3d): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>An infinite plane through a point with a normal; New Plane is the world XY plane.</summary>
    Public Class Plane
        Private ReadOnly pOrigin As Point3d
        Private ReadOnly pNormal As Vector3d

        Public Sub New()
            Me.New(Point3d.Origin, Vector3d.ZAxis)
        End Sub

        Public Sub New(origin As Point3d, normal As Vector3d)
            If normal.IsZeroLength() Then Throw New ArgumentException("zero length normal", NameOf(normal))
            pOrigin = origin
            pNormal = normal.GetNormal()
        End Sub

        Public ReadOnly Property Normal As Vector3d
            Get
                Return pNormal
            End Get
        End Property

        Public ReadOnly Property PointOnPlane As Point3d
            Get
                Return pOrigin
            End Get
        End Property

        ''' <summary>The plane's own axes: the X axis by the arbitrary axis rule (world X for the XY plane),
        ''' Y = normal x X, Z = normal.</summary>
        Public Function GetCoordinateSystem() As CoordinateSystem3d
            Dim n As Vector3d = pNormal
            Dim xAxis As Vector3d
            If Math.Abs(n.X) < 1.0 / 64 AndAlso Math.Abs(n.Y) < 1.0 / 64 Then
                xAxis = Vector3d.YAxis.CrossProduct(n).GetNormal()
            Else
                xAxis = Vector3d.ZAxis.CrossProduct(n).GetNormal()
            End If
            Return New CoordinateSystem3d(pOrigin, xAxis, n.CrossProduct(xAxis).GetNormal(), n)
        End Function
    End Class

    ''' <summary>An origin with three axes.</summary>
    Public Structure CoordinateSystem3d
        Private ReadOnly pOrigin As Point3d
        Private ReadOnly pX As Vector3d
        Private ReadOnly pY As Vector3d
        Private ReadOnly pZ As Vector3d

        ''' <summary>Z is X cross Y.</summary>
        Public Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d)
            Me.New(origin, xAxis, yAxis, xAxis.CrossProduct(yAxis))
        End Sub

        Friend Sub New(origin As Point3d, xAxis As Vector3d, yAxis As Vector3d, zAxis As Vector3d)
            pOrigin = origin
            pX = xAxis
            pY = yAxis
            pZ = zAxis
        End Sub

        Public ReadOnly Property Origin As Point3d
            Get
                Return pOrigin
            End Get
        End Property

        Public ReadOnly Property Xaxis As Vector3d
            Get
                Return pX
            End Get
        End Property

        Public ReadOnly Property Yaxis As Vector3d
            Get
                Return pY
            End Get
        End Property

        Public ReadOnly Property Zaxis As Vector3d
            Get
                Return pZ
            End Get
        End Property
    End Structure

End Namespace
