' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): the symbol tables of the in-memory
' drawing (blocks, layers, linetypes, text styles, dimension styles, registered applications)
' and their records. Names are looked up without regard to case, as the host does.
Imports Teigha.Geometry
Imports Teigha.Colors
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public MustInherit Class SymbolTable
        Inherits DBObject
        Implements IEnumerable

        Friend mIds As New List(Of ObjectId)

        ''' <summary>The record's id by name (erased records are not found).</summary>
        Default Public ReadOnly Property Item(key As String) As ObjectId
            Get
                Dim id = Find(key)
                If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "not found: " & key)
                Return id
            End Get
        End Property

        Friend Function Find(key As String) As ObjectId
            If key Is Nothing Then Return ObjectId.Null
            For Each oid In mIds
                Dim r = TryCast(oid.Target, SymbolTableRecord)
                If r IsNot Nothing AndAlso Not r.IsErased AndAlso String.Equals(r.mName, key, StringComparison.OrdinalIgnoreCase) Then Return oid
            Next
            Return ObjectId.Null
        End Function

        Public Function Has(key As String) As Boolean
            Return Not Find(key).IsNull
        End Function

        Public Function Has(id As ObjectId) As Boolean
            Return mIds.Contains(id) AndAlso id.IsLive
        End Function

        ''' <summary>Adds a record (names "*U", "*D", "*X" ... get a number, as anonymous blocks do).</summary>
        Public Function Add(value As SymbolTableRecord) As ObjectId
            If mDb Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            If value.mDb IsNot Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.AlreadyInDb)
            Dim name = If(value.mName, "")
            If name.Length = 2 AndAlso name.StartsWith("*") Then
                Dim n = 1
                Do While Has(name & n)
                    n += 1
                Loop
                value.mName = name & n
            ElseIf name.Trim().Length = 0 OrElse name.IndexOfAny("<>/\"":;?*|,=`".ToCharArray()) >= 0 AndAlso Not name.StartsWith("*") Then
                Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidSymbolTableName, "invalid name: " & name)
            ElseIf Has(name) Then
                Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateRecordName, "exists already: " & name)
            End If
            mDb.TransactionManager.RecordWrite(Me)
            Dim id = mDb.AddObject(value, ObjectId)
            mIds.Add(id)
            Return id
        End Function

        ''' <summary>The ids of the records that are not erased.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mIds.Where(Function(i) i.IsLive).ToList().GetEnumerator()
        End Function

        Friend Overrides Sub ForgetOwned(id As ObjectId)
            mIds.Remove(id)
        End Sub

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return mIds
        End Function

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mIds = mIds.Select(map).ToList()
        End Sub
    End Class

    Public MustInherit Class SymbolTableRecord
        Inherits DBObject

        Friend mName As String = ""

        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                If mDb IsNot Nothing Then
                    Dim table = TryCast(mOwnerId.Target, SymbolTable)
                    If table IsNot Nothing Then
                        Dim other = table.Find(value)
                        If Not other.IsNull AndAlso other <> ObjectId Then Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateRecordName, "exists already: " & value)
                    End If
                End If
                mName = value
            End Set
        End Property

        ''' <summary>The name of the record of type T that the id points at; fails with "not a (what)" when it points at none.</summary>
        Friend Shared Function RecordName(Of T As SymbolTableRecord)(id As ObjectId, what As String) As String
            Dim r = TryCast(id.Target, T)
            If r Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput, "not a " & what)
            Return r.Name
        End Function

    End Class

    Public Class BlockTable
        Inherits SymbolTable
    End Class

    Public Class LayerTable
        Inherits SymbolTable
    End Class

    Public Class LinetypeTable
        Inherits SymbolTable
    End Class

    Public Class TextStyleTable
        Inherits SymbolTable
    End Class

    Public Class DimStyleTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTable
        Inherits SymbolTable
    End Class

    Public Class RegAppTableRecord
        Inherits SymbolTableRecord
    End Class

    Public Class LayerTableRecord
        Inherits SymbolTableRecord

        Friend mColor As Color = Color.FromColorIndex(ColorMethod.ByAci, 7)
        Friend mLinetype As String = "Continuous"
        Friend mLineWeight As LineWeight = LineWeight.ByLineWeightDefault
        Friend mOff As Boolean, mFrozen As Boolean, mLocked As Boolean
        Friend mPlottable As Boolean = True
        Friend mVpDefault As Boolean
        Friend mDescription As String = ""

        Public Property Color As Color
            Get
                Return mColor
            End Get
            Set(value As Color)
                mColor = value
            End Set
        End Property

        Friend mTransparency As Transparency = New Transparency(255)

        Public Property Transparency As Transparency
            Get
                Return mTransparency
            End Get
            Set(value As Transparency)
                mTransparency = value
            End Set
        End Property

        Public Property IsOff As Boolean
            Get
                Return mOff
            End Get
            Set(value As Boolean)
                mOff = value
            End Set
        End Property

        Public Property IsFrozen As Boolean
            Get
                Return mFrozen
            End Get
            Set(value As Boolean)
                If value AndAlso mDb IsNot Nothing AndAlso mDb.Clayer = ObjectId Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "the current layer can't be frozen")
                mFrozen = value
            End Set
        End Property

        Public Property IsLocked As Boolean
            Get
                Return mLocked
            End Get
            Set(value As Boolean)
                mLocked = value
            End Set
        End Property

        Public Property IsPlottable As Boolean
            Get
                Return mPlottable
            End Get
            Set(value As Boolean)
                mPlottable = value
            End Set
        End Property

        Public Property ViewportVisibilityDefault As Boolean
            Get
                Return mVpDefault
            End Get
            Set(value As Boolean)
                mVpDefault = value
            End Set
        End Property

        Public Property LineWeight As LineWeight
            Get
                Return mLineWeight
            End Get
            Set(value As LineWeight)
                mLineWeight = value
            End Set
        End Property

        Public Property LinetypeObjectId As ObjectId
            Get
                ' The layer keeps only the linetype's name, and this getter looks it up again on
                ' each call. Renaming the linetype record afterwards changes what is found here,
                ' unlike the library's layer, which keeps the linetype's ObjectId.
                Dim db = If(mDb, HostApplicationServices.WorkingDatabase)
                If db Is Nothing Then Return ObjectId.Null
                Return db.SymbolId(db.LinetypeTableId, mLinetype)
            End Get
            Set(value As ObjectId)
                mLinetype = SymbolTableRecord.RecordName(Of LinetypeTableRecord)(value, "linetype")
            End Set
        End Property

        Public Property Description As String
            Get
                Return mDescription
            End Get
            Set(value As String)
                mDescription = value
            End Set
        End Property
    End Class

    Public Class LinetypeTableRecord
        Inherits SymbolTableRecord

        Friend mDescription As String = ""
        Friend mDashes As New List(Of Double)

        Public Property AsciiDescription As String
            Get
                Return mDescription
            End Get
            Set(value As String)
                mDescription = value
            End Set
        End Property

        Public Property NumDashes As Integer
            Get
                Return mDashes.Count
            End Get
            Set(value As Integer)
                Do While mDashes.Count < value
                    mDashes.Add(0)
                Loop
                If mDashes.Count > value Then mDashes.RemoveRange(value, mDashes.Count - value)
            End Set
        End Property

        Public Sub SetDashLengthAt(index As Integer, value As Double)
            If index < 0 OrElse index >= mDashes.Count Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidIndex)
            mDashes(index) = value
        End Sub

    End Class

    Public Class TextStyleTableRecord
        Inherits SymbolTableRecord

        Friend mFileName As String = "txt"
        Friend mTypeface As String = ""
        Friend mBold As Boolean, mItalic As Boolean
        Friend mTextSize As Double
        Friend mOblique As Double
        Friend mAnnotative As AnnotativeStates = AnnotativeStates.False

        Public Property FileName As String
            Get
                Return mFileName
            End Get
            Set(value As String)
                mFileName = value
            End Set
        End Property

        ''' <summary>The font as a descriptor (a TrueType name, or a shape file name).</summary>
        Public Property Font As Teigha.GraphicsInterface.FontDescriptor
            Get
                ' The character set and pitch-and-family are always reported as 0, and the setter
                ' below drops them, unlike the library's text style, which keeps both from the
                ' descriptor it is given.
                Return New Teigha.GraphicsInterface.FontDescriptor(If(mTypeface.Length > 0, mTypeface, mFileName), mBold, mItalic, 0, 0)
            End Get
            Set(value As Teigha.GraphicsInterface.FontDescriptor)
                Dim face = value.TypeFace
                If face.EndsWith(".shx", StringComparison.OrdinalIgnoreCase) Then
                    mFileName = face
                    mTypeface = ""
                Else
                    mTypeface = face
                    mFileName = ""
                End If
                mBold = value.Bold
                mItalic = value.Italic
            End Set
        End Property

        Public Property TextSize As Double
            Get
                Return mTextSize
            End Get
            Set(value As Double)
                mTextSize = value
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
    End Class

    Public Class DimStyleTableRecord
        Inherits SymbolTableRecord

        Friend mDimscale As Double = 1.0
        Friend mAnnotative As AnnotativeStates = AnnotativeStates.False

        Public Property Dimscale As Double
            Get
                Return mDimscale
            End Get
            Set(value As Double)
                mDimscale = value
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
    End Class

    ''' <summary>A view: the part of the drawing that a window shows.</summary>
    Public Class ViewTableRecord
        Inherits SymbolTableRecord

        Friend mCenter As V3
        Friend mHeight As Double = 1
        Friend mWidth As Double = 1
        Friend mDirection As V3 = V3.ZAxis

        Public Property CenterPoint As Point2d
            Get
                Return New Point2d(mCenter.X, mCenter.Y)
            End Get
            Set(value As Point2d)
                mCenter = New V3(value.X, value.Y, 0)
            End Set
        End Property

        Public Property Height As Double
            Get
                Return mHeight
            End Get
            Set(value As Double)
                mHeight = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return mWidth
            End Get
            Set(value As Double)
                mWidth = value
            End Set
        End Property

        Friend mTarget As V3
        Friend mTwist As Double

        Public Property Target As Point3d
            Get
                Return mTarget.P()
            End Get
            Set(value As Point3d)
                mTarget = V3.Of(value)
            End Set
        End Property

        Public Property ViewTwist As Double
            Get
                Return mTwist
            End Get
            Set(value As Double)
                mTwist = value
            End Set
        End Property

        Public Property ViewDirection As Vector3d
            Get
                Return mDirection.V()
            End Get
            Set(value As Vector3d)
                mDirection = V3.Of(value)
            End Set
        End Property
    End Class

    ''' <summary>A block definition: the entities it holds, by ObjectId.</summary>
    Public Class BlockTableRecord
        Inherits SymbolTableRecord
        Implements IEnumerable

        Friend mEntIds As New List(Of ObjectId)
        Friend mOrigin As V3
        Friend mLayoutId As ObjectId
        Friend mUnits As UnitsValue = UnitsValue.Undefined
        Friend mAnnotative As AnnotativeStates = AnnotativeStates.False
        Friend mComments As String = ""
        <NoState> Friend mPending As New List(Of Entity)

        Public Const ModelSpace As String = "*Model_Space"
        Public Const PaperSpace As String = "*Paper_Space"

        Public Function AppendEntity(entity As Entity) As ObjectId
            If entity Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullEntityPointer)
            If entity.mDb IsNot Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.AlreadyInDb, "entity is in a drawing already")
            If mDb Is Nothing Then
                ' a new block: its entities enter the drawing with it
                mPending.Add(entity)
                Return ObjectId.Null
            End If
            mDb.TransactionManager.RecordWrite(Me)
            Dim id = mDb.AddObject(entity, ObjectId)
            mEntIds.Add(id)
            Return id
        End Function

        Friend Overrides Sub OnAddedToDatabase()
            For Each e In mPending
                mEntIds.Add(mDb.AddObject(e, ObjectId))
            Next
            mPending = New List(Of Entity)
        End Sub

        ''' <summary>The block's entities that are not erased.</summary>
        Friend Function Entities() As List(Of Entity)
            If mDb Is Nothing Then Return New List(Of Entity)(mPending)
            Dim res As New List(Of Entity)
            For Each oid In mEntIds
                Dim e = TryCast(oid.Target, Entity)
                If e IsNot Nothing AndAlso Not e.IsErased Then res.Add(e)
            Next
            Return res
        End Function

        ''' <summary>The ids of the block's entities that are not erased.</summary>
        Public Function GetEnumerator() As BlockTableRecordEnumerator
            Return New BlockTableRecordEnumerator(mEntIds.Where(Function(i) i.IsLive).ToList())
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Public Property Origin As Point3d
            Get
                Return mOrigin.P()
            End Get
            Set(value As Point3d)
                mOrigin = V3.Of(value)
            End Set
        End Property

        Public ReadOnly Property IsLayout As Boolean
            Get
                Return mName.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) OrElse mName.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Public ReadOnly Property IsAnonymous As Boolean
            Get
                Return mName.StartsWith("*") AndAlso Not IsLayout
            End Get
        End Property

        Public ReadOnly Property HasAttributeDefinitions As Boolean
            Get
                Return Entities().Any(Function(e) TypeOf e Is AttributeDefinition)
            End Get
        End Property

        Public Property LayoutId As ObjectId
            Get
                Return mLayoutId
            End Get
            Set(value As ObjectId)
                mLayoutId = value
            End Set
        End Property

        Public Property Units As UnitsValue
            Get
                Return mUnits
            End Get
            Set(value As UnitsValue)
                mUnits = value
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

        Public Property Comments As String
            Get
                Return mComments
            End Get
            Set(value As String)
                mComments = value
            End Set
        End Property

        ''' <summary>The block references that show this block (in any block of the drawing).</summary>
        Public Function GetBlockReferenceIds(directOnly As Boolean, includeErased As Boolean) As ObjectIdCollection
            ' directOnly is ignored, so only references whose block id is this record are
            ' collected. References to blocks that contain this block are never added, unlike the
            ' library, which includes such indirect references when directOnly is False.
            Dim res As New ObjectIdCollection
            If mDb Is Nothing Then Return res
            Dim me_ = ObjectId
            For Each o In mDb.AllObjects()
                Dim br = TryCast(o, BlockReference)
                If br Is Nothing OrElse br.mBlockId <> me_ Then Continue For
                If Not includeErased AndAlso br.ObjectId.IsEffectivelyErased Then Continue For
                res.Add(br.ObjectId)
            Next
            Return res
        End Function

        ''' <summary>The block's draw order (made when first asked for).</summary>
        Public ReadOnly Property DrawOrderTableId As ObjectId
            Get
                If mDb Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
                If Not mExtDictId.IsLive Then CreateExtensionDictionary()
                Dim d = DirectCast(mExtDictId.Target, DBDictionary)
                If d.Contains("ACAD_SORTENTS") Then Return d.GetAt("ACAD_SORTENTS")
                Dim t As New DrawOrderTable With {.mBlockId = ObjectId}
                Return d.SetAt("ACAD_SORTENTS", t)
            End Get
        End Property

        Friend Overrides Sub OnCloned(original As DBObject)
            mEntIds = New List(Of ObjectId)
            mPending = DirectCast(original, BlockTableRecord).Entities().Select(Function(e) DirectCast(e.Clone(), Entity)).ToList()
        End Sub

        Friend Overrides Sub ForgetOwned(id As ObjectId)
            mEntIds.Remove(id)
        End Sub

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Return mEntIds
        End Function

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mEntIds = mEntIds.Select(map).ToList()
            If Not mLayoutId.IsNull Then mLayoutId = map(mLayoutId)
        End Sub
    End Class

    ''' <summary>Walks the ids of a block's entities.</summary>
    Public Class BlockTableRecordEnumerator
        Implements IEnumerator, IDisposable

        Private ReadOnly mIds As List(Of ObjectId)
        Private mIndex As Integer = -1

        Friend Sub New(ids As List(Of ObjectId))
            mIds = ids
        End Sub

        Public ReadOnly Property Current As ObjectId
            Get
                Return mIds(mIndex)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            mIndex += 1
            Return mIndex < mIds.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            mIndex = -1
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The order in which a block's entities are drawn.</summary>
    Public Class DrawOrderTable
        Inherits DBObject

        Friend mBlockId As ObjectId
        Friend mOrder As New List(Of ObjectId)

        ''' <summary>The full order: the listed ids first, then the block's other entities in their order.</summary>
        Friend Function FullOrder() As List(Of ObjectId)
            Dim b = TryCast(mBlockId.Target, BlockTableRecord)
            Dim all = If(b Is Nothing, New List(Of ObjectId), b.mEntIds.Where(Function(i) i.IsLive).ToList())
            Dim res = mOrder.Where(Function(i) all.Contains(i)).ToList()
            res.AddRange(all.Where(Function(i) Not res.Contains(i)))
            Return res
        End Function

        Public Sub MoveToTop(objectIds As ObjectIdCollection)
            Dim o = FullOrder()
            For Each oid In objectIds
                o.Remove(oid)
                o.Add(oid)
            Next
            mOrder = o
        End Sub

        Public Sub MoveToBottom(objectIds As ObjectIdCollection)
            Dim o = FullOrder()
            Dim ids = objectIds.ToList()
            For Each oid In ids
                o.Remove(oid)
            Next
            o.InsertRange(0, ids)
            mOrder = o
        End Sub

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mBlockId = map(mBlockId)
            mOrder = mOrder.Select(map).ToList()
        End Sub
    End Class
End Namespace
