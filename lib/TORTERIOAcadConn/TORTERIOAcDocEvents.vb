' The maker's document event relays (TORTERIO.TORTERIOAcadConn.TORTERIOAcDocDB and
' TORTERIOAcDocED), written from the plug-in's handlers: one running instance per attached
' document that passes on the host's database, command and selection events in the form the
' handlers take.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices

Namespace TORTERIO.TORTERIOAcadConn

    ''' <summary>
    ''' Database events of the attached document: ObjectAppended for each appended object,
    ''' ObjectModified once at the end of a command with the ids modified in it, SysVarChanged for
    ''' every changed system variable. While EnableEvents is off nothing is raised or collected.
    ''' </summary>
    Public Class TORTERIOAcDocDB

        Public Event ObjectAppended(ByRef DBObj As DBObject)
        Public Event ObjectModified(ByRef ObjIDs As ICollection)
        Public Event SysVarChanged(ByRef SysvarName As String)

        Private Shared pRunningInstance As TORTERIOAcDocDB
        Public Shared ReadOnly Property RunningInstance As TORTERIOAcDocDB
            Get
                Return pRunningInstance
            End Get
        End Property

        Public Property EnableEvents As Boolean = True

        Private ReadOnly pDoc As Document
        Private ReadOnly pDb As Database
        Private ReadOnly pModified As New ObjectIdCollection

        Private Sub New(Doc As Document)
            pDoc = Doc
            pDb = Doc.Database
            AddHandler pDb.ObjectAppended, AddressOf onObjectAppended
            AddHandler pDb.ObjectModified, AddressOf onObjectModified
            AddHandler pDoc.CommandEnded, AddressOf onCommandDone
            AddHandler pDoc.CommandCancelled, AddressOf onCommandDone
            AddHandler pDoc.CommandFailed, AddressOf onCommandDone
            AddHandler Application.SystemVariableChanged, AddressOf onSysVarChanged
        End Sub

        ''' <summary>Starts the relay for Doc (ending the one before).</summary>
        Public Shared Function SharedInit(Doc As Document) As TORTERIOAcDocDB
            SharedExit()
            If Doc Is Nothing Then Return Nothing
            pRunningInstance = New TORTERIOAcDocDB(Doc)
            Return pRunningInstance
        End Function

        Public Shared Sub SharedExit()
            If pRunningInstance Is Nothing Then Return
            pRunningInstance.detach()
            pRunningInstance = Nothing
        End Sub

        Private Sub detach()
            Try
                RemoveHandler pDb.ObjectAppended, AddressOf onObjectAppended
                RemoveHandler pDb.ObjectModified, AddressOf onObjectModified
                RemoveHandler pDoc.CommandEnded, AddressOf onCommandDone
                RemoveHandler pDoc.CommandCancelled, AddressOf onCommandDone
                RemoveHandler pDoc.CommandFailed, AddressOf onCommandDone
            Catch ex As Exception
                ' the document may already be closed
            End Try
            RemoveHandler Application.SystemVariableChanged, AddressOf onSysVarChanged
            pModified.Clear()
        End Sub

        ''' <summary>Forgets the modified ids collected so far.</summary>
        Public Sub cleanObjColl()
            pModified.Clear()
        End Sub

        Private Sub onObjectAppended(sender As Object, e As ObjectEventArgs)
            If Not EnableEvents Then Return
            Dim obj As DBObject = e.DBObject
            RaiseEvent ObjectAppended(obj)
        End Sub

        Private Sub onObjectModified(sender As Object, e As ObjectEventArgs)
            If Not EnableEvents Then Return
            Dim id As ObjectId = e.DBObject.ObjectId
            If Not id.IsNull AndAlso Not pModified.Contains(id) Then pModified.Add(id)
        End Sub

        Private Sub onCommandDone(sender As Object, e As CommandEventArgs)
            If Not EnableEvents OrElse pModified.Count = 0 Then Return
            Dim ids As New ObjectIdCollection
            For Each id As ObjectId In pModified
                ids.Add(id)
            Next
            Dim coll As ICollection = ids
            RaiseEvent ObjectModified(coll)
        End Sub

        Private Sub onSysVarChanged(sender As Object, e As SystemVariableChangedEventArgs)
            If Not EnableEvents Then Return
            Dim name As String = e.Name
            RaiseEvent SysVarChanged(name)
        End Sub

    End Class

    ''' <summary>Editor events of the attached document: SelectionChanged when the pickfirst selection changes.</summary>
    Public Class TORTERIOAcDocED

        Public Event SelectionChanged()

        Private Shared pRunningInstance As TORTERIOAcDocED
        Public Shared ReadOnly Property RunningInstance As TORTERIOAcDocED
            Get
                Return pRunningInstance
            End Get
        End Property

        Public Property EnableEvents As Boolean = True

        Private ReadOnly pDoc As Document

        Private Sub New(Doc As Document)
            pDoc = Doc
            AddHandler pDoc.ImpliedSelectionChanged, AddressOf onImpliedSelectionChanged
        End Sub

        Public ReadOnly Property AcadDocED As Editor
            Get
                Return pDoc.Editor
            End Get
        End Property

        Public Shared Function SharedInit(Doc As Document) As TORTERIOAcDocED
            SharedExit()
            If Doc Is Nothing Then Return Nothing
            pRunningInstance = New TORTERIOAcDocED(Doc)
            Return pRunningInstance
        End Function

        Public Shared Sub SharedExit()
            If pRunningInstance Is Nothing Then Return
            Try
                RemoveHandler pRunningInstance.pDoc.ImpliedSelectionChanged, AddressOf pRunningInstance.onImpliedSelectionChanged
            Catch ex As Exception
                ' the document may already be closed
            End Try
            pRunningInstance = Nothing
        End Sub

        Private Sub onImpliedSelectionChanged(sender As Object, e As EventArgs)
            If EnableEvents Then RaiseEvent SelectionChanged()
        End Sub

    End Class

End Namespace
