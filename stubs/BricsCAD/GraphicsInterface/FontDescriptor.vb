' Stand-in for the BricsCAD .NET API (Teigha.GraphicsInterface): the font description of a text style
' of the in-memory drawing.
Namespace Teigha.GraphicsInterface

    Public Structure FontDescriptor
        Private ReadOnly mTypeFace As String
        Private ReadOnly mBold As Boolean
        Private ReadOnly mItalic As Boolean
        ''' <summary>
        ''' Stored but not readable in this stub; the BricsCAD structure exposes CharacterSet and
        ''' PitchAndFamily properties.
        ''' </summary>
        Private ReadOnly mCharacterSet As Integer
        Private ReadOnly mPitchAndFamily As Integer

        Public Sub New(typeFace As String, bold As Boolean, italic As Boolean, characterSet As Integer, pitchAndFamily As Integer)
            mTypeFace = If(typeFace, "")
            mBold = bold
            mItalic = italic
            mCharacterSet = characterSet
            mPitchAndFamily = pitchAndFamily
        End Sub

        Public ReadOnly Property TypeFace As String
            Get
                Return If(mTypeFace, "")
            End Get
        End Property

        Public ReadOnly Property Bold As Boolean
            Get
                Return mBold
            End Get
        End Property

        Public ReadOnly Property Italic As Boolean
            Get
                Return mItalic
            End Get
        End Property

    End Structure
End Namespace
