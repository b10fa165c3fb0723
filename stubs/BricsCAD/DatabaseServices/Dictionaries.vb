' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): dictionaries of the in-memory drawing
' (named objects dictionary, extension dictionaries), Xrecords and groups.
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Structure DBDictionaryEntry
        Private ReadOnly mKey As String
        Private ReadOnly mValue As ObjectId

        Public Sub New(key As String, value As ObjectId)
            mKey = key
            mValue = value
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return mKey
            End Get
        End Property

        Public ReadOnly Property Value As ObjectId
            Get
                Return mValue
            End Get
        End Property
    End Structure

    ''' <summary>Walks the entries of a dictionary in key order.</summary>
    Public Class DbDictionaryEnumerator
        Implements IEnumerator

        Private ReadOnly mEntries As List(Of DBDictionaryEntry)
        Private mIndex As Integer = -1

        Friend Sub New(entries As List(Of DBDictionaryEntry))
            mEntries = entries
        End Sub

        Public ReadOnly Property Current As DBDictionaryEntry
            Get
                Return mEntries(mIndex)
            End Get
        End Property

        Private ReadOnly Property Current1 As Object Implements IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                Return Current.Key
            End Get
        End Property

        Public ReadOnly Property Value As ObjectId
            Get
                Return Current.Value
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            mIndex += 1
            Return mIndex < mEntries.Count
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            mIndex = -1
        End Sub
    End Class

    Public Class DBDictionary
        Inherits DBObject
        Implements IEnumerable

        Friend mEntries As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)

        Private Function Live() As List(Of DBDictionaryEntry)
            Return mEntries.Where(Function(kv) kv.Value.IsLive).OrderBy(Function(kv) kv.Key, StringComparer.OrdinalIgnoreCase).Select(Function(kv) New DBDictionaryEntry(kv.Key, kv.Value)).ToList()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Live().Count
            End Get
        End Property

        Public Function Contains(searchKey As String) As Boolean
            Dim id As ObjectId
            Return mEntries.TryGetValue(searchKey, id) AndAlso id.IsLive
        End Function

        Public Function Contains(id As ObjectId) As Boolean
            Return mEntries.ContainsValue(id) AndAlso id.IsLive
        End Function

        Public Function GetAt(entryName As String) As ObjectId
            Dim id As ObjectId
            If Not mEntries.TryGetValue(entryName, id) OrElse Not id.IsLive Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "no entry: " & entryName)
            Return id
        End Function

        Default Public ReadOnly Property Item(key As String) As ObjectId
            Get
                Return GetAt(key)
            End Get
        End Property

        ''' <summary>Puts an object under a key (an object already under the key is erased).</summary>
        Public Function SetAt(searchKey As String, newValue As DBObject) As ObjectId
            If mDb Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            mDb.TransactionManager.RecordWrite(Me)
            Dim old As ObjectId
            If mEntries.TryGetValue(searchKey, old) AndAlso old <> newValue.ObjectId Then
                Dim o = old.Target
                If o IsNot Nothing AndAlso Not o.IsErased Then o.Erase()
            End If
            Dim id = newValue.ObjectId
            If newValue.mDb Is Nothing Then id = mDb.AddObject(newValue, ObjectId)
            mEntries(searchKey) = id
            Dim g = TryCast(newValue, Group)
            If g IsNot Nothing Then g.mName = searchKey
            Return id
        End Function

        ''' <summary>
        ''' Unlike the host API, whose Remove by key returns the ObjectId of the removed entry, this
        ''' stub returns nothing. The object itself is not erased, as in the host.
        ''' </summary>
        Public Sub Remove(key As String)
            If Not mEntries.ContainsKey(key) Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "no entry: " & key)
            mDb?.TransactionManager.RecordWrite(Me)
            mEntries.Remove(key)
        End Sub

        Public Sub Remove(objectId As ObjectId)
            Dim k = mEntries.FirstOrDefault(Function(kv) kv.Value = objectId).Key
            If k Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "not in the dictionary")
            Remove(k)
        End Sub

        Public Function GetEnumerator() As DbDictionaryEnumerator
            Return New DbDictionaryEnumerator(Live())
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

        Friend Overrides Sub OnErased(erasing As Boolean)
            MyBase.OnErased(erasing)
            For Each oid In mEntries.Values.ToList()
                Dim o = oid.Target
                If o IsNot Nothing AndAlso o.mOwnerId = ObjectId AndAlso o.mErased <> erasing Then o.Erase(erasing)
            Next
        End Sub

        Friend Overrides Sub ForgetOwned(id As ObjectId)
            For Each k In mEntries.Where(Function(kv) kv.Value = id).Select(Function(kv) kv.Key).ToList()
                mEntries.Remove(k)
            Next
        End Sub

        Friend Overrides Function OwnedIds() As IEnumerable(Of ObjectId)
            Dim me_ = ObjectId
            Return mEntries.Values.Where(Function(i) i.Target IsNot Nothing AndAlso i.Target.mOwnerId = me_).ToList()
        End Function

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            Dim n As New Dictionary(Of String, ObjectId)(StringComparer.OrdinalIgnoreCase)
            For Each kv In mEntries
                Dim v = map(kv.Value)
                If Not v.IsNull Then n(kv.Key) = v
            Next
            mEntries = n
        End Sub
    End Class

    ''' <summary>Data of typed values, kept under a dictionary key.</summary>
    Public Class Xrecord
        Inherits DBObject

        Friend mData As New List(Of TypedValue)

        Public Sub New()
        End Sub

        Public Property Data As ResultBuffer
            Get
                Return New ResultBuffer(mData)
            End Get
            Set(value As ResultBuffer)
                mData = If(value Is Nothing, New List(Of TypedValue), value.AsArray().ToList())
            End Set
        End Property
    End Class

    ''' <summary>A named set of entities (kept in the drawing's group dictionary).</summary>
    Public Class Group
        Inherits DBObject

        Friend mName As String = ""
        Friend mDescription As String = ""
        Friend mSelectable As Boolean = True
        Friend mIds As New List(Of ObjectId)

        Public Sub New()
        End Sub

        Public Sub New(grpDesc As String, selectable As Boolean)
            mDescription = grpDesc
            mSelectable = selectable
        End Sub

        Public Sub Append(ids As ObjectIdCollection)
            For Each oid In ids
                If Not mIds.Contains(oid) Then mIds.Add(oid)
            Next
        End Sub

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mIds = mIds.Select(map).Where(Function(i) Not i.IsNull).ToList()
        End Sub
    End Class
End Namespace
