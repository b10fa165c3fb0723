' Stand-in for the BricsCAD .NET API (Teigha.Runtime): the exception that the in-memory drawing throws
' and the error codes it carries.
Namespace Teigha.Runtime

    ''' <summary>
    ''' This stub's ErrorStatus lists only these codes, while the host's enumeration has many more.
    ''' </summary>
    Public Enum ErrorStatus
        NotImplementedYet = 2
        InvalidInput = 5
        InvalidIndex = 8
        KeyNotFound = 18
        DuplicateKey = 19
        NullObjectId = 23
        NullEntityPointer = 27
        WasErased = 81
        FileNotFound = 84
        DuplicateRecordName = 98
        NotInDatabase = 100
        UnknownHandle = 52
        OnLockedLayer = 95
        NoDatabase = 86
        WrongDatabase = 108
        AlreadyInDb = 127
        NotApplicable = 217
        NoActiveTransactions = 229
        InvalidDwgVersion = 230
        FileAccessErr = 244
        InvalidSymbolTableName = 277
        DegenerateGeometry = 302
        InvalidDxfCode = 313
        BadDxfSequence = 316
    End Enum

    Public Class Exception
        Inherits System.Exception

        Private ReadOnly mStatus As ErrorStatus

        Public Sub New(status As ErrorStatus)
            MyBase.New(status.ToString())
            mStatus = status
        End Sub

        Public Sub New(status As ErrorStatus, message As String)
            MyBase.New(message)
            mStatus = status
        End Sub

        Public ReadOnly Property ErrorStatus As ErrorStatus
            Get
                Return mStatus
            End Get
        End Property
    End Class
End Namespace
