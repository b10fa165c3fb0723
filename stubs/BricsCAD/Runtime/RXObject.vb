' Stand-in for the BricsCAD .NET API (Teigha.Runtime): the base classes of the in-memory drawing's
' objects (DisposableWrapper, RXObject) and their class descriptions (RXClass, read by ObjectId.ObjectClass).
Namespace Teigha.Runtime

    ''' <summary>Base of every API object that can be disposed.</summary>
    Public MustInherit Class DisposableWrapper
        Implements IDisposable

        Private mDisposed As Boolean

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return mDisposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If mDisposed Then Return
            OnDispose()
            mDisposed = True
        End Sub

        ''' <summary>What a subclass lets go of when it is disposed.</summary>
        Protected Overridable Sub OnDispose()
        End Sub
    End Class

    Public MustInherit Class RXObject
        Inherits DisposableWrapper

    End Class

    ''' <summary>Describes an API class: its name and the name it has in a drawing file.</summary>
    Public NotInheritable Class RXClass
        Private Shared ReadOnly sClasses As New Dictionary(Of Type, RXClass)
        Private ReadOnly mType As Type
        Private ReadOnly mDxfName As String

        Private Sub New(t As Type, dxfName As String)
            mType = t
            mDxfName = dxfName
        End Sub

        Public Shared Function GetClass(t As Type) As RXClass
            SyncLock sClasses
                Dim c As RXClass = Nothing
                If Not sClasses.TryGetValue(t, c) Then
                    c = New RXClass(t, Teigha.DatabaseServices.DxfNames.Of(t))
                    sClasses(t) = c
                End If
                Return c
            End SyncLock
        End Function

        ''' <summary>The class name as the host gives it (AcDbLine, AcDbBlockReference, ...).</summary>
        Public ReadOnly Property Name As String
            Get
                Return "AcDb" & mType.Name.Replace("DB", "")
            End Get
        End Property

        Public ReadOnly Property DxfName As String
            Get
                Return mDxfName
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
