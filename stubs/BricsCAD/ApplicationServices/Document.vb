' Stand-in for the BricsCAD .NET API (Bricscad.ApplicationServices): Document, DocumentCollection,
' DocumentLock and their event arguments, over the stand-in's in-memory databases.
Imports Teigha.DatabaseServices

Namespace Bricscad.ApplicationServices

    Public Enum DocumentLockMode
        NotLocked = 0
        AutoWrite = 1
        NotLocked2 = 2
        Write = 4
        ProtectedAutoWrite = 20
        Read = 32
        ExclusiveWrite = 64
    End Enum

    ''' <summary>An open drawing: its database, its editor and its command state.</summary>
    Public Class Document
        Implements IDisposable

        Private ReadOnly pDatabase As Database
        Private pEditor As Bricscad.EditorInput.Editor
        Private pDisposed As Boolean
        Private pLockCount As Integer
        Private pAcadDocument As BricscadApp.AcadDocument
        Private Shared sUnnamedCount As Integer = 0
        Private ReadOnly pUnnamed As String
        ''' <summary>Names of the commands now running, innermost last.</summary>
        Friend ReadOnly CommandStack As New List(Of String)

        Public Sub New(db As Database)
            pDatabase = db
            sUnnamedCount += 1
            pUnnamed = "Drawing" & sUnnamedCount.ToString & ".dwg"
            AddHandler db.HeaderVariableChanged, Sub(sender, e) Application.OnSystemVariableChanged(e.Name)
        End Sub

        Public ReadOnly Property Database As Database
            Get
                Return pDatabase
            End Get
        End Property

        Public ReadOnly Property Editor As Bricscad.EditorInput.Editor
            Get
                If pEditor Is Nothing Then pEditor = New Bricscad.EditorInput.Editor(Me)
                Return pEditor
            End Get
        End Property

        Public ReadOnly Property TransactionManager As Teigha.DatabaseServices.TransactionManager
            Get
                Return pDatabase.TransactionManager
            End Get
        End Property

        ''' <summary>The drawing's file name, or DrawingN.dwg while it was never saved.</summary>
        Public ReadOnly Property Name As String
            Get
                Dim f As String = pDatabase.Filename
                Return If(String.IsNullOrEmpty(f), pUnnamed, f)
            End Get
        End Property

        Public ReadOnly Property IsNamedDrawing As Boolean
            Get
                Return Not String.IsNullOrEmpty(pDatabase.Filename)
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean
            Get
                ' Always False, even for a drawing opened with forReadOnly set, unlike BricsCAD,
                ' where this property tells whether the drawing was opened read-only.
                Return False
            End Get
        End Property

        Public ReadOnly Property IsActive As Boolean
            Get
                Return Not pDisposed AndAlso Application.DocumentManager.MdiActiveDocument Is Me
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return pDisposed
            End Get
        End Property

        ''' <summary>Per-document data that plug-ins keep with the drawing.</summary>
        Public ReadOnly Property UserData As New Hashtable()

        ''' <summary>The global names of the running commands, separated by blanks; "" when idle.</summary>
        Public ReadOnly Property CommandInProgress As String
            Get
                Return String.Join(" ", CommandStack)
            End Get
        End Property

        ''' <summary>The automation document (BricscadApp.AcadDocument) over this drawing.</summary>
        Public ReadOnly Property AcadDocument As Object
            Get
                If pAcadDocument Is Nothing Then pAcadDocument = New BricscadApp.AcadDocument(Me)
                Return pAcadDocument
            End Get
        End Property

        Public ReadOnly Property LockMode As DocumentLockMode
            Get
                ' Reports Write whenever any lock is held, whatever mode was asked for, unlike
                ' BricsCAD, which reports the mode actually held.
                Return If(pLockCount > 0, DocumentLockMode.Write, DocumentLockMode.NotLocked)
            End Get
        End Property

        Public Function LockDocument() As DocumentLock
            Return LockDocument(DocumentLockMode.Write, Nothing, Nothing, True)
        End Function

        Public Function LockDocument(lockMode As DocumentLockMode, globalCommandName As String, localCommandName As String, promptIfFails As Boolean) As DocumentLock
            ' The requested mode, both command names and promptIfFails are ignored in this stub,
            ' and every lock is counted as a write lock, unlike BricsCAD, which grants the mode
            ' that was asked for.
            If pDisposed Then Throw New InvalidOperationException("The document is closed.")
            pLockCount += 1
            Return New DocumentLock(Me)
        End Function

        Friend Sub Unlock()
            If pLockCount > 0 Then pLockCount -= 1
        End Sub

        ''' <summary>
        ''' Sends text to the command line as if typed: commands, their answers, LISP expressions.
        ''' While a command runs the text waits until that command has ended (inside a transparent
        ''' command it answers the running prompt); otherwise it runs now.
        ''' </summary>
        Public Sub SendStringToExecute(command As String, activate As Boolean, wrapUpInactiveDoc As Boolean, echoCommand As Boolean)
            ' wrapUpInactiveDoc and echoCommand are ignored in this stub; in BricsCAD, echoCommand
            ' decides whether the sent text is echoed on the command line.
            If activate AndAlso Not IsActive Then Application.DocumentManager.MdiActiveDocument = Me
            CommandLine.Post(Me, command)
        End Sub

        ''' <summary>Raised when the pickfirst selection of the editor changes.</summary>
        Public Event ImpliedSelectionChanged As EventHandler
        Friend Sub OnImpliedSelectionChanged()
            RaiseEvent ImpliedSelectionChanged(Me, EventArgs.Empty)
        End Sub

        Public Event BeginDocumentClose As DocumentBeginCloseEventHandler
        Public Event CloseWillStart As EventHandler
        Public Event CommandWillStart As CommandEventHandler
        Public Event CommandEnded As CommandEventHandler
        Public Event CommandCancelled As CommandEventHandler
        Public Event CommandFailed As CommandEventHandler
        Public Event LispWillStart As LispWillStartEventHandler
        Public Event LispEnded As EventHandler

        Friend Sub OnCommandWillStart(name As String)
            RaiseEvent CommandWillStart(Me, New CommandEventArgs(name))
        End Sub
        Friend Sub OnCommandEnded(name As String, cancelled As Boolean, failed As Boolean)
            If failed Then
                RaiseEvent CommandFailed(Me, New CommandEventArgs(name))
            ElseIf cancelled Then
                RaiseEvent CommandCancelled(Me, New CommandEventArgs(name))
            Else
                RaiseEvent CommandEnded(Me, New CommandEventArgs(name))
            End If
        End Sub
        Friend Sub OnLispWillStart(expr As String)
            RaiseEvent LispWillStart(Me, New LispWillStartEventArgs(expr))
        End Sub
        Friend Sub OnLispEnded()
            RaiseEvent LispEnded(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Closes the drawing without saving.</summary>
        Public Sub CloseAndDiscard()
            If pDisposed Then Return
            RaiseEvent BeginDocumentClose(Me, New DocumentBeginCloseEventArgs())
            RaiseEvent CloseWillStart(Me, EventArgs.Empty)
            Application.DocumentManager.RemoveDocument(Me)
            Dispose()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            pDisposed = True
        End Sub

        ''' <summary>Nested name under which some callers refer to the document collection.</summary>
        Public MustInherit Class DocumentCollection
            Implements IEnumerable

            Private ReadOnly pDocs As New List(Of Document)
            Private pActive As Document

            Friend Sub New()
            End Sub

            Public ReadOnly Property Count As Integer
                Get
                    Return pDocs.Count
                End Get
            End Property

            Friend Function ToList() As List(Of Document)
                Return New List(Of Document)(pDocs)
            End Function

            Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
                Return pDocs.GetEnumerator()
            End Function

            ''' <summary>The document that commands and prompts work on.</summary>
            Public Property MdiActiveDocument As Document
                Get
                    Return pActive
                End Get
                Set(value As Document)
                    If value Is pActive Then Return
                    If value IsNot Nothing AndAlso Not pDocs.Contains(value) Then Throw New ArgumentException("Document is not open.")
                    If pActive IsNot Nothing Then RaiseEvent DocumentToBeDeactivated(Me, New DocumentCollectionEventArgs(pActive))
                    pActive = value
                    If value IsNot Nothing Then
                        HostApplicationServices.WorkingDatabase = value.Database
                        RaiseEvent DocumentBecameCurrent(Me, New DocumentCollectionEventArgs(value))
                        RaiseEvent DocumentActivated(Me, New DocumentCollectionEventArgs(value))
                    End If
                End Set
            End Property

            Public Function GetDocument(db As Database) As Document
                For Each d As Document In pDocs
                    If d.Database Is db Then Return d
                Next
                Return Nothing
            End Function

            ''' <summary>Opens a new drawing (the template file is read when given) and makes it current.</summary>
            Public Function Add(templateFileName As String) As Document
                Dim db As New Database(String.IsNullOrEmpty(templateFileName), True)
                If Not String.IsNullOrEmpty(templateFileName) Then db.ReadDwgFile(templateFileName, IO.FileShare.Read, True, "")
                Dim doc As New Document(db)
                AddDocument(doc)
                Return doc
            End Function

            ''' <summary>Opens a drawing file and makes it current.</summary>
            Public Function Open(fileName As String) As Document
                Return Open(fileName, False)
            End Function

            Public Function Open(fileName As String, forReadOnly As Boolean) As Document
                ' forReadOnly is ignored and the drawing always opens writable, unlike BricsCAD,
                ' which opens it read-only when asked.
                Dim db As New Database(False, True)
                db.ReadDwgFile(fileName, IO.FileShare.Read, True, "")
                Dim doc As New Document(db)
                AddDocument(doc)
                Return doc
            End Function

            Friend Sub AddDocument(doc As Document)
                pDocs.Add(doc)
                RaiseEvent DocumentCreated(Me, New DocumentCollectionEventArgs(doc))
                MdiActiveDocument = doc
            End Sub

            Friend Sub RemoveDocument(doc As Document)
                RaiseEvent DocumentToBeDestroyed(Me, New DocumentCollectionEventArgs(doc))
                pDocs.Remove(doc)
                If pActive Is doc Then
                    pActive = Nothing
                    If pDocs.Count > 0 Then MdiActiveDocument = pDocs(pDocs.Count - 1)
                End If
                RaiseEvent DocumentDestroyed(Me, New DocumentDestroyedEventArgs(doc.Name))
            End Sub

            Public Event DocumentCreated As DocumentCollectionEventHandler
            Public Event DocumentBecameCurrent As DocumentCollectionEventHandler
            Public Event DocumentActivated As DocumentCollectionEventHandler
            Public Event DocumentToBeDeactivated As DocumentCollectionEventHandler
            Public Event DocumentToBeDestroyed As DocumentCollectionEventHandler
            Public Event DocumentDestroyed As DocumentDestroyedEventHandler
        End Class

    End Class

    ''' <summary>Extension methods on the document collection.</summary>
    Public Module DocumentCollectionExtension
        <Runtime.CompilerServices.Extension>
        Public Function Open(docs As DocumentCollection, fileName As String) As Document
            Return docs.Open(fileName, False)
        End Function
        <Runtime.CompilerServices.Extension>
        Public Function Open(docs As DocumentCollection, fileName As String, forReadOnly As Boolean, password As String) As Document
            ' The password is dropped here, and forReadOnly is passed on to an Open that does not
            ' honour it, unlike BricsCAD, which uses both.
            Return docs.Open(fileName, forReadOnly)
        End Function
        <Runtime.CompilerServices.Extension>
        Public Function Add(docs As DocumentCollection, templateFileName As String) As Document
            Return docs.Add(templateFileName)
        End Function
    End Module

    ''' <summary>The collection of open documents (Application.DocumentManager).</summary>
    Public NotInheritable Class DocumentCollection
        Inherits Document.DocumentCollection
        Friend Sub New()
        End Sub
    End Class

    ''' <summary>Held while a command or the palette writes to a document; Dispose releases it.</summary>
    Public NotInheritable Class DocumentLock
        Implements IDisposable
        Private pDoc As Document
        Friend Sub New(doc As Document)
            pDoc = doc
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If pDoc IsNot Nothing Then
                pDoc.Unlock()
                pDoc = Nothing
            End If
        End Sub
    End Class

    Public Delegate Sub DocumentCollectionEventHandler(sender As Object, e As DocumentCollectionEventArgs)
    Public Delegate Sub DocumentBeginCloseEventHandler(sender As Object, e As DocumentBeginCloseEventArgs)
    Public Delegate Sub DocumentDestroyedEventHandler(sender As Object, e As DocumentDestroyedEventArgs)
    Public Delegate Sub CommandEventHandler(sender As Object, e As CommandEventArgs)
    Public Delegate Sub LispWillStartEventHandler(sender As Object, e As LispWillStartEventArgs)

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs
        Public ReadOnly Property Document As Document
        Public Sub New(doc As Document)
            Document = doc
        End Sub
    End Class

    ''' <summary>
    ''' Has no Veto method in this stub, so a BeginDocumentClose handler cannot stop the close,
    ''' unlike BricsCAD's class of this name.
    ''' </summary>
    Public Class DocumentBeginCloseEventArgs
        Inherits EventArgs
    End Class

    Public Class DocumentDestroyedEventArgs
        Inherits EventArgs
        Public ReadOnly Property FileName As String
        Public Sub New(fileName As String)
            Me.FileName = fileName
        End Sub
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs
        Public ReadOnly Property GlobalCommandName As String
        Public Sub New(name As String)
            GlobalCommandName = name
        End Sub
    End Class

    Public Class LispWillStartEventArgs
        Inherits EventArgs
        Public ReadOnly Property FirstLine As String
        Public Sub New(firstLine As String)
            Me.FirstLine = firstLine
        End Sub
    End Class

End Namespace
