' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): points and texts of the in-memory
' drawing (DBPoint, DBText, MText, AttributeDefinition, AttributeReference). Text extents are
' estimated from the character count, the height and the width factor (this host has no fonts).
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Class DBPoint
        Inherits Entity

        Friend mPos As V3
        Friend mNormal As V3 = V3.ZAxis

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d)
            mPos = V3.Of(position)
        End Sub

        Public Property Position As Point3d
            Get
                Return mPos.P()
            End Get
            Set(value As Point3d)
                mPos = V3.Of(value)
            End Set
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            mPos = mPos.ToTransformed(transform)
            mNormal = mNormal.VecTransformed(transform).Unit()
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Return {mPos}
        End Function

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            stretchPoints.Add(mPos.P())
        End Sub
    End Class

    Public Class DBText
        Inherits Entity

        Friend mPos As V3, mAlign As V3
        Friend mNormal As V3 = V3.ZAxis
        Friend mText As String = ""
        Friend mHeight As Double
        Friend mWidthFactor As Double = 1.0
        Friend mRotation As Double
        Friend mOblique As Double
        Friend mHMode As TextHorizontalMode = TextHorizontalMode.TextLeft
        Friend mVMode As TextVerticalMode = TextVerticalMode.TextBase
        Friend mStyle As String = "Standard"

        Public Sub New()
        End Sub

        Public Property Position As Point3d
            Get
                Return mPos.P()
            End Get
            Set(value As Point3d)
                mPos = V3.Of(value)
            End Set
        End Property

        Public Property AlignmentPoint As Point3d
            Get
                Return mAlign.P()
            End Get
            Set(value As Point3d)
                mAlign = V3.Of(value)
            End Set
        End Property

        Public Property TextString As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = If(value, "")
            End Set
        End Property

        Public Property Height As Double
            Get
                Return mHeight
            End Get
            Set(value As Double)
                mHeight = value
            End Set
        End Property

        Public Property WidthFactor As Double
            Get
                Return mWidthFactor
            End Get
            Set(value As Double)
                mWidthFactor = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return mRotation
            End Get
            Set(value As Double)
                mRotation = value
            End Set
        End Property

        Public Property Oblique As Double
            Get
                Return mOblique
            End Get
            Set(value As Double)
                mOblique = value
            End Set
        End Property

        Public Property Normal As Vector3d
            Get
                Return mNormal.V()
            End Get
            Set(value As Vector3d)
                mNormal = V3.Of(value).Unit()
            End Set
        End Property

        Public Property HorizontalMode As TextHorizontalMode
            Get
                Return mHMode
            End Get
            Set(value As TextHorizontalMode)
                mHMode = value
            End Set
        End Property

        Public Property VerticalMode As TextVerticalMode
            Get
                Return mVMode
            End Get
            Set(value As TextVerticalMode)
                mVMode = value
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return NamedSymbolId(Function(d) d.TextStyleTableId, mStyle)
            End Get
            Set(value As ObjectId)
                mStyle = SymbolTableRecord.RecordName(Of TextStyleTableRecord)(value, "text style")
            End Set
        End Property

        Public ReadOnly Property IsDefaultAlignment As Boolean
            Get
                Return mHMode = TextHorizontalMode.TextLeft AndAlso mVMode = TextVerticalMode.TextBase
            End Get
        End Property

        ''' <summary>Estimated width of the text (0.8 of the height per character, times the width factor).</summary>
        Friend Function TextWidth() As Double
            Return mText.Length * mHeight * 0.8 * mWidthFactor
        End Function

        ''' <summary>Text direction and up direction in space.</summary>
        Private Sub Axes(ByRef ux As V3, ByRef uy As V3)
            Dim ox = OcsX(mNormal), oy = OcsY(mNormal)
            ux = ox * Math.Cos(mRotation) + oy * Math.Sin(mRotation)
            uy = mNormal.Unit().Cross(ux)
        End Sub

        ''' <summary>Puts the insertion point where the alignment point and the modes want it.</summary>
        Public Sub AdjustAlignment(alignmentDatabase As Database)
            ' Aligned and fitted texts (TextAlign, TextFit) differ from the host here. BricsCAD
            ' recomputes the height (aligned) or the width factor (fit) so that the text spans
            ' Position to AlignmentPoint. This stub changes neither value for those modes, so the
            ' estimated extents keep the set height and width factor.
            If IsDefaultAlignment Then Return
            Dim ux As V3, uy As V3
            Axes(ux, uy)
            Dim w = TextWidth()
            Dim dx As Double
            Select Case mHMode
                Case TextHorizontalMode.TextCenter, TextHorizontalMode.TextMid : dx = w / 2
                Case TextHorizontalMode.TextRight : dx = w
                Case Else : dx = 0
            End Select
            Dim dy As Double
            Select Case mVMode
                Case TextVerticalMode.TextVerticalMid : dy = mHeight / 2
                Case TextVerticalMode.TextTop : dy = mHeight
                Case TextVerticalMode.TextBottom : dy = -mHeight * 0.3
                Case Else : dy = 0
            End Select
            If mHMode = TextHorizontalMode.TextMid AndAlso mVMode = TextVerticalMode.TextBase Then dy = mHeight / 2
            ' aligned and fitted texts run from Position to AlignmentPoint: Position stays
            If mHMode <> TextHorizontalMode.TextAlign AndAlso mHMode <> TextHorizontalMode.TextFit Then mPos = mAlign - ux * dx - uy * dy
        End Sub

        ''' <summary>A text appended to the drawing is placed by its alignment, as the host does.</summary>
        Friend Overrides Sub OnAddedToDatabase()
            AdjustAlignment(mDb)
        End Sub

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim ux As V3, uy As V3
            Axes(ux, uy)
            Dim ux2 = ux.VecTransformed(transform), uy2 = uy.VecTransformed(transform)
            mPos = mPos.ToTransformed(transform)
            mAlign = mAlign.ToTransformed(transform)
            Dim n2 = ux2.Cross(uy2)
            If n2.Length() > 0 Then mNormal = n2.Unit()
            mHeight *= uy2.Length()
            If uy2.Length() > 0 Then mWidthFactor *= ux2.Length() / uy2.Length()
            Dim q = ToOcs(mNormal, ux2)
            mRotation = NormAngle(Math.Atan2(q.Y, q.X))
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Dim ux As V3, uy As V3
            Axes(ux, uy)
            Dim w = TextWidth()
            Return {mPos, mPos + ux * w, mPos + uy * mHeight, mPos + ux * w + uy * mHeight}
        End Function

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            stretchPoints.Add(If(IsDefaultAlignment, mPos, mAlign).P())
        End Sub
    End Class

    Public Class MText
        Inherits Entity

        Friend mLocation As V3
        Friend mNormal As V3 = V3.ZAxis
        Friend mContents As String = ""
        Friend mHeight As Double
        Friend mWidth As Double
        Friend mRotation As Double
        Friend mStyle As String = "Standard"

        Public Sub New()
        End Sub

        Public Property Location As Point3d
            Get
                Return mLocation.P()
            End Get
            Set(value As Point3d)
                mLocation = V3.Of(value)
            End Set
        End Property

        Public Property Contents As String
            Get
                Return mContents
            End Get
            Set(value As String)
                mContents = If(value, "")
            End Set
        End Property

        ''' <summary>The contents without formatting codes (paragraphs as line breaks).</summary>
        Public ReadOnly Property Text As String
            Get
                Dim s = mContents.Replace("\P", vbCrLf).Replace("\~", " ")
                s = System.Text.RegularExpressions.Regex.Replace(s, "\\[A-Za-z][^;\\{}]*;", "")
                s = s.Replace("{", "").Replace("}", "").Replace("\\", "\")
                Return s
            End Get
        End Property

        Public Property TextHeight As Double
            Get
                Return mHeight
            End Get
            Set(value As Double)
                mHeight = value
            End Set
        End Property

        Public Property Width As Double
            Get
                Return mWidth
            End Get
            Set(value As Double)
                mWidth = value
            End Set
        End Property

        Public Property Rotation As Double
            Get
                Return mRotation
            End Get
            Set(value As Double)
                mRotation = value
            End Set
        End Property

        Public Property TextStyleId As ObjectId
            Get
                Return NamedSymbolId(Function(d) d.TextStyleTableId, mStyle)
            End Get
            Set(value As ObjectId)
                mStyle = SymbolTableRecord.RecordName(Of TextStyleTableRecord)(value, "text style")
            End Set
        End Property

        Private Function Lines() As String()
            Return Text.Split(New String() {vbCrLf}, StringSplitOptions.None)
        End Function

        ''' <summary>Height of all lines (line spacing 5/3 of the text height).</summary>
        Public ReadOnly Property ActualHeight As Double
            Get
                ' Lines come only from paragraph breaks. Width is never used for word wrapping
                ' here, unlike the host MText, which wraps lines that are longer than a nonzero
                ' Width. For example, one long paragraph always counts as one line, so the result
                ' is TextHeight alone.
                Dim n = Lines().Length
                Return mHeight + (n - 1) * mHeight * 5 / 3
            End Get
        End Property

        Public ReadOnly Property ActualWidth As Double
            Get
                ' The width comes from the longest paragraph's character count. Width is not used
                ' as a wrapping limit, so for one long paragraph this can exceed Width, where the
                ' host would report the wrapped width.
                Return Lines().Max(Function(l) l.Length) * mHeight * 0.8
            End Get
        End Property

        Public Overrides Sub TransformBy(transform As Matrix3d)
            Dim ox = OcsX(mNormal), oy = OcsY(mNormal)
            Dim ux = ox * Math.Cos(mRotation) + oy * Math.Sin(mRotation)
            Dim uy = mNormal.Unit().Cross(ux)
            Dim ux2 = ux.VecTransformed(transform), uy2 = uy.VecTransformed(transform)
            mLocation = mLocation.ToTransformed(transform)
            Dim n2 = ux2.Cross(uy2)
            If n2.Length() > 0 Then mNormal = n2.Unit()
            mHeight *= uy2.Length()
            mWidth *= ux2.Length()
            Dim q = ToOcs(mNormal, ux2)
            mRotation = NormAngle(Math.Atan2(q.Y, q.X))
        End Sub

        Friend Overrides Function ExtentPoints() As IEnumerable(Of V3)
            Dim ox = OcsX(mNormal), oy = OcsY(mNormal)
            Dim ux = ox * Math.Cos(mRotation) + oy * Math.Sin(mRotation)
            Dim uy = mNormal.Unit().Cross(ux)
            Dim w = ActualWidth, h = ActualHeight
            ' the stand-in's multi-line texts hang from their location (top left)
            Dim top = mLocation
            Return {top, top + ux * w, top - uy * h, top + ux * w - uy * h}
        End Function

        Public Overrides Sub GetStretchPoints(stretchPoints As Point3dCollection)
            stretchPoints.Add(mLocation.P())
        End Sub
    End Class

    Public Class AttributeDefinition
        Inherits DBText

        Friend mTag As String = ""
        Friend mPrompt As String = ""
        Friend mConstant As Boolean
        Friend mInvisible As Boolean
        Friend mMText As MText

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d, text As String, tag As String, prompt As String, style As ObjectId)
            mPos = V3.Of(position)
            mAlign = mPos
            TextString = text
            mTag = tag
            mPrompt = prompt
            If Not style.IsNull Then TextStyleId = style
        End Sub

        Public Property Tag As String
            Get
                Return mTag
            End Get
            Set(value As String)
                mTag = value
            End Set
        End Property

        Public Property Prompt As String
            Get
                Return mPrompt
            End Get
            Set(value As String)
                mPrompt = value
            End Set
        End Property

        Public Property Constant As Boolean
            Get
                Return mConstant
            End Get
            Set(value As Boolean)
                mConstant = value
            End Set
        End Property

        Public Property Invisible As Boolean
            Get
                Return mInvisible
            End Get
            Set(value As Boolean)
                mInvisible = value
            End Set
        End Property

    End Class

    Public Class AttributeReference
        Inherits DBText

        Friend mTag As String = ""
        Friend mInvisible As Boolean
        Friend mConstant As Boolean
        Friend mMText As MText

        Public Sub New()
        End Sub

        Public Sub New(position As Point3d, text As String, tag As String, style As ObjectId)
            mPos = V3.Of(position)
            mAlign = mPos
            TextString = text
            mTag = tag
            If Not style.IsNull Then TextStyleId = style
        End Sub

        Public Property Tag As String
            Get
                Return mTag
            End Get
            Set(value As String)
                mTag = value
            End Set
        End Property

        Public Property Invisible As Boolean
            Get
                Return mInvisible
            End Get
            Set(value As Boolean)
                mInvisible = value
            End Set
        End Property

        Public ReadOnly Property IsConstant As Boolean
            Get
                Return mConstant
            End Get
        End Property

        Public ReadOnly Property IsMTextAttribute As Boolean
            Get
                Return mMText IsNot Nothing
            End Get
        End Property

        ''' <summary>The multi-line text of a multi-line attribute.</summary>
        Public Property MTextAttribute As MText
            Get
                Return mMText
            End Get
            Set(value As MText)
                mMText = value
                If value IsNot Nothing Then mText = value.Text
            End Set
        End Property

        ''' <summary>Puts the attribute's string (as set by TextString) into its multi-line text.</summary>
        Public Sub UpdateMTextAttribute()
            If mMText IsNot Nothing Then mMText.mContents = mText
        End Sub

        ''' <summary>Takes the definition's text, tag, modes and place, mapped by the block reference's transform.</summary>
        Public Sub SetAttributeFromBlock(attDef As AttributeDefinition, blockTransform As Matrix3d)
            mTag = attDef.mTag
            mText = attDef.mText
            mInvisible = attDef.mInvisible
            mConstant = attDef.mConstant
            mPos = attDef.mPos : mAlign = attDef.mAlign : mNormal = attDef.mNormal
            mHeight = attDef.mHeight : mWidthFactor = attDef.mWidthFactor
            mRotation = attDef.mRotation : mOblique = attDef.mOblique
            mHMode = attDef.mHMode : mVMode = attDef.mVMode : mStyle = attDef.mStyle
            SetPropertiesFrom(attDef)
            mAnnotative = attDef.mAnnotative
            If attDef.mMText IsNot Nothing Then mMText = DirectCast(attDef.mMText.Clone(), MText)
            TransformBy(blockTransform)
        End Sub

        Public Overrides Sub TransformBy(transform As Matrix3d)
            MyBase.TransformBy(transform)
            If mMText IsNot Nothing Then mMText.TransformBy(transform)
        End Sub
    End Class
End Namespace
