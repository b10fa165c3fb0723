' The maker's polygon helper (TORTERIO.TORTERIOTools.MPolygon_TORTERIO), written from its callers:
' a closed boundary taken from a drawing curve, with a point-in-polygon test in plan.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace TORTERIO.TORTERIOTools

    Public Class MPolygon_TORTERIO

        ''' <summary>Pieces per parameter unit of polylines (so bulged segments are followed).</summary>
        Private Const StepsPerVertex As Integer = 16
        ''' <summary>Pieces for a whole curve of any other kind (circle, ellipse, spline ...).</summary>
        Private Const StepsPerCurve As Integer = 256

        Private ReadOnly pX As New List(Of Double)
        Private ReadOnly pY As New List(Of Double)

        ''' <summary>
        ''' Takes the boundary in plan (X, Y) from the curve, following it by its parameter. An
        ''' open curve is closed by the segment from its end back to its start.
        ''' </summary>
        Public Sub New(ByVal BoundaryCurve As Curve)
            If BoundaryCurve Is Nothing Then Throw New ArgumentNullException(NameOf(BoundaryCurve))
            Dim p0 As Double = BoundaryCurve.StartParam
            Dim p1 As Double = BoundaryCurve.EndParam
            Dim steps As Integer
            If TypeOf BoundaryCurve Is Polyline OrElse TypeOf BoundaryCurve Is Polyline2d OrElse TypeOf BoundaryCurve Is Polyline3d Then
                steps = Math.Max(1, CInt(Math.Ceiling(p1 - p0 - 0.000000001))) * StepsPerVertex
            Else
                steps = StepsPerCurve
            End If
            For i As Integer = 0 To steps
                Dim pt As Point3d = BoundaryCurve.GetPointAtParameter(p0 + (p1 - p0) * i / steps)
                AddVertex(pt.X, pt.Y)
            Next
            ' The closing vertex repeats the first one; the tests below close the ring themselves.
            If pX.Count > 1 AndAlso Math.Abs(pX(0) - pX(pX.Count - 1)) < 0.000000001 AndAlso Math.Abs(pY(0) - pY(pY.Count - 1)) < 0.000000001 Then
                pX.RemoveAt(pX.Count - 1)
                pY.RemoveAt(pY.Count - 1)
            End If
            If pX.Count < 3 Then Throw New ArgumentException("The curve does not enclose an area", NameOf(BoundaryCurve))
        End Sub

        Private Sub AddVertex(ByVal x As Double, ByVal y As Double)
            Dim n As Integer = pX.Count
            If n > 0 AndAlso Math.Abs(pX(n - 1) - x) < 0.000000001 AndAlso Math.Abs(pY(n - 1) - y) < 0.000000001 Then Return
            pX.Add(x)
            pY.Add(y)
        End Sub

        ''' <summary>
        ''' True if the point lies inside the boundary in plan (Z is ignored). A point whose
        ''' distance to the boundary is at most Tolerance counts as inside; with 0 only points on
        ''' the boundary itself do.
        ''' </summary>
        Public Function isInside2D(ByVal Pnt As Point3d, ByVal Tolerance As Double) As Boolean
            Dim x As Double = Pnt.X
            Dim y As Double = Pnt.Y
            Dim n As Integer = pX.Count
            Dim tol As Double = Math.Max(0.0, Tolerance)
            Dim inside As Boolean = False
            Dim j As Integer = n - 1
            For i As Integer = 0 To n - 1
                Dim xi As Double = pX(i), yi As Double = pY(i), xj As Double = pX(j), yj As Double = pY(j)
                If DistToSegment(x, y, xj, yj, xi, yi) <= tol Then Return True
                ' Even-odd rule: count the edges that a ray from the point towards +X crosses.
                If (yi > y) <> (yj > y) Then
                    Dim xCross As Double = xj + (y - yj) * (xi - xj) / (yi - yj)
                    If x < xCross Then inside = Not inside
                End If
                j = i
            Next
            Return inside
        End Function

        Private Shared Function DistToSegment(ByVal px As Double, ByVal py As Double,
                                              ByVal ax As Double, ByVal ay As Double,
                                              ByVal bx As Double, ByVal by As Double) As Double
            Dim dx As Double = bx - ax, dy As Double = by - ay
            Dim len2 As Double = dx * dx + dy * dy
            Dim t As Double = 0.0
            If len2 > 0 Then t = Math.Max(0.0, Math.Min(1.0, ((px - ax) * dx + (py - ay) * dy) / len2))
            Dim cx As Double = ax + t * dx - px, cy As Double = ay + t * dy - py
            Return Math.Sqrt(cx * cx + cy * cy)
        End Function

    End Class

End Namespace
