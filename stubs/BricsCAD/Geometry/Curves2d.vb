' Stand-in for the BricsCAD .NET API (Teigha.Geometry 2D curves: Curve2d, LineSegment2d, CircularArc2d),
' as hatch loops hand them out: the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>A bounded 2D curve, run through by a parameter from StartParameter to EndParameter.</summary>
    Public MustInherit Class Curve2d
        Protected MustOverride ReadOnly Property StartParameter As Double
        Protected MustOverride ReadOnly Property EndParameter As Double
        Protected MustOverride Function PointAt(parameter As Double) As Point2d

        Public ReadOnly Property StartPoint As Point2d
            Get
                Return PointAt(StartParameter)
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point2d
            Get
                Return PointAt(EndParameter)
            End Get
        End Property

        ''' <summary>numSample points spread evenly over the parameter range, both ends included.</summary>
        Public Function GetSamplePoints(numSample As Integer) As Point2d()
            If numSample < 2 Then numSample = 2
            Dim res(numSample - 1) As Point2d
            For i As Integer = 0 To numSample - 1
                res(i) = PointAt(StartParameter + (EndParameter - StartParameter) * i / (numSample - 1))
            Next
            Return res
        End Function
    End Class

    Public Class LineSegment2d
        Inherits Curve2d
        Private ReadOnly pStart As Point2d
        Private ReadOnly pEnd As Point2d

        Public Sub New(startPoint As Point2d, endPoint As Point2d)
            pStart = startPoint
            pEnd = endPoint
        End Sub

        Protected Overrides ReadOnly Property StartParameter As Double
            Get
                Return 0
            End Get
        End Property

        Protected Overrides ReadOnly Property EndParameter As Double
            Get
                Return 1
            End Get
        End Property

        Protected Overrides Function PointAt(parameter As Double) As Point2d
            Return pStart + pStart.GetVectorTo(pEnd) * parameter
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return pStart.GetDistanceTo(pEnd)
            End Get
        End Property
    End Class

    ''' <summary>A circular arc: angles (radians) are counted from ReferenceVector, counterclockwise
    ''' or, when IsClockWise, clockwise; the arc runs from StartAngle to EndAngle.</summary>
    Public Class CircularArc2d
        Inherits Curve2d
        Private ReadOnly pCenter As Point2d
        Private ReadOnly pRadius As Double
        Private ReadOnly pStartAngle As Double
        Private ReadOnly pEndAngle As Double
        Private ReadOnly pRefVec As Vector2d
        Private ReadOnly pClockWise As Boolean

        Public Sub New(center As Point2d, radius As Double, startAngle As Double, endAngle As Double,
                       referenceVector As Vector2d, isClockWise As Boolean)
            pCenter = center
            pRadius = radius
            pStartAngle = startAngle
            pEndAngle = endAngle
            pRefVec = referenceVector
            pClockWise = isClockWise
            While pEndAngle < pStartAngle
                pEndAngle += 2 * Math.PI
            End While
        End Sub

        Public ReadOnly Property Center As Point2d
            Get
                Return pCenter
            End Get
        End Property

        Public ReadOnly Property Radius As Double
            Get
                Return pRadius
            End Get
        End Property

        Public ReadOnly Property StartAngle As Double
            Get
                Return pStartAngle
            End Get
        End Property

        Public ReadOnly Property EndAngle As Double
            Get
                Return pEndAngle
            End Get
        End Property

        Public ReadOnly Property IsClockWise As Boolean
            Get
                Return pClockWise
            End Get
        End Property

        Public ReadOnly Property ReferenceVector As Vector2d
            Get
                Return pRefVec
            End Get
        End Property

        Protected Overrides ReadOnly Property StartParameter As Double
            Get
                Return pStartAngle
            End Get
        End Property

        Protected Overrides ReadOnly Property EndParameter As Double
            Get
                Return pEndAngle
            End Get
        End Property

        Protected Overrides Function PointAt(parameter As Double) As Point2d
            Dim dirAngle As Double = pRefVec.Angle + If(pClockWise, -parameter, parameter)
            Return New Point2d(pCenter.X + pRadius * Math.Cos(dirAngle), pCenter.Y + pRadius * Math.Sin(dirAngle))
        End Function
    End Class

End Namespace
