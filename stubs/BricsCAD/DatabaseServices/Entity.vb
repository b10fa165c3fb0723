' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): Entity, the base of every object of
' the in-memory drawing that has a place in a block: layer, colour, linetype, lineweight, visibility,
' transform, extents, explode and intersections.
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public MustInherit Class Entity
        Inherits DBObject

        Friend mLayer As String = "0"
        Friend mColor As Color = Color.FromColorIndex(ColorMethod.ByLayer, 256)
        Friend mLinetype As String = "ByLayer"
        Friend mLinetypeScale As Double = 1.0
        Friend mLineWeight As LineWeight = LineWeight.ByLayer
        Friend mVisible As Boolean = True
        Friend mAnnotative As AnnotativeStates = AnnotativeStates.NotApplicable
        ''' <summary>Which of layer (1), colour (2), linetype (4), linetype scale (8), lineweight (16) were given.</summary>
        Friend mSetMask As Integer

        ''' <summary>The drawing that names layers and linetypes for this entity.</summary>
        Private ReadOnly Property NamingDb As Database
            Get
                Return If(mDb, HostApplicationServices.WorkingDatabase)
            End Get
        End Property

        ''' <summary>The id of the record with this name in the table (table of the naming database), or Null without a database.</summary>
        Friend Function NamedSymbolId(table As Func(Of Database, ObjectId), name As String) As ObjectId
            Dim db = NamingDb
            If db Is Nothing Then Return ObjectId.Null
            Return db.SymbolId(table(db), name)
        End Function

        Public Property Layer As String
            Get
                Return mLayer
            End Get
            Set(value As String)
                Dim db = NamingDb
                If db IsNot Nothing Then
                    Dim id = db.LayerTableRecordId(value)
                    If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "layer not found: " & value)
                    mLayer = DirectCast(id.Target, SymbolTableRecord).Name
                Else
                    mLayer = value
                End If
                mSetMask = mSetMask Or 1
            End Set
        End Property

        Public Property LayerId As ObjectId
            Get
                Return NamedSymbolId(Function(d) d.LayerTableId, mLayer)
            End Get
            Set(value As ObjectId)
                mLayer = SymbolTableRecord.RecordName(Of LayerTableRecord)(value, "layer")
                mSetMask = mSetMask Or 1
            End Set
        End Property

        Public Property Color As Color
            Get
                Return mColor
            End Get
            Set(value As Color)
                mColor = value
                mSetMask = mSetMask Or 2
            End Set
        End Property

        Public Property ColorIndex As Integer
            Get
                If mColor Is Nothing OrElse mColor.ColorMethod = ColorMethod.ByLayer Then Return 256
                If mColor.ColorMethod = ColorMethod.ByBlock Then Return 0
                Return mColor.ColorIndex
            End Get
            Set(value As Integer)
                If value = 256 Then
                    mColor = Color.FromColorIndex(ColorMethod.ByLayer, 256)
                ElseIf value = 0 Then
                    mColor = Color.FromColorIndex(ColorMethod.ByBlock, 0)
                Else
                    mColor = Color.FromColorIndex(ColorMethod.ByAci, CShort(value))
                End If
                mSetMask = mSetMask Or 2
            End Set
        End Property

        Public Property Linetype As String
            Get
                Return mLinetype
            End Get
            Set(value As String)
                Dim db = NamingDb
                If db IsNot Nothing Then
                    Dim id = db.SymbolId(db.LinetypeTableId, value)
                    If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "linetype not found: " & value)
                    mLinetype = DirectCast(id.Target, SymbolTableRecord).Name
                Else
                    mLinetype = value
                End If
                mSetMask = mSetMask Or 4
            End Set
        End Property

        Public Property LinetypeId As ObjectId
            Get
                Return NamedSymbolId(Function(d) d.LinetypeTableId, mLinetype)
            End Get
            Set(value As ObjectId)
                mLinetype = SymbolTableRecord.RecordName(Of LinetypeTableRecord)(value, "linetype")
                mSetMask = mSetMask Or 4
            End Set
        End Property

        Public Property LinetypeScale As Double
            Get
                Return mLinetypeScale
            End Get
            Set(value As Double)
                mLinetypeScale = value
                mSetMask = mSetMask Or 8
            End Set
        End Property

        Public Property LineWeight As LineWeight
            Get
                Return mLineWeight
            End Get
            Set(value As LineWeight)
                mLineWeight = value
                mSetMask = mSetMask Or 16
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(value As Boolean)
                mVisible = value
            End Set
        End Property

        Public Property Annotative As AnnotativeStates
            Get
                Return mAnnotative
            End Get
            Set(value As AnnotativeStates)
                mAnnotative = value
            End Set
        End Property

        ''' <summary>The block that holds the entity.</summary>
        Public ReadOnly Property BlockId As ObjectId
            Get
                Return mOwnerId
            End Get
        End Property

        Public ReadOnly Property BlockName As String
            Get
                Dim b = TryCast(mOwnerId.Target, BlockTableRecord)
                Return If(b Is Nothing, "", b.Name)
            End Get
        End Property

        ''' <summary>Takes the drawing's current layer, colour, linetype and lineweight.</summary>
        Public Sub SetDatabaseDefaults()
            SetDatabaseDefaults(NamingDb)
        End Sub

        Public Sub SetDatabaseDefaults(db As Database)
            If db Is Nothing Then Return
            ApplyDefaults(db, 0)
        End Sub

        ''' <summary>The drawing's current layer, colour, linetype ... for the properties not in the mask.</summary>
        Friend Sub ApplyDefaults(db As Database, keep As Integer)
            Dim lay = TryCast(db.Clayer.Target, SymbolTableRecord)
            If lay IsNot Nothing AndAlso (keep And 1) = 0 Then mLayer = lay.Name
            If (keep And 2) = 0 Then mColor = db.Cecolor
            Dim lt = TryCast(db.Celtype.Target, SymbolTableRecord)
            If lt IsNot Nothing AndAlso (keep And 4) = 0 Then mLinetype = lt.Name
            If (keep And 8) = 0 Then mLinetypeScale = db.Celtscale
            If (keep And 16) = 0 Then mLineWeight = db.Celweight
            mSetMask = 31
        End Sub

        Public Sub SetPropertiesFrom(source As Entity)
            mLayer = source.mLayer
            mColor = source.mColor
            mLinetype = source.mLinetype
            mLinetypeScale = source.mLinetypeScale
            mLineWeight = source.mLineWeight
            mVisible = source.mVisible
            mSetMask = 31
        End Sub

        '--- geometry ---------------------------------------------------------------------------------

        Public Overridable Sub TransformBy(transform As Matrix3d)
            ' Any entity class that doesn't override this throws NotApplicable, while in the
            ' BricsCAD API lines, circles, texts and most other entities can be transformed.
            Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "this entity can't be transformed")
        End Sub

        ''' <summary>The points whose box is the entity's extents (empty: no extents).</summary>
        Friend Overridable Function ExtentPoints() As IEnumerable(Of V3)
            Return New V3() {}
        End Function

        Public ReadOnly Property Bounds As Extents3d?
            Get
                Dim first = True
                Dim e As Extents3d = Nothing
                For Each p In ExtentPoints()
                    If first Then
                        e = New Extents3d(p.P(), p.P())
                        first = False
                    Else
                        e.AddPoint(p.P())
                    End If
                Next
                If first Then Return Nothing
                Return e
            End Get
        End Property

        Public ReadOnly Property GeometricExtents As Extents3d
            Get
                Dim b = Bounds
                If Not b.HasValue Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "entity has no extents")
                Return b.Value
            End Get
        End Property

        ''' <summary>Whether all of the entity lies in one plane.</summary>
        Public ReadOnly Property IsPlanar As Boolean
            Get
                Dim pts As New List(Of V3)
                Dim normals As New List(Of V3)
                For Each sg In CurveSegs()
                    pts.Add(sg.A) : pts.Add(sg.B)
                    If sg.IsArc Then pts.Add(sg.C) : normals.Add(sg.N)
                Next
                If pts.Count = 0 Then pts.AddRange(ExtentPoints())
                Dim n = If(normals.Count > 0, normals(0), V3.Zero)
                If n.Length() = 0 Then
                    For i = 1 To pts.Count - 1
                        For j = i + 1 To pts.Count - 1
                            Dim c = (pts(i) - pts(0)).Cross(pts(j) - pts(0))
                            If c.Length() > 0.000000001 * Math.Max(1, (pts(i) - pts(0)).Length() * (pts(j) - pts(0)).Length()) Then n = c.Unit() : Exit For
                        Next
                        If n.Length() > 0 Then Exit For
                    Next
                End If
                If n.Length() = 0 Then Return True
                Dim tol = 0.00000001 * Math.Max(1, pts.Max(Function(p) p.Length()))
                If normals.Any(Function(m) m.Cross(n).Length() > 0.000000001) Then Return False
                Return pts.All(Function(p) Math.Abs((p - pts(0)).Dot(n)) <= tol)
            End Get
        End Property

        ''' <summary>
        ''' Adds no points unless a subclass overrides it, while in the BricsCAD API an entity such
        ''' as a line reports its stretch points here.
        ''' </summary>
        Public Overridable Sub GetStretchPoints(stretchPoints As Point3dCollection)
        End Sub

        ''' <summary>The simpler entities that the entity is made of.</summary>
        Public Overridable Sub Explode(entitySet As DBObjectCollection)
            Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "this entity can't be exploded")
        End Sub

        ''' <summary>The pieces the entity is drawn with, for intersections (none for a text, a point ...).</summary>
        Friend Overridable Function CurveSegs() As List(Of Seg)
            Return New List(Of Seg)
        End Function

        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As IntPtr, otherGraphicSystemMarker As IntPtr)
            ' Both graphic system markers are ignored in this stub, so the whole entities are
            ' always intersected, while in the BricsCAD API a nonzero marker selects a subentity.
            For Each p In Intersections.Find(Me, entityPointer, intersectType, Nothing)
                points.Add(p.P())
            Next
        End Sub

        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, points As Point3dCollection, thisGraphicSystemMarker As Long, otherGraphicSystemMarker As Long)
            IntersectWith(entityPointer, intersectType, points, New IntPtr(thisGraphicSystemMarker), New IntPtr(otherGraphicSystemMarker))
        End Sub

        Public Sub IntersectWith(entityPointer As Entity, intersectType As Intersect, projectionPlane As Plane, points As Point3dCollection, thisGraphicSystemMarker As IntPtr, otherGraphicSystemMarker As IntPtr)
            ' The markers are ignored here too, and only the projection plane is passed on to the
            ' intersection search.
            For Each p In Intersections.Find(Me, entityPointer, intersectType, projectionPlane)
                points.Add(p.P())
            Next
        End Sub

        '--- display (this host has no screen: nothing to draw or highlight) --------------------------

        Public Sub Draw()
        End Sub

        Public Sub Highlight()
        End Sub

        Public Sub Unhighlight()
        End Sub
    End Class
End Namespace
