' Stand-in for the BricsCAD .NET API (Teigha.Geometry.Tolerance): the host can't be had here.
Namespace Teigha.Geometry

    ''' <summary>Tolerances for comparing vectors (directions) and points (positions).</summary>
    Public Structure Tolerance
        Private ReadOnly pEqualVector As Double
        Private ReadOnly pEqualPoint As Double

        Public Sub New(equalVector As Double, equalPoint As Double)
            pEqualVector = equalVector
            pEqualPoint = equalPoint
        End Sub

        Public ReadOnly Property EqualVector As Double
            Get
                Return pEqualVector
            End Get
        End Property

        Public ReadOnly Property EqualPoint As Double
            Get
                Return pEqualPoint
            End Get
        End Property

        ''' <summary>The tolerance used where none is given.</summary>
        Public Shared ReadOnly Property [Global] As Tolerance
            Get
                Return New Tolerance(0.000000000001, 0.0000000001)
            End Get
        End Property
    End Structure

End Namespace
