' The maker's drawing helpers (TORTERIO.TORTERIOAcadConn.TORTERIOAcTools), part 3: geometry -
' polar points, angles, UCS/WCS, intersections, curves to points, splitting and offsets.
Imports Bricscad.ApplicationServices
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace TORTERIO.TORTERIOAcadConn

    Partial Public Module TORTERIOAcTools

#Region "Points and angles"
        Public Function getPolarPoint(BasePoint As Point3d, Distance As Double, Angle As Double) As Point3d
            Return New Point3d(BasePoint.X + Distance * Math.Cos(Angle), BasePoint.Y + Distance * Math.Sin(Angle), BasePoint.Z)
        End Function

        Public Function getPolarPoint(BasePoint As Point2d, Distance As Double, Angle As Double) As Point2d
            Return New Point2d(BasePoint.X + Distance * Math.Cos(Angle), BasePoint.Y + Distance * Math.Sin(Angle))
        End Function

        ''' <summary>Direction from P1 to P2 in the XY plane, 0..2*PI counter-clockwise from the X axis.</summary>
        Private Function angleXY(dx As Double, dy As Double) As Double
            Dim a As Double = Math.Atan2(dy, dx)
            If a < 0 Then a += 2 * Math.PI
            Return a
        End Function

        Public Function getAngle(P1 As Point3d, P2 As Point3d) As Double
            Return angleXY(P2.X - P1.X, P2.Y - P1.Y)
        End Function

        Public Function getAngle(P1 As Point2d, P2 As Point2d) As Double
            Return angleXY(P2.X - P1.X, P2.Y - P1.Y)
        End Function

        Public Function getAngle(P1 As Double(), P2 As Double()) As Double
            Return angleXY(P2(0) - P1(0), P2(1) - P1(1))
        End Function

        ''' <summary>A point given in the document's current UCS, in world coordinates.</summary>
        Public Function getWcsPoint(Doc As Document, UcsPoint As Point3d) As Point3d
            Return UcsPoint.TransformBy(Doc.Editor.CurrentUserCoordinateSystem)
        End Function

        ''' <summary>A world point in the document's current UCS.</summary>
        Public Function getUcsPoint(Doc As Document, WcsPoint As Point3d) As Point3d
            Return WcsPoint.TransformBy(Doc.Editor.CurrentUserCoordinateSystem.Inverse)
        End Function

        Public Function getNearestPointInCollection(Pnt As Point3d, Points As Point3dCollection) As Point3d
            If Points Is Nothing OrElse Points.Count = 0 Then Throw New ArgumentException("Keine Punkte zur Auswahl")
            Dim best As Point3d = Points(0)
            For Each p As Point3d In Points
                If p.DistanceTo(Pnt) < best.DistanceTo(Pnt) Then best = p
            Next
            Return best
        End Function

        ''' <summary>
        ''' Removes points closer than Tolerance to the point kept before them; with
        ''' RemoveClosing also a last point that repeats the first.
        ''' </summary>
        Public Function cleanDuplicatePoints(Points As Point3dCollection, Optional Tolerance As Double = 0.000001, Optional RemoveClosing As Boolean = False) As Point3dCollection
            Dim res As New Point3dCollection
            If Points Is Nothing Then Return res
            For Each p As Point3d In Points
                If res.Count = 0 OrElse res(res.Count - 1).DistanceTo(p) > Tolerance Then res.Add(p)
            Next
            If RemoveClosing AndAlso res.Count > 1 AndAlso res(0).DistanceTo(res(res.Count - 1)) <= Tolerance Then res.RemoveAt(res.Count - 1)
            Return res
        End Function

        ''' <summary>Z at Pnt (X, Y) on the plane through three points.</summary>
        Public Function TORTERIOMath_ZfromPlane(P1 As Point3d, P2 As Point3d, P3 As Point3d, Pnt As Point3d) As Double
            Dim n As Vector3d = (P2 - P1).CrossProduct(P3 - P1)
            If Math.Abs(n.Z) < 0.000000000001 Then Throw New ArgumentException("Die drei Punkte spannen keine Ebene mit eindeutiger Höhe auf")
            Return P1.Z - (n.X * (Pnt.X - P1.X) + n.Y * (Pnt.Y - P1.Y)) / n.Z
        End Function

        Public Sub getObjectExtents(Ent As Entity, ByRef MinPoint As Point3d, ByRef MaxPoint As Point3d)
            Dim ext As Extents3d = Ent.GeometricExtents
            MinPoint = ext.MinPoint
            MaxPoint = ext.MaxPoint
        End Sub
#End Region

#Region "Curves"
        Public Function getIntersectPoints(Ent1 As Entity, Ent2 As Entity, Mode As Intersect, Optional ProjectionPlane As Plane = Nothing) As Point3dCollection
            Dim pts As New Point3dCollection
            If ProjectionPlane Is Nothing Then
                Ent1.IntersectWith(Ent2, Mode, pts, IntPtr.Zero, IntPtr.Zero)
            Else
                Ent1.IntersectWith(Ent2, Mode, ProjectionPlane, pts, IntPtr.Zero, IntPtr.Zero)
            End If
            Return pts
        End Function

        ''' <summary>The curve projected onto the XY plane of the world.</summary>
        Public Function CurveProject(Crv As Entity) As Curve
            Return CType(Crv, Curve).GetOrthoProjectedCurve(New Plane(Point3d.Origin, Vector3d.ZAxis))
        End Function

        Public Function CurveLength(Crv As Curve) As Double
            Return Crv.GetDistanceAtParameter(Crv.EndParam) - Crv.GetDistanceAtParameter(Crv.StartParam)
        End Function

        ''' <summary>Direction (XY angle) of the curve at the point of it nearest to Pnt.</summary>
        Public Function CurvePointAngle(Crv As Curve, Pnt As Point3d) As Double
            Dim prm As Double = Crv.GetParameterAtPoint(Crv.GetClosestPointTo(Pnt, False))
            Dim v As Vector3d = Crv.GetFirstDerivative(prm)
            Return angleXY(v.X, v.Y)
        End Function

        ''' <summary>Keeps the start point and direction of the line and gives it the length.</summary>
        Public Sub LineSetLength(Ln As Line, Length As Double)
            Dim dir As Vector3d = Ln.StartPoint.GetVectorTo(Ln.EndPoint)
            If dir.Length = 0 Then Return
            Ln.EndPoint = Ln.StartPoint + dir.GetNormal.MultiplyBy(Length)
        End Sub

        ''' <summary>
        ''' Points along the curve CurveId: with ByDistance every Value units from the start (with
        ''' Equalize the step is evened out so that the last one ends on the end point), else
        ''' Value equal parts. Start and end point are always included.
        ''' </summary>
        Public Function CurveToPoints(TrAct As Transaction, CurveId As ObjectId, Value As Double, Optional ByDistance As Boolean = False, Optional Equalize As Boolean = False) As Point3dCollection
            Dim crv As Curve = CType(TrAct.GetObject(CurveId, OpenMode.ForRead), Curve)
            Dim len As Double = CurveLength(crv)
            Dim startDist As Double = crv.GetDistanceAtParameter(crv.StartParam)
            Dim res As New Point3dCollection
            Dim stepLen As Double
            If ByDistance Then
                If Value <= 0 Then Throw New ArgumentException("Abstand muss > 0 sein")
                stepLen = Value
                If Equalize Then stepLen = len / Math.Max(1, Math.Round(len / Value))
            Else
                Dim parts As Integer = CInt(Math.Round(Value))
                If parts < 1 Then parts = 1
                stepLen = len / parts
            End If
            Dim d As Double = 0
            While d < len - stepLen * 0.000001
                res.Add(crv.GetPointAtDist(startDist + d))
                d += stepLen
            End While
            res.Add(crv.EndPoint)
            Return res
        End Function

        ''' <summary>
        ''' Points of the curve: its vertices along straight segments, and arcs or other bent parts
        ''' divided into pieces of at most SegDist (and at most Tolerance off the curve when given).
        ''' </summary>
        Public Function CurveToPoints_SegArcsOnly(Crv As Curve, SegDist As Double, Optional Tolerance As Double = 0) As Point3dCollection
            Dim res As New Point3dCollection
            Dim pieces As New List(Of Double()) ' {fromParam, toParam, straight 1/0}
            If TypeOf Crv Is Line Then
                pieces.Add(New Double() {Crv.StartParam, Crv.EndParam, 1})
            ElseIf TypeOf Crv Is Polyline Then
                Dim pl As Polyline = CType(Crv, Polyline)
                Dim segs As Integer = If(pl.Closed, pl.NumberOfVertices, pl.NumberOfVertices - 1)
                For i As Integer = 0 To segs - 1
                    pieces.Add(New Double() {i, i + 1, If(pl.GetBulgeAt(i) = 0, 1, 0)})
                Next
            ElseIf TypeOf Crv Is Polyline3d Then
                For i As Integer = 0 To CInt(Math.Round(Crv.EndParam)) - 1
                    pieces.Add(New Double() {i, i + 1, 1})
                Next
            Else
                pieces.Add(New Double() {Crv.StartParam, Crv.EndParam, 0})
            End If
            For Each pc As Double() In pieces
                Dim d0 As Double = Crv.GetDistanceAtParameter(pc(0))
                Dim d1 As Double = Crv.GetDistanceAtParameter(pc(1))
                Dim pStart As Point3d = Crv.GetPointAtParameter(pc(0))
                addPoint(res, pStart)
                If pc(2) = 0 Then
                    Dim n As Integer = segmentCount(d1 - d0, SegDist, Tolerance, pStart, Crv.GetPointAtDist((d0 + d1) / 2), Crv.GetPointAtParameter(pc(1)))
                    For k As Integer = 1 To n - 1
                        addPoint(res, Crv.GetPointAtDist(d0 + (d1 - d0) * k / n))
                    Next
                End If
            Next
            addPoint(res, Crv.GetPointAtParameter(Crv.EndParam))
            Return res
        End Function

        Private Sub addPoint(Pts As Point3dCollection, P As Point3d)
            If Pts.Count = 0 OrElse Pts(Pts.Count - 1).DistanceTo(P) > 0.000000001 Then Pts.Add(P)
        End Sub

        ''' <summary>
        ''' Number of pieces for a bent part of length Length: pieces of at most SegDist, and with
        ''' Tolerance > 0 so many that the chord stays within Tolerance of an arc through the
        ''' start, middle and end points.
        ''' </summary>
        Friend Function segmentCount(Length As Double, SegDist As Double, Tolerance As Double, P0 As Point3d, PMid As Point3d, P1 As Point3d) As Integer
            Dim n As Integer = 1
            If SegDist > 0 Then n = Math.Max(1, CInt(Math.Ceiling(Length / SegDist - 0.000000001)))
            If Tolerance > 0 Then
                Dim chord As Double = P0.DistanceTo(P1)
                Dim sag As Double = PMid.DistanceTo(New Point3d((P0.X + P1.X) / 2, (P0.Y + P1.Y) / 2, (P0.Z + P1.Z) / 2))
                If sag > 0.000000001 Then
                    Dim r As Double = (chord * chord / 4 + sag * sag) / (2 * sag)
                    Dim totalAngle As Double = Length / r
                    Dim maxAngle As Double = 2 * Math.Acos(Math.Max(-1, 1 - Tolerance / r))
                    If maxAngle > 0 Then n = Math.Max(n, CInt(Math.Ceiling(totalAngle / maxAngle)))
                End If
            End If
            Return Math.Min(n, 100000)
        End Function

        ''' <summary>
        ''' Splits the curve at those points that lie on it (within Tolerance). Pieces shorter than
        ''' MinLength are dropped. The pieces are not in the database.
        ''' </summary>
        Public Function getSplitCurves(TrAct As Transaction, Doc As Document, Crv As Curve, Points As Point3dCollection, Tolerance As Double, Optional MinLength As Double = 0) As DBObjectCollection
            Dim prms As New List(Of Double)
            For Each p As Point3d In Points
                Dim onCrv As Point3d = Crv.GetClosestPointTo(p, False)
                If onCrv.DistanceTo(p) > Tolerance Then Continue For
                Dim prm As Double = Crv.GetParameterAtPoint(onCrv)
                If Not Crv.Closed AndAlso (Math.Abs(prm - Crv.StartParam) <= Tolerance OrElse Math.Abs(prm - Crv.EndParam) <= Tolerance) Then Continue For
                If prms.Any(Function(x) Math.Abs(x - prm) <= Tolerance) Then Continue For
                prms.Add(prm)
            Next
            Dim res As New DBObjectCollection
            If prms.Count = 0 Then Return res
            prms.Sort()
            Dim dc As New DoubleCollection(prms.ToArray)
            For Each obj As DBObject In Crv.GetSplitCurves(dc)
                Dim piece As Curve = TryCast(obj, Curve)
                If piece IsNot Nothing AndAlso MinLength > 0 AndAlso CurveLength(piece) < MinLength Then
                    piece.Dispose()
                Else
                    res.Add(obj)
                End If
            Next
            Return res
        End Function

        ''' <summary>Offsets a curve through its COM object; returns the new COM entities.</summary>
        Public Function OffsetCOM(Ent As BricscadDb.AcadEntity, Distance As Double) As Array
            Return CType(CObj(Ent).Offset(Distance), Array)
        End Function
#End Region

    End Module

End Namespace
