' Stand-in for the BricsCAD .NET API (Teigha.Geometry 2D curves: Curve2d, LineSegment2d, CircularArc2d,
' Interval), as hatch loops hand them out: the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>A bounded 2D curve, run through at constant speed by a parameter over GetInterval.</summary>
    Public MustInherit Class Curve2d
        Protected MustOverride ReadOnly Property StartParameter As Double
        Protected MustOverride ReadOnly Property EndParameter As Double
        ''' <summary>Curve length per unit of parameter.</summary>
        Protected MustOverride ReadOnly Property Speed As Double

        ''' <summary>The point at a parameter value.</summary>
        Public MustOverride Function EvaluatePoint(parameter As Double) As Point2d

        Public Function GetInterval() As Interval
            Return New Interval(StartParameter, EndParameter)
        End Function

        ''' <summary>The length of the curve between two parameter values.</summary>
        Public Function GetLength(fromParameter As Double, toParameter As Double) As Double
            Return Math.Abs(toParameter - fromParameter) * Speed
        End Function

        Public ReadOnly Property StartPoint As Point2d
            Get
                Return EvaluatePoint(StartParameter)
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point2d
            Get
                Return EvaluatePoint(EndParameter)
            End Get
        End Property
    End Class

    ''' <summary>A parameter range.</summary>
    Public Class Interval
        Private ReadOnly pLower As Double
        Private ReadOnly pUpper As Double

        Public Sub New(lower As Double, upper As Double)
            pLower = Math.Min(lower, upper)
            pUpper = Math.Max(lower, upper)
        End Sub

        Public ReadOnly Property LowerBound As Double
            Get
                Return pLower
            End Get
        End Property

        Public ReadOnly Property UpperBound As Double
            Get
                Return pUpper
            End Get
        End Property
    End Class

    ''' <summary>A straight segment; its parameter runs from 0 (start) to 1 (end).</summary>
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

        Protected Overrides ReadOnly Property Speed As Double
            Get
                Return pStart.GetDistanceTo(pEnd)
            End Get
        End Property

        Public Overrides Function EvaluatePoint(parameter As Double) As Point2d
            Return pStart + pStart.GetVectorTo(pEnd) * parameter
        End Function
    End Class

    ''' <summary>A circular arc: its parameter is the angle (radians) counted from ReferenceVector,
    ''' counterclockwise or, when isClockWise, clockwise; the arc runs from startAngle to endAngle.</summary>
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

        Protected Overrides ReadOnly Property Speed As Double
            Get
                Return pRadius
            End Get
        End Property

        Public Overrides Function EvaluatePoint(parameter As Double) As Point2d
            Dim dirAngle As Double = pRefVec.Angle + If(pClockWise, -parameter, parameter)
            Return New Point2d(pCenter.X + pRadius * Math.Cos(dirAngle), pCenter.Y + pRadius * Math.Sin(dirAngle))
        End Function
    End Class

End Namespace
