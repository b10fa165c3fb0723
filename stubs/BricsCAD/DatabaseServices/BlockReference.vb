' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): block references of the in-memory
' drawing with their attributes (AttributeCollection of AttributeReference ids), their transform,
' explode, extents and transforms.
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Class BlockReference
        Inherits Entity

        Friend mBlockId As ObjectId
        Friend mPos As V3
        Friend mRotation As Double
        Friend mScale As V3 = New V3(1, 1, 1)
        Friend mNormal As V3 = V3.ZAxis
        Friend mAttIds As New List(Of ObjectId)

        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            mPos = V3.Of(position)
            mBlockId = blockTableRecord
        End Sub

        Friend Sub New()
        End Sub

        Public Property BlockTableRecord As ObjectId
            Get
                Return mBlockId
            End Get
            Set(value As ObjectId)
                mBlockId = value
            End Set
        End Property

        ''' <summary>This host has no dynamic blocks: the block the reference shows.</summary>
        Public ReadOnly Property DynamicBlockTableRecord As ObjectId
            Get
                Return mBlockId
            End Get
        End Property

        Public ReadOnly Property IsDynamicBlock As Boolean
            Get
                ' This stub always reports False, whereas the real property is True when the
                ' referenced block is a dynamic block.
                Return False
            End Get
        End Property

        ''' <summary>The properties of a dynamic block (this host has no dynamic blocks: none).</summary>
        Public ReadOnly Property DynamicBlockReferencePropertyCollection As DynamicBlockReferencePropertyCollection
            Get
                Return New DynamicBlockReferencePropertyCollection()
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Dim b = TryCast(mBlockId.Target, BlockTableRecord)
                Return If(b Is Nothing, "", b.Name)
            End Get
        End Property

        Public Property Position As Point3d
            Get
                Return mPos.P()
            End Get
            Set(value As Point3d)
                mPos = V3.Of(value)
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return mRotation
            End Get
            Set(value As Double)
                mRotation = NormAngle(value)
            End Set
        End Property

        Public Property ScaleFactors As Scale3d
            Get
                Return New Scale3d(mScale.X, mScale.Y, mScale.Z)
            End Get
            Set(value As Scale3d)
                If value.X = 0 OrElse value.Y = 0 OrElse value.Z = 0 Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "zero scale")
                mScale = New V3(value.X, value.Y, value.Z)
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return mNormal.V()
            End Get
            Set(value As Vector3d)
                mNormal = V3.Of(value).Unit()
            End Set
        End Property

        Public ReadOnly Property AttributeCollection As AttributeCollection
            Get
                Return New AttributeCollection(Me)
            End Get
        End Property

        ''' <summary>Origin and axes of the block's coordinates in the drawing.</summary>
        Friend Sub Frame(ByRef o As V3, ByRef ex As V3, ByRef ey As V3, ByRef ez As V3)
            Dim ox = OcsX(mNormal), oy = OcsY(mNormal)
            Dim ux = ox * Math.Cos(mRotation) + oy * Math.Sin(mRotation)
            Dim uy = mNormal.Unit().Cross(ux)
            ex = ux * mScale.X : ey = uy * mScale.Y : ez = mNormal.Unit() * mScale.Z
            Dim b = TryCast(mBlockId.Target, BlockTableRecord)
            Dim bo = If(b Is Nothing, V3.Zero, b.mOrigin)
            o = mPos - ex * bo.X - ey * bo.Y - ez * bo.Z
        End Sub

        ''' <summary>Maps block coordinates into the drawing.</summary>
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Dim o As V3, ex As V3, ey As V3, ez As V3
                Frame(o, ex, ey, ez)
                Return Compose(o, ex, ey, ez)
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim o As V3, ex As V3, ey As V3, ez As V3
            Frame(o, ex, ey, ez)
            Dim p2 = mPos.ToTransformed(transform)
            Dim ex2 = ex.VecTransformed(transform), ey2 = ey.VecTransformed(transform), ez2 = ez.VecTransformed(transform)
            Dim mirror = Determinant(ex2, ey2, ez2) < 0
            Dim n2 = ez2.Unit()
            Dim ux = ex2.Unit()
            Dim sx = ex2.Length()
            If mirror Then ux = -ux : sx = -sx
            Dim q = ToOcs(n2, ux)
            mPos = p2
            mNormal = n2
            mRotation = NormAngle(Math.Atan2(q.Y, q.X))
            mScale = New V3(sx, ey2.Length(), ez2.Length())
            For Each att In Attributes()
                If att.mDb IsNot Nothing Then att.mDb.TransactionManager.RecordWrite(att)
                att.TransformBy(transform)
            Next
        End Sub

        Friend Function Attributes() As List(Of AttributeReference)
            Dim res As New List(Of AttributeReference)
            For Each oid In mAttIds
                Dim a = TryCast(oid.Target, AttributeReference)
                If a IsNot Nothing AndAlso Not a.IsErased Then res.Add(a)
            Next
            Return res
        End Function

        ''' <summary>The block's entities, mapped into the drawing (attribute definitions included, as tags).</summary>
        Public Overrides Sub Explode(entitySet As DBObjectCollection)
            Dim b = TryCast(mBlockId.Target, BlockTableRecord)
            If b Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "block not found")
            Dim m = BlockTransform
            For Each e In b.Entities()
                Dim c = DirectCast(e.Clone(), Entity)
                c.TransformBy(m)
                entitySet.Add(c)
            Next
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Dim pts As New List(Of V3)
            Dim b = TryCast(mBlockId.Target, BlockTableRecord)
            If b IsNot Nothing Then
                Dim m = BlockTransform
                For Each e In b.Entities()
                    If TypeOf e Is AttributeDefinition Then Continue For
                    For Each p In e.ExtentPoints()
                        pts.Add(p.ToTransformed(m))
                    Next
                Next
            End If
            For Each a In Attributes()
                If Not a.Invisible AndAlso a.TextString.Length > 0 Then pts.AddRange(a.ExtentPoints())
            Next
            Return pts
        End Function

        Friend Overrides Function CurveSegs() As List(Of Seg)
            Dim res As New List(Of Seg)
            Dim b = TryCast(mBlockId.Target, BlockTableRecord)
            If b Is Nothing Then Return res
            Dim m = BlockTransform
            For Each e In b.Entities()
                For Each sg In e.CurveSegs()
                    res.Add(sg.Transformed(m))
                Next
            Next
            Return res
        End Function

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            stretchPoints.Add(mPos.P())
        End Sub

        Friend Overrides Sub OnErased(erasing As Boolean)
            MyBase.OnErased(erasing)
            For Each oid In mAttIds
                Dim a = oid.Target
                If a IsNot Nothing AndAlso a.mErased <> erasing Then a.Erase(erasing)
            Next
        End Sub

        Friend Overrides Sub OnCloned(original As DBObject)
            mAttIds = New List(Of ObjectId)
        End Sub

        Friend Overrides Sub ForgetOwned(id As ObjectId)
            mAttIds.Remove(id)
        End Sub

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return mAttIds
        End Function

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mBlockId = map(mBlockId)
            mAttIds = mAttIds.Select(map).ToList()
        End Sub
    End Class

    Public Class DynamicBlockReferenceProperty
        Private mName As String = ""
        Private mValue As Object

        Public ReadOnly Property PropertyName As String
            Get
                Return mName
            End Get
        End Property

        Public Property Value As Object
            Get
                Return mValue
            End Get
            Set(value As Object)
                mValue = value
            End Set
        End Property

        Public ReadOnly Property [ReadOnly] As Boolean
            Get
                ' This stub always reports True and ignores which property it is, whereas the real
                ' property tells whether that particular dynamic property can be changed.
                Return True
            End Get
        End Property
    End Class

    Public Class DynamicBlockReferencePropertyCollection
        Inherits System.Collections.ObjectModel.Collection(Of DynamicBlockReferenceProperty)
    End Class

    ''' <summary>The attributes of a block reference, as ObjectIds.</summary>
    Public Class AttributeCollection
        Implements IEnumerable

        Private ReadOnly mRef As BlockReference

        Friend Sub New(owner As BlockReference)
            mRef = owner
        End Sub

        Private Function Live() As List(Of ObjectId)
            Return mRef.Attributes().Select(Function(a) a.ObjectId).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return Live()(index)
            End Get
        End Property

        ''' <summary>Adds an attribute to the reference (which must be in a drawing).</summary>
        Public Function AppendAttribute(attributeToAppend As AttributeReference) As ObjectId
            Dim db = mRef.mDb
            If db Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase, "append the block reference to a block first")
            db.TransactionManager.RecordWrite(mRef)
            Dim id = db.AddObject(attributeToAppend, mRef.ObjectId)
            mRef.mAttIds.Add(id)
            Return id
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Live().GetEnumerator()
        End Function
    End Class
End Namespace
