' Stand-in for the BricsCAD .NET API (Bricscad.EditorInput): jigs. Without a graphics window a jig
' samples once: its Sampler takes the next answer of the editor's queue, then Update is called.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace Bricscad.EditorInput

    Public Enum SamplerStatus
        OK = 0
        NoChange = 1
        Cancel = -1
    End Enum

    <Flags>
    Public Enum UserInputControls
        GovernedByUCSDetect = 0
        NullResponseAccepted = 8
        DoNotEchoCancelForCtrlC = 4
        DoNotUpdateLastPoint = 2
        NoZeroResponseAccepted = 32
        NoNegativeResponseAccepted = 64
        Accept3dCoordinates = 128
        AcceptMouseUpAsPoint = 256
        AnyBlankTerminatesInput = 512
        InitialBlankTerminatesInput = 1024
        AcceptOtherInputString = 2048
        UseBasePointElevation = 4096
        NoDwgLimitsChecking = 16
        NoZDirectionOrtho = 8192
        GovernedByOrthoMode = 16384
    End Enum

    Public MustInherit Class JigPromptOptions
        Protected Sub New(message As String)
            Me.Message = message
        End Sub
        Public Property Message As String
        Public ReadOnly Property Keywords As New KeywordCollection()
        Public Property UserInputControls As UserInputControls
        Public Property Cursor As Integer
        Public Property AppendKeywordsToMessage As Boolean
        Public Sub SetMessageAndKeywords(messageAndKeywords As String, globalKeywords As String)
            ' Only the message is stored here: globalKeywords is ignored and Keywords stays
            ' unchanged, whereas the host's method also fills the keyword list from the bracketed
            ' part of the text.
            Message = messageAndKeywords
        End Sub
    End Class

    Public Class JigPromptPointOptions
        Inherits JigPromptOptions
        Public Sub New()
            MyBase.New("")
        End Sub
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property BasePoint As Point3d
        Public Property UseBasePoint As Boolean
    End Class

    Public Class JigPrompts
        Private ReadOnly pEd As Editor
        Friend LastResult As PromptResult
        Friend Sub New(ed As Editor)
            pEd = ed
        End Sub

        Private Sub CopyKeywords(src As JigPromptOptions, dst As PromptOptions)
            For Each k As Keyword In src.Keywords
                dst.Keywords.Add(k.GlobalName, k.LocalName, k.DisplayName)
            Next
        End Sub

        Public Function AcquirePoint(options As JigPromptPointOptions) As PromptPointResult
            ' Of the jig options, only the message, the base point and the NullResponseAccepted
            ' flag reach the prompt; the other UserInputControls flags, Cursor and
            ' AppendKeywordsToMessage are dropped, whereas the host applies them.
            Dim o As New PromptPointOptions(options.Message) With {.UseBasePoint = options.UseBasePoint, .BasePoint = options.BasePoint,
                .AllowNone = (options.UserInputControls And UserInputControls.NullResponseAccepted) <> 0}
            CopyKeywords(options, o)
            Dim r As PromptPointResult = pEd.GetPoint(o)
            If r.Status = PromptStatus.OK Then r = New PromptPointResult(PromptStatus.OK, "", r.Value.TransformBy(pEd.CurrentUserCoordinateSystem))
            LastResult = r
            Return r
        End Function

        Public Function AcquirePoint(message As String) As PromptPointResult
            Return AcquirePoint(New JigPromptPointOptions(message))
        End Function
    End Class

    Public MustInherit Class Jig
        Protected Sub New()
        End Sub
        Protected MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus
        Friend Function RunSampler(prompts As JigPrompts) As SamplerStatus
            Return Sampler(prompts)
        End Function
        Friend Overridable Sub RunUpdate()
        End Sub
    End Class

    ''' <summary>A jig that changes one entity; Update applies the sampled input to it.</summary>
    Public MustInherit Class EntityJig
        Inherits Jig
        Private ReadOnly pEntity As Entity
        Protected Sub New(entity As Entity)
            pEntity = entity
        End Sub
        Public ReadOnly Property Entity As Entity
            Get
                Return pEntity
            End Get
        End Property
        Protected MustOverride Function Update() As Boolean
        Friend Overrides Sub RunUpdate()
            Update()
        End Sub
        Public Function GetEntity() As Entity
            Return pEntity
        End Function
    End Class

End Namespace
