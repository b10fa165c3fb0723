' Stand-in for the BricsCAD .NET API (Bricscad.EditorInput): the prompt option and result types that
' the editor stand-in (Editor.vb) fills from its answer queue.
Imports Teigha.DatabaseServices
Imports Teigha.Geometry

Namespace Bricscad.EditorInput

    Public Enum PromptStatus
        [Error] = -5001
        Cancel = -5002
        Keyword = -5005
        None = 5000
        Modeless = 5027
        Other = 5028
        OK = 5100
    End Enum

    Public Class Keyword
        Public Property GlobalName As String
        Public Property LocalName As String
        Public Property DisplayName As String
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property IsReadOnly As Boolean
    End Class

    Public Class KeywordCollection
        Implements IEnumerable

        Private ReadOnly pItems As New List(Of Keyword)
        ''' <summary>Global name of the keyword that Enter chooses ("" for none).</summary>
        Public Property [Default] As String = ""

        Public Sub Add(globalName As String)
            Add(globalName, globalName, globalName, True, True)
        End Sub
        Public Sub Add(globalName As String, localName As String)
            Add(globalName, localName, localName, True, True)
        End Sub
        Public Sub Add(globalName As String, localName As String, displayName As String)
            Add(globalName, localName, displayName, True, True)
        End Sub
        Public Sub Add(globalName As String, localName As String, displayName As String, visible As Boolean, enabled As Boolean)
            ' The host keeps the keywords as one blank-separated list: a name with blanks
            ' ("Polylinie entlang") gives one keyword per word; the first shows the whole name.
            Dim g As String() = If(globalName, "").Split(" "c), l As String() = If(localName, "").Split(" "c)
            If g.Length <> l.Length Then l = g
            For i As Integer = 0 To g.Length - 1
                pItems.Add(New Keyword With {.GlobalName = g(i), .LocalName = l(i), .DisplayName = If(i = 0, displayName, l(i)), .Visible = visible AndAlso i = 0, .Enabled = enabled})
            Next
        End Sub
        Public Sub Clear()
            pItems.Clear()
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return pItems.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Keyword
            Get
                Return pItems(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pItems.GetEnumerator()
        End Function
        ''' <summary>"[A/B/C] &lt;A&gt;" as shown after a prompt message.</summary>
        Public Function GetDisplayString(showNoDefault As Boolean) As String
            Dim vis As IEnumerable(Of Keyword) = pItems.Where(Function(k) k.Visible)
            If Not vis.Any() Then Return ""
            Dim s As String = "[" & String.Join("/", vis.Select(Function(k) k.DisplayName)) & "]"
            If Not showNoDefault AndAlso Not String.IsNullOrEmpty([Default]) Then s &= " <" & [Default] & ">"
            Return s
        End Function
        ''' <summary>
        ''' The keyword that the typed text names: its global or local name, or an unambiguous
        ''' beginning of one (a leading "_" forces the global name). Nothing when none matches.
        ''' </summary>
        Friend Function Match(typed As String) As Keyword
            Dim t As String = typed.Trim()
            Dim globalOnly As Boolean = t.StartsWith("_")
            t = t.TrimStart("_"c)
            If t.Length = 0 Then Return Nothing
            For Each k As Keyword In pItems
                If Not k.Enabled Then Continue For
                If String.Equals(k.GlobalName, t, StringComparison.OrdinalIgnoreCase) OrElse (Not globalOnly AndAlso String.Equals(k.LocalName, t, StringComparison.OrdinalIgnoreCase)) Then Return k
            Next
            Dim hits As List(Of Keyword) = pItems.Where(Function(k) k.Enabled AndAlso (k.GlobalName.StartsWith(t, StringComparison.OrdinalIgnoreCase) OrElse (Not globalOnly AndAlso k.LocalName.StartsWith(t, StringComparison.OrdinalIgnoreCase)))).ToList()
            Return If(hits.Count = 1, hits(0), Nothing)
        End Function
    End Class

    Public MustInherit Class PromptOptions
        Protected Sub New(message As String)
            Me.Message = message
        End Sub
        Public Property Message As String
        Public Property AppendKeywordsToMessage As Boolean
        Public Property IsReadOnly As Boolean
        Public ReadOnly Property Keywords As New KeywordCollection()
        ''' <summary>"Message [A/B]" with the keywords' local names, and their global names in the same order.</summary>
        Public Sub SetMessageAndKeywords(messageAndKeywords As String, globalKeywords As String)
            Dim i As Integer = messageAndKeywords.IndexOf("["c)
            Dim j As Integer = messageAndKeywords.IndexOf("]"c, Math.Max(i, 0))
            Keywords.Clear()
            If i >= 0 AndAlso j > i Then
                Dim locals As String() = messageAndKeywords.Substring(i + 1, j - i - 1).Split("/"c)
                Dim globals As String() = globalKeywords.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                For k As Integer = 0 To locals.Length - 1
                    Keywords.Add(If(k < globals.Length, globals(k), locals(k)), locals(k))
                Next
            End If
            Message = messageAndKeywords
        End Sub
        ''' <summary>The prompt text as shown on the command line.</summary>
        Friend Overridable Function FullMessage() As String
            Dim m As String = If(Message, "")
            If AppendKeywordsToMessage AndAlso Keywords.Count > 0 Then m = m.TrimEnd(":"c, " "c) & " " & Keywords.GetDisplayString(False) & ": "
            Return m
        End Function
    End Class

    Public Class PromptResult
        Protected Friend pStatus As PromptStatus
        Protected Friend pString As String
        Friend Sub New(status As PromptStatus, stringResult As String)
            pStatus = status
            pString = stringResult
        End Sub
        Public ReadOnly Property Status As PromptStatus
            Get
                Return pStatus
            End Get
        End Property
        Public ReadOnly Property StringResult As String
            Get
                Return pString
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return "(" & Status.ToString() & "," & StringResult & ")"
        End Function
    End Class

    ' ------------------------------------------------------------------ points

    Public Class PromptPointOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(messageAndKeywords As String, globalKeywords As String)
            MyBase.New(messageAndKeywords)
            SetMessageAndKeywords(messageAndKeywords, globalKeywords)
        End Sub
        Public Property AllowNone As Boolean
        Public Property AllowArbitraryInput As Boolean
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Property UseDashedLine As Boolean
    End Class

    Public Class PromptCornerOptions
        Inherits PromptPointOptions
        Public Sub New(message As String, basePoint As Point3d)
            MyBase.New(message)
            Me.BasePoint = basePoint
            UseBasePoint = True
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Friend Sub New(status As PromptStatus, stringResult As String, value As Point3d)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As Point3d
    End Class

    ' ------------------------------------------------------------------ strings and keywords

    Public Class PromptStringOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property AllowSpaces As Boolean
        Public Property DefaultValue As String = ""
        Public Property UseDefaultValue As Boolean
    End Class

    Public Class PromptKeywordOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(messageAndKeywords As String, globalKeywords As String)
            MyBase.New(messageAndKeywords)
            SetMessageAndKeywords(messageAndKeywords, globalKeywords)
        End Sub
        Public Property AllowNone As Boolean
        Public Property AllowArbitraryInput As Boolean
    End Class

    ' ------------------------------------------------------------------ numbers

    Public MustInherit Class PromptNumericalOptions
        Inherits PromptOptions
        Protected Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property AllowNone As Boolean
        Public Property AllowZero As Boolean = True
        Public Property AllowNegative As Boolean = True
        Public Property AllowArbitraryInput As Boolean
        Public Property UseDefaultValue As Boolean
    End Class

    Public Class PromptIntegerOptions
        Inherits PromptNumericalOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property DefaultValue As Integer
        Public Property LowerLimit As Integer = Integer.MinValue
        Public Property UpperLimit As Integer = Integer.MaxValue
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptNumericalOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property DefaultValue As Double
    End Class

    Public Class PromptDistanceOptions
        Inherits PromptDoubleOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Property UseDashedLine As Boolean
        Public Property Only2d As Boolean
    End Class

    Public Class PromptAngleOptions
        Inherits PromptDoubleOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Property UseDashedLine As Boolean
    End Class

    Public Class PromptIntegerResult
        Inherits PromptResult
        Friend Sub New(status As PromptStatus, stringResult As String, value As Integer)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As Integer
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult
        Friend Sub New(status As PromptStatus, stringResult As String, value As Double)
            MyBase.New(status, stringResult)
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As Double
    End Class

    ' ------------------------------------------------------------------ entities

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Sub New(messageAndKeywords As String, globalKeywords As String)
            MyBase.New(messageAndKeywords)
            SetMessageAndKeywords(messageAndKeywords, globalKeywords)
        End Sub
        Public Property AllowNone As Boolean
        Friend RejectMessage As String = vbLf & "Invalid selection."
        Friend ReadOnly AllowedClasses As New List(Of KeyValuePair(Of Type, Boolean))
        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub
        ''' <summary>Only entities of this class (exactly, or derived when exactMatch is False) are accepted.</summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            AllowedClasses.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub
        Friend Function Accepts(t As Type) As Boolean
            If AllowedClasses.Count = 0 Then Return True
            For Each k As KeyValuePair(Of Type, Boolean) In AllowedClasses
                If t Is k.Key OrElse (Not k.Value AndAlso k.Key.IsAssignableFrom(t)) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class PromptNestedEntityOptions
        Inherits PromptEntityOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Friend Sub New(status As PromptStatus, stringResult As String, id As ObjectId, picked As Point3d)
            MyBase.New(status, stringResult)
            ObjectId = id
            PickedPoint = picked
        End Sub
        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property PickedPoint As Point3d
    End Class

    Public Class PromptNestedEntityResult
        Inherits PromptEntityResult
        Private ReadOnly pContainers As ObjectId()
        Friend Sub New(status As PromptStatus, stringResult As String, id As ObjectId, picked As Point3d, transform As Matrix3d, containers As ObjectId())
            MyBase.New(status, stringResult, id, picked)
            Me.Transform = transform
            pContainers = containers
        End Sub
        ''' <summary>Block transform from the picked entity's block to the world (product of the containers').</summary>
        Public ReadOnly Property Transform As Matrix3d
        ''' <summary>The block references that contain the entity, innermost first.</summary>
        Public Function GetContainers() As ObjectId()
            Return pContainers
        End Function
    End Class

    ' ------------------------------------------------------------------ selections

    Public Class PromptSelectionOptions
        Inherits PromptOptions
        Public Sub New()
            MyBase.New(vbLf & "Select entities: ")
        End Sub
        Public Property MessageForAdding As String
        Public Property MessageForRemoval As String
        Public Property SingleOnly As Boolean
        Public Property AllowDuplicates As Boolean
        Public Property RejectObjectsOnLockedLayers As Boolean
        Public Property RejectPaperspaceViewport As Boolean
        Friend Overrides Function FullMessage() As String
            Return If(String.IsNullOrEmpty(MessageForAdding), Message, MessageForAdding)
        End Function
    End Class

    Public Class PromptSelectionResult
        Inherits PromptResult
        Friend Sub New(status As PromptStatus, value As SelectionSet)
            MyBase.New(status, "")
            Me.Value = value
        End Sub
        Public ReadOnly Property Value As SelectionSet
    End Class

    ' ------------------------------------------------------------------ files

    Public MustInherit Class PromptFileOptions
        Inherits PromptOptions
        Protected Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property Filter As String = ""
        Public Property FilterIndex As Integer
        Public Property InitialDirectory As String = ""
        Public Property InitialFileName As String = ""
        Public Property DialogCaption As String = ""
    End Class

    Public Class PromptOpenFileOptions
        Inherits PromptFileOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
        Public Property SearchPath As Boolean
    End Class

    Public Class PromptSaveFileOptions
        Inherits PromptFileOptions
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptFileNameResult
        Inherits PromptResult
        Friend Sub New(status As PromptStatus, fileName As String)
            MyBase.New(status, fileName)
        End Sub
        ''' <summary>
        ''' This property is never assigned, so it is always False in this stub, whereas the host
        ''' reports whether the file was chosen to be opened read-only.
        ''' </summary>
        Public ReadOnly Property [ReadOnly] As Boolean
    End Class

End Namespace
