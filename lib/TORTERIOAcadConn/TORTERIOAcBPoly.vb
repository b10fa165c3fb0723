' The maker's boundary and catenary polylines (TORTERIO.TORTERIOAcadConn.TORTERIOAcBPoly and
' TORTERIOAcKPoly), written from the plug-in's calls: the boundary of the area around a point,
' found among the lines of the current view, and the sag curve of a cable between two points.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports MsgTypes = TORTERIO.TORTERIOTools.TORTERIOMessaging.MsgTypes

Namespace TORTERIO.TORTERIOAcadConn

    Public Class TORTERIOAcBPoly

        ''' <summary>
        ''' The lines of the base selection as a planar graph: nodes where lines end or cross,
        ''' edges between them (XY plane).
        ''' </summary>
        Public Class BPolyData
            Friend Nodes As New List(Of Point2d)
            Friend Adjacent As New List(Of List(Of Integer))
            Private ReadOnly pIndex As New Dictionary(Of String, Integer)
            Friend Tolerance As Double = 0.000001

            Public ReadOnly Property isReady As Boolean
                Get
                    Return Nodes.Count > 2 AndAlso Adjacent.Any(Function(a) a.Count > 0)
                End Get
            End Property

            Friend Function NodeAt(P As Point2d) As Integer
                Dim key As String = Math.Round(P.X / Tolerance).ToString & "|" & Math.Round(P.Y / Tolerance).ToString
                Dim idx As Integer
                If pIndex.TryGetValue(key, idx) Then Return idx
                Nodes.Add(P)
                Adjacent.Add(New List(Of Integer))
                pIndex.Add(key, Nodes.Count - 1)
                Return Nodes.Count - 1
            End Function

            Friend Sub AddEdge(A As Integer, B As Integer)
                If A = B OrElse Adjacent(A).Contains(B) Then Return
                Adjacent(A).Add(B)
                Adjacent(B).Add(A)
            End Sub

            Public Sub myFinalize()
                Nodes.Clear()
                Adjacent.Clear()
                pIndex.Clear()
            End Sub
        End Class

        ''' <summary>The corners (WCS) of the current view of the document.</summary>
        Public Shared Function getActiveViewPortCorners(Doc As Document, TrAct As Transaction, ErrorMessage As String) As Point3dCollection
            Try
                Using vtr As ViewTableRecord = Doc.Editor.GetCurrentView()
                    Dim dcs2wcs As Matrix3d = Matrix3d.Rotation(-vtr.ViewTwist, vtr.ViewDirection, vtr.Target) *
                                              Matrix3d.Displacement(vtr.Target - Point3d.Origin) *
                                              Matrix3d.PlaneToWorld(vtr.ViewDirection)
                    Dim c As Point2d = vtr.CenterPoint
                    Dim w As Double = vtr.Width / 2, h As Double = vtr.Height / 2
                    Dim res As New Point3dCollection
                    For Each d As Double() In {New Double() {-w, -h}, New Double() {w, -h}, New Double() {w, h}, New Double() {-w, h}}
                        res.Add(New Point3d(c.X + d(0), c.Y + d(1), 0).TransformBy(dcs2wcs))
                    Next
                    Return res
                End Using
            Catch ex As Exception
                TORTERIO.TORTERIOTools.TORTERIOMessaging.MessageAdd2(ErrorMessage, ex)
                Return Nothing
            End Try
        End Function

        ''' <summary>Entities of the types (DXF names, wildcards) on the layers whose extents meet the area of the corners.</summary>
        Public Shared Function getBaseSelection(Doc As Document, TrAct As Transaction, Corners As Point3dCollection, ObjectTypes As String, LayerFilter As String) As ObjectIdCollection
            Dim res As New ObjectIdCollection
            If Corners Is Nothing OrElse Corners.Count = 0 Then Return res
            Dim minX As Double = Double.MaxValue, minY As Double = Double.MaxValue, maxX As Double = Double.MinValue, maxY As Double = Double.MinValue
            For Each p As Point3d In Corners
                minX = Math.Min(minX, p.X) : minY = Math.Min(minY, p.Y) : maxX = Math.Max(maxX, p.X) : maxY = Math.Max(maxY, p.Y)
            Next
            Dim sel As SelectionSet = TORTERIOAcTools.getSelectionSet_ByObjectType(Doc.Editor, ObjectTypes, LayerFilter, True, False, "")
            If sel Is Nothing Then Return res
            For Each id As ObjectId In sel.GetObjectIds
                Dim ent As Entity = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Entity)
                If ent Is Nothing OrElse Not TypeOf ent Is Curve Then Continue For
                Dim ext As Extents3d = ent.GeometricExtents
                If ext.MaxPoint.X < minX OrElse ext.MinPoint.X > maxX OrElse ext.MaxPoint.Y < minY OrElse ext.MinPoint.Y > maxY Then Continue For
                res.Add(id)
            Next
            Return res
        End Function

        ''' <summary>Builds the planar graph of the curves: each curve as chords, split where they cross.</summary>
        Public Shared Function prepareBaseSelection(Doc As Document, TrAct As Transaction, Ids As ObjectIdCollection) As BPolyData
            Dim segs As New List(Of Point2d())
            Dim ext As Double = 0
            Dim curves As New List(Of Curve)
            For Each id As ObjectId In Ids
                Dim crv As Curve = TryCast(TrAct.GetObject(id, OpenMode.ForRead), Curve)
                If crv Is Nothing Then Continue For
                curves.Add(crv)
                Dim e As Extents3d = crv.GeometricExtents
                ext = Math.Max(ext, e.MinPoint.DistanceTo(e.MaxPoint))
            Next
            Dim data As New BPolyData
            data.Tolerance = Math.Max(ext, 1.0) * 0.000000001
            For Each crv As Curve In curves
                Dim pts As Point3dCollection = TORTERIOAcTools.CurveToPoints_SegArcsOnly(crv, Math.Max(ext, 1.0) / 1000.0, 0)
                For i As Integer = 0 To pts.Count - 2
                    segs.Add(New Point2d() {New Point2d(pts(i).X, pts(i).Y), New Point2d(pts(i + 1).X, pts(i + 1).Y)})
                Next
            Next
            ' split points (as fractions) per segment
            Dim cuts As New List(Of List(Of Double))
            For i As Integer = 0 To segs.Count - 1
                cuts.Add(New List(Of Double) From {0.0, 1.0})
            Next
            For i As Integer = 0 To segs.Count - 1
                For j As Integer = i + 1 To segs.Count - 1
                    Dim t, u As Double
                    If segIntersect(segs(i)(0), segs(i)(1), segs(j)(0), segs(j)(1), t, u) Then
                        cuts(i).Add(t)
                        cuts(j).Add(u)
                    End If
                Next
            Next
            For i As Integer = 0 To segs.Count - 1
                Dim a As Point2d = segs(i)(0), b As Point2d = segs(i)(1)
                Dim ts As List(Of Double) = cuts(i).Distinct.OrderBy(Function(x) x).ToList
                Dim prev As Integer = data.NodeAt(a)
                For k As Integer = 1 To ts.Count - 1
                    Dim nxt As Integer = data.NodeAt(New Point2d(a.X + (b.X - a.X) * ts(k), a.Y + (b.Y - a.Y) * ts(k)))
                    data.AddEdge(prev, nxt)
                    prev = nxt
                Next
            Next
            Return data
        End Function

        ''' <summary>Crossing of segments a-b and c-d as fractions t (on a-b) and u (on c-d).</summary>
        Private Shared Function segIntersect(A As Point2d, B As Point2d, C As Point2d, D As Point2d, ByRef T As Double, ByRef U As Double) As Boolean
            Dim rX As Double = B.X - A.X, rY As Double = B.Y - A.Y, sX As Double = D.X - C.X, sY As Double = D.Y - C.Y
            Dim den As Double = rX * sY - rY * sX
            If Math.Abs(den) < 1.0E-18 Then Return False
            T = ((C.X - A.X) * sY - (C.Y - A.Y) * sX) / den
            U = ((C.X - A.X) * rY - (C.Y - A.Y) * rX) / den
            Const eps As Double = 0.000000001
            Return T >= -eps AndAlso T <= 1 + eps AndAlso U >= -eps AndAlso U <= 1 + eps
        End Function

        ''' <summary>Asks for a point inside the area (WCS); a point with NaN coordinates when none was given.</summary>
        Public Shared Function getInnerPoint(Doc As Document, Prompt As String, ErrorMessage As String) As Point3d
            Dim p As Point3d
            If TORTERIOAcTools.getPoint(Doc.Editor, Prompt, p) Then Return TORTERIOAcTools.getWcsPoint(Doc, p)
            TORTERIOAcConn.AcSendMessage(ErrorMessage, True, False, True)
            Return New Point3d(Double.NaN, Double.NaN, Double.NaN)
        End Function

        ''' <summary>
        ''' The closed polyline around the smallest area of the graph that holds Pnt; Nothing when
        ''' Pnt lies in no closed area.
        ''' </summary>
        Public Shared Function findOutline(Doc As Document, TrAct As Transaction, Pnt As Point3d, Data As BPolyData) As Curve
            If Data Is Nothing OrElse Not Data.isReady OrElse Double.IsNaN(Pnt.X) Then Return Nothing
            Dim P As New Point2d(Pnt.X, Pnt.Y)
            ' edges crossed by the ray from P towards +X, nearest first
            Dim crossed As New List(Of Tuple(Of Double, Integer, Integer))
            For a As Integer = 0 To Data.Nodes.Count - 1
                For Each b As Integer In Data.Adjacent(a)
                    If b < a Then Continue For
                    Dim na As Point2d = Data.Nodes(a), nb As Point2d = Data.Nodes(b)
                    If (na.Y > P.Y) = (nb.Y > P.Y) Then Continue For
                    Dim x As Double = na.X + (P.Y - na.Y) * (nb.X - na.X) / (nb.Y - na.Y)
                    If x > P.X Then crossed.Add(Tuple.Create(x, a, b))
                Next
            Next
            ' the first face traced from them with positive area that holds P (an island's edges trace its outside clockwise, or its inside)
            For Each c As Tuple(Of Double, Integer, Integer) In crossed.OrderBy(Function(t) t.Item1)
                Dim face As Curve = traceFace(Data, P, c.Item2, c.Item3)
                If face IsNot Nothing Then Return face
            Next
            Return Nothing
        End Function

        ''' <summary>The closed polyline of the face left of edge ea-eb (turned so that P lies to its left); Nothing unless its area is positive and it holds P.</summary>
        Private Shared Function traceFace(Data As BPolyData, P As Point2d, ea As Integer, eb As Integer) As Curve
            ' orient the edge so that P lies to its left
            Dim pa As Point2d = Data.Nodes(ea), pb As Point2d = Data.Nodes(eb)
            If (pb.X - pa.X) * (P.Y - pa.Y) - (pb.Y - pa.Y) * (P.X - pa.X) < 0 Then
                Dim tmp As Integer = ea : ea = eb : eb = tmp
            End If
            Dim ring As New List(Of Integer) From {ea}
            Dim u As Integer = ea, v As Integer = eb
            Dim guard As Integer = 0
            Do
                ring.Add(v)
                Dim w As Integer = nextLeft(Data, u, v)
                u = v : v = w
                guard += 1
                If guard > Data.Nodes.Count * 4 + 10 Then Return Nothing
            Loop Until u = ea AndAlso v = eb
            ring.RemoveAt(ring.Count - 1)
            ' drop dead-end spikes (a-b-a)
            Dim changed As Boolean = True
            While changed AndAlso ring.Count > 2
                changed = False
                For i As Integer = 0 To ring.Count - 1
                    Dim prv As Integer = ring((i - 1 + ring.Count) Mod ring.Count), nxt As Integer = ring((i + 1) Mod ring.Count)
                    If prv = nxt Then
                        ring.RemoveAt(i)
                        ring.RemoveAt(If(i < ring.Count, i, 0))
                        changed = True
                        Exit For
                    End If
                Next
            End While
            If ring.Count < 3 Then Return Nothing
            Dim poly As New Point3dCollection
            Dim area As Double = 0
            For i As Integer = 0 To ring.Count - 1
                Dim p1 As Point2d = Data.Nodes(ring(i)), p2 As Point2d = Data.Nodes(ring((i + 1) Mod ring.Count))
                area += p1.X * p2.Y - p2.X * p1.Y
                poly.Add(New Point3d(p1.X, p1.Y, 0))
            Next
            If area <= 0 OrElse Not PolygonTools.Contains(poly, New Point3d(P.X, P.Y, 0)) Then Return Nothing
            Dim pl As New Polyline
            For i As Integer = 0 To poly.Count - 1
                pl.AddVertexAt(i, New Point2d(poly(i).X, poly(i).Y), 0, 0, 0)
            Next
            pl.Closed = True
            Return pl
        End Function

        ''' <summary>At v, coming from u, the neighbour that keeps the face on the left (smallest clockwise turn from the way back).</summary>
        Private Shared Function nextLeft(Data As BPolyData, U As Integer, V As Integer) As Integer
            Dim pv As Point2d = Data.Nodes(V)
            Dim back As Double = Math.Atan2(Data.Nodes(U).Y - pv.Y, Data.Nodes(U).X - pv.X)
            Dim best As Integer = U, bestCw As Double = Double.MaxValue
            For Each w As Integer In Data.Adjacent(V)
                If w = U Then Continue For
                Dim ang As Double = Math.Atan2(Data.Nodes(w).Y - pv.Y, Data.Nodes(w).X - pv.X)
                Dim cw As Double = back - ang
                While cw <= 0 : cw += 2 * Math.PI : End While
                While cw > 2 * Math.PI : cw -= 2 * Math.PI : End While
                If cw < bestCw Then bestCw = cw : best = w
            Next
            Return best
        End Function

        ''' <summary>Command: the boundary polyline around a point shown by the user, among the lines of the current view.</summary>
        Public Shared Sub createBPoly(Doc As Document)
            Dim data As BPolyData = Nothing
            Using lck As DocumentLock = Doc.LockDocument()
                Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                    Try
                        Dim corners As Point3dCollection = getActiveViewPortCorners(Doc, tr, "Ungültige Koordinatenermittlung der aktuellen Ansicht")
                        Dim ids As ObjectIdCollection = getBaseSelection(Doc, tr, corners, "*LINE*,ARC,CIRCLE", "*")
                        If ids.Count = 0 Then
                            TORTERIOAcConn.AcSendMessage("Keine Grenzelemente in der Ansicht", True, False, True)
                            Return
                        End If
                        data = prepareBaseSelection(Doc, tr, ids)
                        Dim p As Point3d = getInnerPoint(Doc, vbLf & "Punkt in Fläche zeigen: ", "Ungültiger Punkt oder Punktwahl abgebrochen")
                        Dim outline As Curve = findOutline(Doc, tr, p, data)
                        If outline Is Nothing Then
                            If Not Double.IsNaN(p.X) Then TORTERIOAcConn.AcSendMessage("Keine geschlossene Fläche um den Punkt gefunden", True, False, True)
                            Return
                        End If
                        outline.SetDatabaseDefaults(Doc.Database)
                        Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, Doc.Database, OpenMode.ForWrite)
                        ms.AppendEntity(outline)
                        tr.AddNewlyCreatedDBObject(outline, True)
                        tr.Commit()
                    Finally
                        If data IsNot Nothing Then data.myFinalize()
                    End Try
                End Using
            End Using
        End Sub

    End Class

    ''' <summary>Catenaries (Kettenlinie): the curve of a hanging cable of given length between two points.</summary>
    Public Class TORTERIOAcKPoly

        ''' <summary>
        ''' Points of the catenary of length Length from P1 to P2 (Y is up), every StepX along X
        ''' (ends included). A length not longer than the chord gives the straight line.
        ''' </summary>
        Public Shared Function getKettenLinie2(P1 As Point2d, P2 As Point2d, Length As Double, StepX As Double) As Point2dCollection
            Dim res As New Point2dCollection
            Dim a1 As Point2d = P1, a2 As Point2d = P2
            Dim reversed As Boolean = a2.X < a1.X
            If reversed Then a1 = P2 : a2 = P1
            Dim h As Double = a2.X - a1.X, v As Double = a2.Y - a1.Y
            If h < 0.000000001 OrElse Length <= Math.Sqrt(h * h + v * v) * (1 + 0.000000001) Then
                res.Add(P1) : res.Add(P2)
                Return res
            End If
            ' sinh(z)/z = sqrt(L^2 - v^2)/h, solved for z by bisection
            Dim r As Double = Math.Sqrt(Length * Length - v * v) / h
            Dim lo As Double = 0.000000001, hi As Double = 1.0
            While Math.Sinh(hi) / hi < r : hi *= 2 : End While
            For it As Integer = 1 To 200
                Dim m As Double = (lo + hi) / 2
                If Math.Sinh(m) / m < r Then lo = m Else hi = m
            Next
            Dim z As Double = (lo + hi) / 2
            Dim a As Double = h / (2 * z)
            Dim q As Double = v / Length
            Dim x0 As Double = (a1.X + a2.X) / 2 - a * 0.5 * Math.Log((1 + q) / (1 - q))
            Dim c As Double = a1.Y - a * Math.Cosh((a1.X - x0) / a)
            Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(h / If(StepX > 0, StepX, h / 50))))
            n = Math.Min(n, 100000)
            Dim pts As New List(Of Point2d)
            For k As Integer = 0 To n
                Dim x As Double = a1.X + h * k / n
                pts.Add(New Point2d(x, a * Math.Cosh((x - x0) / a) + c))
            Next
            pts(0) = a1 : pts(pts.Count - 1) = a2
            If reversed Then pts.Reverse()
            For Each p As Point2d In pts
                res.Add(p)
            Next
            Return res
        End Function

        ''' <summary>Command: asks for two points and the cable length and draws the catenary as a polyline.</summary>
        Public Shared Sub createKPoly(Doc As Document)
            Dim ed As Editor = Doc.Editor
            Dim p1, p2 As Point3d
            If Not TORTERIOAcTools.getPoint(ed, vbLf & "Anfangspunkt: ", p1) Then Return
            p2 = p1
            If Not TORTERIOAcTools.getPoint(ed, vbLf & "Endpunkt: ", p2, False, -1, True) Then Return
            p1 = TORTERIOAcTools.getWcsPoint(Doc, p1) : p2 = TORTERIOAcTools.getWcsPoint(Doc, p2)
            Dim chord As Double = New Point2d(p1.X, p1.Y).GetDistanceTo(New Point2d(p2.X, p2.Y))
            Dim len As Double
            If Not TORTERIOAcTools.getDistance(ed, vbLf & "Seillänge: ", chord * 1.02, False, False, len) Then Return
            Dim pts As Point2dCollection = getKettenLinie2(New Point2d(p1.X, p1.Y), New Point2d(p2.X, p2.Y), len, chord / 100.0)
            Using lck As DocumentLock = Doc.LockDocument()
                Using tr As Transaction = Doc.Database.TransactionManager.StartTransaction()
                    Dim pl As New Polyline
                    pl.SetDatabaseDefaults(Doc.Database)
                    For i As Integer = 0 To pts.Count - 1
                        pl.AddVertexAt(i, pts(i), 0, 0, 0)
                    Next
                    pl.Elevation = p1.Z
                    Dim ms As BlockTableRecord = TORTERIOAcTools.getModelSpace(tr, Doc.Database, OpenMode.ForWrite)
                    ms.AppendEntity(pl)
                    tr.AddNewlyCreatedDBObject(pl, True)
                    tr.Commit()
                End Using
            End Using
        End Sub

    End Class

End Namespace
