' Stand-in for the BricsCAD .NET API (Bricscad.EditorInput): selection sets and selection filters.
' A SelectionFilter is evaluated for real against the entities of the drawing: DXF codes 0 (entity
' type), 2 (block name), 8 (layer), 6 (linetype), 62 (colour number), 67 (paper space), 410 (layout),
' 1001 (XData application) with wildcard patterns, and the -4 groups <AND <OR <XOR <NOT.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Teigha.DatabaseServices

Namespace Bricscad.EditorInput

    Public Enum SelectionMethod
        NonGraphical = 0
        PickPoint = 1
        Window = 2
        Crossing = 3
        Fence = 4
        SubEntity = 5
        Unavailable = -1
    End Enum

    Public Class SelectedObject
        Public Sub New(id As ObjectId, method As SelectionMethod, gsMarker As IntPtr)
            ObjectId = id
            SelectionMethod = method
            Me.GsMarker = gsMarker
        End Sub
        Public ReadOnly Property ObjectId As ObjectId
        Public ReadOnly Property SelectionMethod As SelectionMethod
        Public ReadOnly Property GsMarker As IntPtr
    End Class

    Public Class SelectionSet
        Implements IEnumerable

        Private ReadOnly pItems As New List(Of SelectedObject)

        Friend Sub New(ids As IEnumerable(Of ObjectId), method As SelectionMethod)
            For Each id As ObjectId In ids
                pItems.Add(New SelectedObject(id, method, IntPtr.Zero))
            Next
        End Sub

        Public Shared Function FromObjectIds(ids As ObjectId()) As SelectionSet
            Return New SelectionSet(ids, SelectionMethod.NonGraphical)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return pItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As SelectedObject
            Get
                Return pItems(index)
            End Get
        End Property

        Public Function GetObjectIds() As ObjectId()
            Return pItems.Select(Function(o) o.ObjectId).ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pItems.GetEnumerator()
        End Function

        Public Sub CopyTo(array As SelectedObject(), index As Integer)
            pItems.CopyTo(array, index)
        End Sub
    End Class

    Public Class SelectionFilter
        Private ReadOnly pValues As TypedValue()
        Public Sub New(value As TypedValue())
            pValues = If(value, New TypedValue() {})
        End Sub

        ''' <summary>True when the entity passes the filter (every item, with the logical groups).</summary>
        Friend Function Matches(tr As Transaction, ent As Entity) As Boolean
            Dim pos As Integer = 0
            Dim items As New List(Of Boolean)
            While pos < pValues.Length
                items.Add(EvalItem(tr, ent, pos))
            End While
            Return items.All(Function(b) b)
        End Function

        Private Function EvalItem(tr As Transaction, ent As Entity, ByRef pos As Integer) As Boolean
            Dim tv As TypedValue = pValues(pos)
            pos += 1
            If CInt(tv.TypeCode) = -4 Then
                Dim op As String = CStr(tv.Value).Trim().ToUpperInvariant()
                If op.StartsWith("<") Then
                    Dim group As String = op.Substring(1)
                    Dim results As New List(Of Boolean)
                    While pos < pValues.Length AndAlso Not (CInt(pValues(pos).TypeCode) = -4 AndAlso CStr(pValues(pos).Value).Trim().ToUpperInvariant() = group & ">")
                        results.Add(EvalItem(tr, ent, pos))
                    End While
                    pos += 1
                    Select Case group
                        Case "AND" : Return results.All(Function(b) b)
                        Case "OR" : Return results.Any(Function(b) b)
                        Case "XOR" : Return results.Where(Function(b) b).Count() = 1
                        Case "NOT" : Return Not results.All(Function(b) b)
                    End Select
                    Throw New ArgumentException("Bad selection filter group " & op)
                End If
                ' relational operator applying to the next item
                Dim nextTv As TypedValue = pValues(pos)
                pos += 1
                Return Compare(op, EntityValue(tr, ent, CInt(nextTv.TypeCode)), nextTv.Value)
            End If
            Return Test(tr, ent, CInt(tv.TypeCode), tv.Value)
        End Function

        Private Shared Function Compare(op As String, actual As Object, wanted As Object) As Boolean
            If op = "*" Then Return True
            If actual Is Nothing Then Return False
            ' A point operand, which the host compares with one operator per coordinate (such as
            ' "<,>,*"), cannot convert to Double here, so such an item throws instead of matching.
            Dim a As Double = Convert.ToDouble(actual), w As Double = Convert.ToDouble(wanted)
            Select Case op
                Case "=" : Return a = w
                Case "!=", "/=", "<>" : Return a <> w
                Case "<" : Return a < w
                Case "<=" : Return a <= w
                Case ">" : Return a > w
                Case ">=" : Return a >= w
            End Select
            ' The bitwise operators "&" and "&=", and any other operator not listed, give False
            ' here, whereas the host evaluates the bitwise tests on integer values.
            Return False
        End Function

        Private Shared Function Test(tr As Transaction, ent As Entity, code As Integer, wanted As Object) As Boolean
            If code = 1001 Then
                Dim xd As ResultBuffer = ent.XData
                If xd Is Nothing Then Return False
                For Each x As TypedValue In xd.AsArray()
                    If CInt(x.TypeCode) = 1001 AndAlso WildcardMatch(CStr(x.Value), CStr(wanted)) Then Return True
                Next
                Return False
            End If
            Dim actual As Object = EntityValue(tr, ent, code)
            If actual Is Nothing Then Return False
            If TypeOf wanted Is String Then Return WildcardMatch(CStr(actual), CStr(wanted))
            Return Convert.ToDouble(actual) = Convert.ToDouble(wanted)
        End Function

        Private Shared Function EntityValue(tr As Transaction, ent As Entity, code As Integer) As Object
            Select Case code
                Case 0 : Return ent.ObjectId.ObjectClass.DxfName
                Case 2
                    Dim br As BlockReference = TryCast(ent, BlockReference)
                    Return If(br Is Nothing, Nothing, br.Name)
                Case 8 : Return ent.Layer
                Case 6 : Return ent.Linetype
                Case 62 : Return ent.ColorIndex
                Case 67 : Return If(LayoutName(tr, ent).Equals("Model", StringComparison.OrdinalIgnoreCase), 0, 1)
                Case 410 : Return LayoutName(tr, ent)
            End Select
            ' Any other DXF code yields Nothing, so a plain or relational item with that code
            ' fails the filter here, whereas the host also tests the entity's other group codes.
            Return Nothing
        End Function

        Private Shared Function LayoutName(tr As Transaction, ent As Entity) As String
            Dim btr As BlockTableRecord = CType(tr.GetObject(ent.BlockId, OpenMode.ForRead), BlockTableRecord)
            If btr.Name.Equals(BlockTableRecord.ModelSpace, StringComparison.OrdinalIgnoreCase) Then Return "Model"
            If btr.IsLayout Then Return CType(tr.GetObject(btr.LayoutId, OpenMode.ForRead), Layout).LayoutName
            Return btr.Name
        End Function

        Private Shared ReadOnly sPatternCache As New Dictionary(Of String, Regex)

        ''' <summary>
        ''' The host's wildcard match, case-insensitive: patterns separated by ",", each with * ? # @ .
        ''' [set] [~set] ` (escape); a pattern starting with ~ matches what it does not match.
        ''' </summary>
        Public Shared Function WildcardMatch(text As String, pattern As String) As Boolean
            If text Is Nothing Then text = ""
            For Each p As String In SplitPatterns(pattern)
                Dim negate As Boolean = p.StartsWith("~") AndAlso p.Length > 1
                Dim body As String = If(negate, p.Substring(1), p)
                Dim rx As Regex = Nothing
                If Not sPatternCache.TryGetValue(body, rx) Then
                    rx = New Regex("^" & ToRegex(body) & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                    sPatternCache(body) = rx
                End If
                If rx.IsMatch(text) Xor negate Then Return True
            Next
            Return False
        End Function

        Private Shared Function SplitPatterns(pattern As String) As List(Of String)
            Dim parts As New List(Of String)
            Dim cur As New StringBuilder()
            Dim i As Integer = 0
            While i < pattern.Length
                Dim c As Char = pattern(i)
                If c = "`"c AndAlso i + 1 < pattern.Length Then
                    cur.Append(c).Append(pattern(i + 1))
                    i += 2
                    Continue While
                End If
                If c = ","c Then
                    parts.Add(cur.ToString())
                    cur.Clear()
                Else
                    cur.Append(c)
                End If
                i += 1
            End While
            parts.Add(cur.ToString())
            Return parts
        End Function

        Private Shared Function ToRegex(p As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            While i < p.Length
                Dim c As Char = p(i)
                Select Case c
                    Case "`"c
                        i += 1
                        If i < p.Length Then sb.Append(Regex.Escape(p(i).ToString()))
                    Case "*"c : sb.Append(".*")
                    Case "?"c : sb.Append(".")
                    Case "#"c : sb.Append("[0-9]")
                    Case "@"c : sb.Append("[A-Za-z]")
                    Case "."c : sb.Append("[^A-Za-z0-9]")
                    Case "["c
                        Dim j As Integer = p.IndexOf("]"c, i + 1)
                        If j < 0 Then
                            sb.Append("\[")
                        Else
                            Dim setText As String = p.Substring(i + 1, j - i - 1)
                            Dim neg As Boolean = setText.StartsWith("~")
                            If neg Then setText = setText.Substring(1)
                            sb.Append(If(neg, "[^", "["))
                            For Each sc As Char In setText
                                sb.Append(If(sc = "-"c, "-", Regex.Escape(sc.ToString()).Replace("]", "\]")))
                            Next
                            sb.Append("]")
                            i = j
                        End If
                    Case Else
                        sb.Append(Regex.Escape(c.ToString()))
                End Select
                i += 1
            End While
            Return sb.ToString()
        End Function
    End Class

End Namespace
