' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): transactions of the in-memory drawing.
' A transaction keeps a copy of the state of every object that it opens for write (and the objects
' added in it); Commit keeps the changes (a nested transaction hands its copies to the outer one),
' Dispose without Commit puts the copies back and takes the added objects out again.
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Class Transaction
        Inherits RXObject

        Private ReadOnly mTm As TransactionManager
        Friend ReadOnly Snapshots As New Dictionary(Of DBObject, Object())
        Friend ReadOnly SnapshotOrder As New List(Of DBObject)
        Friend ReadOnly NewObjects As New List(Of DBObject)
        Friend ReadOnly WriteOpened As New List(Of DBObject)
        Friend HeaderSnapshot As Object()
        Private mEnded As Boolean

        Friend Sub New(tm As TransactionManager)
            mTm = tm
        End Sub

        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return mTm
            End Get
        End Property

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            If mEnded Then Throw New Teigha.Runtime.Exception(ErrorStatus.NoActiveTransactions, "transaction has ended")
            If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullObjectId)
            If id.Database IsNot mTm.Database Then
                ' an object of another drawing: opened in that drawing's newest transaction (or directly)
                Return id.GetObject(mode, openErased, forceOpenOnLockedLayer)
            End If
            If mode = OpenMode.ForWrite AndAlso Not forceOpenOnLockedLayer Then
                Dim e = TryCast(id.Target, Entity)
                If e IsNot Nothing AndAlso Not TypeOf e Is Vertex Then
                    Dim lay = TryCast(e.LayerId.Target, LayerTableRecord)
                    If lay IsNot Nothing AndAlso lay.IsLocked Then Throw New Teigha.Runtime.Exception(ErrorStatus.OnLockedLayer, "entity is on a locked layer")
                End If
            End If
            Return mTm.Database.OpenObject(id, mode, openErased, Me)
        End Function

        ''' <summary>Registers an object that was added to the drawing in this transaction.</summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If obj Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NullEntityPointer)
            If add AndAlso obj.mDb Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotInDatabase, "add the object to the drawing first")
            If add AndAlso Not mTm.IsNewInOpenTransaction(obj) Then NewObjects.Add(obj)
        End Sub

        Friend Sub Record(obj As DBObject)
            If NewObjects.Contains(obj) OrElse Snapshots.ContainsKey(obj) Then Return
            Snapshots(obj) = obj.SaveState()
            SnapshotOrder.Add(obj)
        End Sub

        Public Sub Commit()
            If mEnded Then Throw New Teigha.Runtime.Exception(ErrorStatus.NoActiveTransactions, "transaction has ended")
            mTm.EndTransaction(Me, True)
            mEnded = True
        End Sub

        Public Sub Abort()
            If mEnded Then Return
            mTm.EndTransaction(Me, False)
            mEnded = True
        End Sub

        Protected Overrides Sub OnDispose()
            Abort()
        End Sub
    End Class

    Public Class TransactionManager
        Inherits RXObject

        Private ReadOnly mDb As Database
        Private ReadOnly mStack As New List(Of Transaction)
        Private ReadOnly mDirect As New Dictionary(Of DBObject, Object())

        Friend Sub New(db As Database)
            mDb = db
        End Sub

        Friend ReadOnly Property Database As Database
            Get
                Return mDb
            End Get
        End Property

        Public Function StartTransaction() As Transaction
            Dim t As New Transaction(Me)
            mStack.Add(t)
            Return t
        End Function

        Public ReadOnly Property TopTransaction As Transaction
            Get
                If mStack.Count = 0 Then Return Nothing
                Return mStack(mStack.Count - 1)
            End Get
        End Property

        Public ReadOnly Property NumberOfActiveTransactions As Integer
            Get
                Return mStack.Count
            End Get
        End Property

        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return GetObject(id, mode, False, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
            Return GetObject(id, mode, openErased, False)
        End Function

        Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean, forceOpenOnLockedLayer As Boolean) As DBObject
            Dim t = TopTransaction
            If t Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NoActiveTransactions)
            Return t.GetObject(id, mode, openErased, forceOpenOnLockedLayer)
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            Dim t = TopTransaction
            If t Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NoActiveTransactions)
            t.AddNewlyCreatedDBObject(obj, add)
        End Sub

        ''' <summary>This host has no screen: there are no graphics to flush.</summary>
        Public Sub QueueForGraphicsFlush()
        End Sub

        '--- the stand-in's bookkeeping ---------------------------------------------------------------

        Friend Function IsNewInOpenTransaction(obj As DBObject) As Boolean
            For Each t In mStack
                If t.NewObjects.Contains(obj) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Keeps the state of an object before it changes (in the newest transaction, or for Cancel of a direct open).</summary>
        Friend Sub RecordWrite(obj As DBObject)
            Dim t = TopTransaction
            If t IsNot Nothing Then
                t.Record(obj)
            ElseIf obj.mWriteOpens > 0 AndAlso Not mDirect.ContainsKey(obj) Then
                mDirect(obj) = obj.SaveState()
            End If
        End Sub

        ''' <summary>Keeps the header variables before their first change in the newest transaction.</summary>
        Friend Sub RecordHeader()
            Dim t = TopTransaction
            If t IsNot Nothing AndAlso t.HeaderSnapshot Is Nothing Then t.HeaderSnapshot = mDb.SaveHeader()
        End Sub

        ''' <summary>Opens an object for write: keeps its state and counts the open until the transaction ends.</summary>
        Friend Sub OpenForWrite(obj As DBObject)
            RecordWrite(obj)
            obj.mWriteOpens += 1
            Dim t = TopTransaction
            If t IsNot Nothing Then t.WriteOpened.Add(obj)
        End Sub

        ''' <summary>A new object: taken out again when its transaction is rolled back.</summary>
        Friend Sub RecordNew(obj As DBObject)
            Dim t = TopTransaction
            If t Is Nothing Then Return
            t.NewObjects.Add(obj)
            obj.mWriteOpens += 1
            t.WriteOpened.Add(obj)
        End Sub

        Friend Sub CancelDirectOpen(obj As DBObject)
            Dim st As Object() = Nothing
            If mDirect.TryGetValue(obj, st) Then
                obj.RestoreState(st)
                mDirect.Remove(obj)
            End If
        End Sub

        ''' <summary>A direct open (without transaction) ends: its state copy is no longer needed.</summary>
        Friend Sub CloseDirectOpen(obj As DBObject)
            mDirect.Remove(obj)
        End Sub

        ''' <summary>
        ''' Sets the open transactions aside while a host command runs: the host's own commands work
        ''' outside the plug-in's transactions, so their changes stay when those are rolled back.
        ''' </summary>
        Friend Function SetAside() As List(Of Transaction)
            Dim saved As New List(Of Transaction)(mStack)
            mStack.Clear()
            Return saved
        End Function

        Friend Sub PutBack(saved As List(Of Transaction))
            mStack.InsertRange(0, saved)
        End Sub

        Friend Sub EndTransaction(t As Transaction, commit As Boolean)
            Dim idx = mStack.IndexOf(t)
            If idx < 0 Then Return
            ' transactions started inside this one and still open end first, without their changes
            For i = mStack.Count - 1 To idx + 1 Step -1
                mStack(i).Abort()
            Next
            mStack.Remove(t)
            For Each o In t.WriteOpened
                If o.mWriteOpens > 0 Then o.mWriteOpens -= 1
            Next
            Dim outer = TopTransaction
            If commit Then
                If outer IsNot Nothing Then
                    For Each o In t.SnapshotOrder
                        If Not outer.Snapshots.ContainsKey(o) AndAlso Not outer.NewObjects.Contains(o) Then
                            outer.Snapshots(o) = t.Snapshots(o)
                            outer.SnapshotOrder.Add(o)
                        End If
                    Next
                    outer.NewObjects.AddRange(t.NewObjects)
                    If outer.HeaderSnapshot Is Nothing Then outer.HeaderSnapshot = t.HeaderSnapshot
                Else
                    For Each o In t.SnapshotOrder
                        If o.mDb Is mDb AndAlso Not o.IsErased Then mDb.NotifyModified(o)
                    Next
                End If
            Else
                For i = t.SnapshotOrder.Count - 1 To 0 Step -1
                    Dim o = t.SnapshotOrder(i)
                    o.RestoreState(t.Snapshots(o))
                Next
                For i = t.NewObjects.Count - 1 To 0 Step -1
                    mDb.RemoveObject(t.NewObjects(i))
                Next
                If t.HeaderSnapshot IsNot Nothing Then mDb.RestoreHeader(t.HeaderSnapshot)
            End If
        End Sub
    End Class
End Namespace
