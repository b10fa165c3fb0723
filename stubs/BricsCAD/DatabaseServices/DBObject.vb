' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): DBObject, the base of every object
' that the in-memory drawing holds: identity, owner, erase flag, XData, extension dictionary,
' annotation scale contexts, open state, and the state copy that transactions roll back to.
Imports System.Reflection
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    ''' <summary>Marks a field that is the object's place in the drawing, not its state (not rolled back).</summary>
    <AttributeUsage(AttributeTargets.Field)>
    Friend NotInheritable Class NoStateAttribute
        Inherits Attribute
    End Class

    Public Class ObjectEventArgs
        Inherits EventArgs
        Private ReadOnly mObj As DBObject
        Public Sub New(obj As DBObject)
            mObj = obj
        End Sub
        Public ReadOnly Property DBObject As DBObject
            Get
                Return mObj
            End Get
        End Property
    End Class

    Public Delegate Sub ObjectEventHandler(sender As Object, e As ObjectEventArgs)

    Public MustInherit Class DBObject
        Inherits RXObject
        Implements ICloneable

        <NoState> Friend mDb As Database
        <NoState> Friend mHandle As Long
        <NoState> Friend mWriteOpens As Integer
        <NoState> Friend mReadOpens As Integer
        Friend mOwnerId As ObjectId
        Friend mErased As Boolean
        Friend mXData As List(Of TypedValue)
        Friend mExtDictId As ObjectId
        Friend mContexts As List(Of String)

        Public ReadOnly Property ObjectId As ObjectId
            Get
                If mDb Is Nothing Then Return ObjectId.Null
                Return New ObjectId(mDb, mHandle)
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        Public ReadOnly Property Handle As Handle
            Get
                Return New Handle(mHandle)
            End Get
        End Property

        Public ReadOnly Property Database As Database
            Get
                Return mDb
            End Get
        End Property

        Public ReadOnly Property OwnerId As ObjectId
            Get
                Return mOwnerId
            End Get
        End Property

        Public ReadOnly Property IsErased As Boolean
            Get
                Return mErased
            End Get
        End Property

        Public ReadOnly Property IsWriteEnabled As Boolean
            Get
                Return mDb Is Nothing OrElse mWriteOpens > 0
            End Get
        End Property

        ''' <summary>This host knows every class of its drawings: there are no proxy objects.</summary>
        Public ReadOnly Property IsAProxy As Boolean
            Get
                ' Always False in this stub, whereas the real property is True for a proxy object
                ' that stands in for a class the host can't load.
                Return False
            End Get
        End Property

        ''' <summary>The COM object of this object; the COM part of the stand-in sets the factory.</summary>
        Public Shared Property AcadObjectFactory As Func(Of DBObject, Object)

        Public ReadOnly Property AcadObject As Object
            Get
                ' Without a factory this throws NotImplementedYet, whereas the real property
                ' returns the object's COM wrapper.
                If AcadObjectFactory Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotImplementedYet, "no COM objects in this host")
                Return AcadObjectFactory(Me)
            End Get
        End Property

        '--- XData -------------------------------------------------------------------------------

        ''' <summary>All XData of the object, or Nothing. Setting replaces the data of the application(s) named in the value.</summary>
        Public Property XData As ResultBuffer
            Get
                If mXData Is Nothing OrElse mXData.Count = 0 Then Return Nothing
                Return New ResultBuffer(mXData)
            End Get
            Set(value As ResultBuffer)
                If value Is Nothing Then Return
                Dim groups = SplitXData(value.AsArray())
                Dim current = SplitXData(If(mXData, New List(Of TypedValue)).ToArray())
                For Each g In groups
                    If mDb IsNot Nothing AndAlso Not mDb.HasRegApp(g.Key) Then
                        Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "application not registered: " & g.Key)
                    End If
                    Dim idx = current.FindIndex(Function(c) String.Equals(c.Key, g.Key, StringComparison.OrdinalIgnoreCase))
                    If g.Value.Count = 0 Then
                        If idx >= 0 Then current.RemoveAt(idx)
                    ElseIf idx >= 0 Then
                        current(idx) = g
                    Else
                        current.Add(g)
                    End If
                Next
                Dim all As New List(Of TypedValue)
                For Each c In current
                    all.Add(New TypedValue(DxfCode.ExtendedDataRegAppName, c.Key))
                    all.AddRange(c.Value)
                Next
                mXData = If(all.Count = 0, Nothing, all)
            End Set
        End Property

        Public Function GetXDataForApplication(applicationName As String) As ResultBuffer
            If mXData Is Nothing Then Return Nothing
            For Each g In SplitXData(mXData.ToArray())
                If String.Equals(g.Key, applicationName, StringComparison.OrdinalIgnoreCase) Then
                    Dim l As New List(Of TypedValue) From {New TypedValue(DxfCode.ExtendedDataRegAppName, g.Key)}
                    l.AddRange(g.Value)
                    Return New ResultBuffer(l)
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function SplitXData(values As TypedValue()) As List(Of KeyValuePair(Of String, List(Of TypedValue)))
            Dim res As New List(Of KeyValuePair(Of String, List(Of TypedValue)))
            Dim cur As List(Of TypedValue) = Nothing
            For Each v In values
                If v.TypeCode = DxfCode.ExtendedDataRegAppName Then
                    cur = New List(Of TypedValue)
                    res.Add(New KeyValuePair(Of String, List(Of TypedValue))(CStr(v.Value), cur))
                ElseIf cur Is Nothing Then
                    Throw New Teigha.Runtime.Exception(ErrorStatus.BadDxfSequence, "XData must start with an application name (1001)")
                ElseIf v.TypeCode < 1000 OrElse v.TypeCode > 1071 Then
                    Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidDxfCode, "not an XData group code: " & v.TypeCode)
                Else
                    cur.Add(v)
                End If
            Next
            Return res
        End Function

        '--- extension dictionary -------------------------------------------------------------------

        Public ReadOnly Property ExtensionDictionary As ObjectId
            Get
                Return mExtDictId
            End Get
        End Property

        Public Sub CreateExtensionDictionary()
            If mExtDictId.IsLive Then Return
            If mDb Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase)
            Dim d As New DBDictionary()
            mExtDictId = mDb.AddObject(d, ObjectId)
        End Sub

        '--- annotation scales ----------------------------------------------------------------------

        Public Sub AddContext(context As ObjectContext)
            If context Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            If mContexts Is Nothing Then mContexts = New List(Of String)
            If Not HasContext(context) Then mContexts.Add(context.Name)
        End Sub

        Public Sub RemoveContext(context As ObjectContext)
            If context Is Nothing OrElse mContexts Is Nothing Then Return
            mContexts.RemoveAll(Function(n) String.Equals(n, context.Name, StringComparison.OrdinalIgnoreCase))
        End Sub

        Public Function HasContext(context As ObjectContext) As Boolean
            If context Is Nothing OrElse mContexts Is Nothing Then Return False
            Return mContexts.Exists(Function(n) String.Equals(n, context.Name, StringComparison.OrdinalIgnoreCase))
        End Function

        '--- open state -----------------------------------------------------------------------------

        Public Sub UpgradeOpen()
            If mDb Is Nothing Then Return
            If mWriteOpens > 0 Then Return
            mDb.TransactionManager.OpenForWrite(Me)
        End Sub

        Public Sub DowngradeOpen()
            If mWriteOpens > 0 Then mWriteOpens -= 1
        End Sub

        ''' <summary>Ends an Open without transaction (the object stays as it is).</summary>
        Public Sub Close()
            If mWriteOpens > 0 Then
                mWriteOpens -= 1
                If mDb IsNot Nothing Then
                    mDb.TransactionManager.CloseDirectOpen(Me)
                    mDb.NotifyModified(Me)
                End If
            End If
        End Sub

        ''' <summary>Ends an Open without transaction and gives up the changes made since.</summary>
        Public Sub Cancel()
            If mDb IsNot Nothing Then mDb.TransactionManager.CancelDirectOpen(Me)
            If mWriteOpens > 0 Then mWriteOpens -= 1
        End Sub

        '--- erase ----------------------------------------------------------------------------------

        Public Sub [Erase]()
            [Erase](True)
        End Sub

        Public Overridable Sub [Erase](erasing As Boolean)
            If mErased = erasing Then Return
            ' An object not opened for write is still erased here, with the change recorded for
            ' roll-back; the real API throws NotOpenForWrite in that case.
            If mDb IsNot Nothing AndAlso mWriteOpens = 0 Then mDb.TransactionManager.RecordWrite(Me)
            mErased = erasing
            OnErased(erasing)
        End Sub

        ''' <summary>Erases what the object owns together with it (attributes, extension dictionary).</summary>
        Friend Overridable Sub OnErased(erasing As Boolean)
            If Not mExtDictId.IsNull Then
                Dim d = mExtDictId.Target
                If d IsNot Nothing AndAlso d.mErased <> erasing Then d.Erase(erasing)
            End If
        End Sub

        '--- copies ---------------------------------------------------------------------------------

        ''' <summary>A copy of the object that no drawing holds.</summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Dim c = DirectCast(MemberwiseClone(), DBObject)
            For Each f In StateFields(Me.GetType())
                f.SetValue(c, CopyValue(f.GetValue(Me)))
            Next
            c.mDb = Nothing
            c.mHandle = 0
            c.mWriteOpens = 0
            c.mReadOpens = 0
            c.mOwnerId = ObjectId.Null
            c.mErased = False
            c.mExtDictId = ObjectId.Null
            c.OnCloned(Me)
            Return c
        End Function

        ''' <summary>Lets a copy drop the ids of objects that the original owns.</summary>
        Friend Overridable Sub OnCloned(original As DBObject)
        End Sub

        Public Sub SwapIdWith(otherId As ObjectId, swapXdata As Boolean, swapExtDict As Boolean)
            Dim other = otherId.Target
            If other Is Nothing OrElse mDb Is Nothing OrElse other.mDb IsNot mDb Then Throw New Teigha.Runtime.Exception(ErrorStatus.WrongDatabase)
            mDb.TransactionManager.RecordWrite(Me)
            mDb.TransactionManager.RecordWrite(other)
            mDb.SwapHandles(Me, other)
            Dim o = mOwnerId : mOwnerId = other.mOwnerId : other.mOwnerId = o
            If swapXdata Then
                Dim x = mXData : mXData = other.mXData : other.mXData = x
            End If
            If swapExtDict Then
                Dim d = mExtDictId : mExtDictId = other.mExtDictId : other.mExtDictId = d
            End If
        End Sub

        '--- state copies for transactions ----------------------------------------------------------

        Private Shared ReadOnly sFields As New Dictionary(Of Type, FieldInfo())

        Friend Shared Function StateFields(t As Type) As FieldInfo()
            SyncLock sFields
                Dim res As FieldInfo() = Nothing
                If sFields.TryGetValue(t, res) Then Return res
                Dim l As New List(Of FieldInfo)
                Dim cur = t
                Do While cur IsNot Nothing AndAlso cur IsNot GetType(RXObject)
                    For Each f In cur.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                        If f.GetCustomAttributes(GetType(NoStateAttribute), False).Length = 0 Then l.Add(f)
                    Next
                    cur = cur.BaseType
                Loop
                res = l.ToArray()
                sFields(t) = res
                Return res
            End SyncLock
        End Function

        ''' <summary>A copy of a field value that later changes to the object can't reach.</summary>
        Friend Shared Function CopyValue(v As Object) As Object
            If v Is Nothing Then Return Nothing
            Dim t = v.GetType()
            If t.IsValueType OrElse TypeOf v Is String Then Return v
            If TypeOf v Is ICloneable Then Return DirectCast(v, ICloneable).Clone()
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(List(Of )) Then
                Dim src = DirectCast(v, IList)
                Dim dst = DirectCast(Activator.CreateInstance(t), IList)
                For Each item In src
                    dst.Add(CopyValue(item))
                Next
                Return dst
            End If
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(Dictionary(Of ,)) Then
                Return Activator.CreateInstance(t, v, t.GetProperty("Comparer").GetValue(v))
            End If
            Return v
        End Function

        Friend Function SaveState() As Object()
            Dim fs = StateFields(Me.GetType())
            Dim vals(fs.Length - 1) As Object
            For i = 0 To fs.Length - 1
                vals(i) = CopyValue(fs(i).GetValue(Me))
            Next
            Return vals
        End Function

        Friend Sub RestoreState(vals As Object())
            Dim fs = StateFields(Me.GetType())
            For i = 0 To fs.Length - 1
                fs(i).SetValue(Me, CopyValue(vals(i)))
            Next
        End Sub

        ''' <summary>Called once the drawing has given the object its handle (adds what the object brought along).</summary>
        Friend Overridable Sub OnAddedToDatabase()
        End Sub

        '--- containers -----------------------------------------------------------------------------

        ''' <summary>Drops an id that this object lists as its own (when a new object is rolled back).</summary>
        Friend Overridable Sub ForgetOwned(id As ObjectId)
        End Sub

        ''' <summary>The ids of the objects that this object owns (for copying and saving).</summary>
        Friend Overridable Function OwnedIds() As IEnumerable(Of ObjectId)
            Return New ObjectId() {}
        End Function

        ''' <summary>Rewrites the ids this object lists after a copy into another drawing.</summary>
        Friend Overridable Sub MapIds(map As Func(Of ObjectId, ObjectId))
            If Not mExtDictId.IsNull Then mExtDictId = map(mExtDictId)
        End Sub
    End Class
End Namespace
