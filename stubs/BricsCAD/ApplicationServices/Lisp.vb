' Stand-in for the host's LISP interpreter, as far as the plug-in sends LISP to it: (command ...),
' (setq ...), (handent ...), (ssadd ...), (sssetfirst ...), (entlast), (getpoint) and the other
' get* prompts, (getvar)/(setvar), a few list, string and arithmetic functions, and the plug-in's
' own <LispFunction> functions (called with a ResultBuffer, as the host does).
' Values: Nothing = nil, True = T, String, Double, Integer, ObjectId (ename), SelectionSet,
' List(Of Object) (lists; points are lists of numbers), LispSymbol.
Imports System.Globalization
Imports System.Text
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports Teigha.Runtime

Namespace Bricscad.ApplicationServices

    Public NotInheritable Class LispSymbol
        Public ReadOnly Name As String
        Public Sub New(name As String)
            Me.Name = name.ToUpperInvariant()
        End Sub
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public NotInheritable Class Lisp

        Private Sub New()
        End Sub

        ''' <summary>
        ''' One table serves all documents, so a variable set in one drawing is seen in every other,
        ''' unlike BricsCAD, which keeps a separate LISP namespace for each drawing.
        ''' </summary>
        Private Shared ReadOnly sVariables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>Reads and evaluates every expression of the text; returns the last value.</summary>
        Public Shared Function EvaluateText(doc As Document, text As String) As Object
            Dim pos As Integer = 0
            Dim result As Object = Nothing
            doc.OnLispWillStart(text)
            Try
                Do
                    SkipBlanks(text, pos)
                    If pos >= text.Length Then Exit Do
                    Dim expr As Object = Read(text, pos)
                    result = Eval(doc, expr)
                Loop
            Catch ex As LispError
                doc.Editor.WriteMessage(vbLf & "; error: " & ex.Message & vbLf)
                result = Nothing
            Finally
                doc.OnLispEnded()
            End Try
            Return result
        End Function

        Private Class LispError
            Inherits System.Exception
            Public Sub New(msg As String)
                MyBase.New(msg)
            End Sub
        End Class

        ' ---------------------------------------------------------------- reader

        Private Shared Sub SkipBlanks(t As String, ByRef p As Integer)
            While p < t.Length
                If Char.IsWhiteSpace(t(p)) Then
                    p += 1
                ElseIf t(p) = ";"c Then
                    While p < t.Length AndAlso t(p) <> vbLf
                        p += 1
                    End While
                Else
                    Exit While
                End If
            End While
        End Sub

        Private Shared Function Read(t As String, ByRef p As Integer) As Object
            SkipBlanks(t, p)
            If p >= t.Length Then Throw New LispError("malformed list on input")
            Dim c As Char = t(p)
            If c = "("c Then
                p += 1
                Dim lst As New List(Of Object)
                Do
                    SkipBlanks(t, p)
                    If p >= t.Length Then Throw New LispError("malformed list on input")
                    If t(p) = ")"c Then
                        p += 1
                        Exit Do
                    End If
                    lst.Add(Read(t, p))
                Loop
                Return lst
            ElseIf c = ")"c Then
                p += 1
                Throw New LispError("extra right paren on input")
            ElseIf c = "'"c Then
                p += 1
                Return New List(Of Object) From {New LispSymbol("QUOTE"), Read(t, p)}
            ElseIf c = """"c Then
                Dim sb As New StringBuilder()
                p += 1
                While p < t.Length AndAlso t(p) <> """"c
                    If t(p) = "\"c AndAlso p + 1 < t.Length Then
                        p += 1
                        Select Case t(p)
                            Case "n"c : sb.Append(vbLf)
                            Case "r"c : sb.Append(vbCr)
                            Case "t"c : sb.Append(vbTab)
                            Case "e"c : sb.Append(ChrW(27))
                            ' Any other escape gives only the character after the backslash, so
                            ' AutoLISP's backslash-plus-three-octal-digits character codes are not
                            ' decoded here.
                            Case Else : sb.Append(t(p))
                        End Select
                    Else
                        sb.Append(t(p))
                    End If
                    p += 1
                End While
                ' A string with no closing quote is taken to end at the end of the text, where
                ' AutoLISP reports a malformed string.
                p += 1
                Return sb.ToString()
            Else
                Dim start As Integer = p
                While p < t.Length AndAlso Not Char.IsWhiteSpace(t(p)) AndAlso t(p) <> "("c AndAlso t(p) <> ")"c AndAlso t(p) <> """"c AndAlso t(p) <> "'"c
                    p += 1
                End While
                Dim atom As String = t.Substring(start, p - start)
                Dim i As Integer
                If Integer.TryParse(atom, NumberStyles.AllowLeadingSign, Inv, i) Then Return i
                Dim d As Double
                If Double.TryParse(atom, NumberStyles.Float, Inv, d) Then Return d
                If atom.Equals("nil", StringComparison.OrdinalIgnoreCase) Then Return Nothing
                If atom.Equals("T", StringComparison.OrdinalIgnoreCase) Then Return True
                Return New LispSymbol(atom)
            End If
        End Function

        ' ---------------------------------------------------------------- evaluator

        Private Shared Function Eval(doc As Document, expr As Object) As Object
            Dim sym As LispSymbol = TryCast(expr, LispSymbol)
            If sym IsNot Nothing Then
                If sym.Name = "PAUSE" Then Return CommandLine.Pause
                Dim v As Object = Nothing
                Return If(sVariables.TryGetValue(sym.Name, v), v, Nothing)
            End If
            Dim lst As List(Of Object) = TryCast(expr, List(Of Object))
            If lst Is Nothing Then Return expr
            If lst.Count = 0 Then Return Nothing
            Dim head As LispSymbol = TryCast(lst(0), LispSymbol)
            If head Is Nothing Then Throw New LispError("bad function: " & ToText(lst(0)))
            Dim name As String = head.Name
            ' special forms
            Select Case name
                Case "QUOTE"
                    Return lst(1)
                Case "SETQ"
                    Dim last As Object = Nothing
                    For k As Integer = 1 To lst.Count - 2 Step 2
                        last = Eval(doc, lst(k + 1))
                        sVariables(CType(lst(k), LispSymbol).Name) = last
                    Next
                    Return last
                Case "PROGN"
                    Dim last As Object = Nothing
                    For k As Integer = 1 To lst.Count - 1
                        last = Eval(doc, lst(k))
                    Next
                    Return last
                Case "IF"
                    If Truthy(Eval(doc, lst(1))) Then Return Eval(doc, lst(2))
                    Return If(lst.Count > 3, Eval(doc, lst(3)), Nothing)
                Case "AND"
                    For k As Integer = 1 To lst.Count - 1
                        If Not Truthy(Eval(doc, lst(k))) Then Return Nothing
                    Next
                    Return True
                Case "OR"
                    For k As Integer = 1 To lst.Count - 1
                        If Truthy(Eval(doc, lst(k))) Then Return True
                    Next
                    Return Nothing
            End Select
            Dim args As New List(Of Object)
            For k As Integer = 1 To lst.Count - 1
                args.Add(Eval(doc, lst(k)))
            Next
            Return Apply(doc, name, args)
        End Function

        Private Shared Function Truthy(v As Object) As Boolean
            If v Is Nothing Then Return False
            If TypeOf v Is List(Of Object) AndAlso CType(v, List(Of Object)).Count = 0 Then Return False
            Return True
        End Function

        Private Shared Function Num(v As Object) As Double
            If TypeOf v Is Integer OrElse TypeOf v Is Double OrElse TypeOf v Is Short Then Return Convert.ToDouble(v, Inv)
            Throw New LispError("bad argument type: numberp: " & ToText(v))
        End Function

        Private Shared Function Apply(doc As Document, name As String, a As List(Of Object)) As Object
            Dim ed As Bricscad.EditorInput.Editor = doc.Editor
            Select Case name
                Case "COMMAND", "COMMAND-S", "VL-CMDF"
                    Dim toks As New List(Of Object)
                    For Each v As Object In a
                        toks.Add(ToCommandToken(v))
                    Next
                    CommandLine.Execute(doc, toks)
                    Return Nothing
                Case "HANDENT"
                    Dim h As Long
                    If Not Long.TryParse(CStr(a(0)), NumberStyles.HexNumber, Inv, h) Then Return Nothing
                    Try
                        Dim id As ObjectId = doc.Database.GetObjectId(False, New Handle(h), 0)
                        If id.IsNull OrElse id.IsErased Then Return Nothing
                        Return id
                    Catch
                        Return Nothing
                    End Try
                Case "ENTLAST"
                    Dim ss As Bricscad.EditorInput.PromptSelectionResult = ed.SelectLast()
                    If ss.Status <> Bricscad.EditorInput.PromptStatus.OK Then Return Nothing
                    Return ss.Value(0).ObjectId
                Case "SSADD"
                    Dim ids As New List(Of ObjectId)
                    If a.Count > 1 AndAlso TypeOf a(1) Is Bricscad.EditorInput.SelectionSet Then ids.AddRange(CType(a(1), Bricscad.EditorInput.SelectionSet).GetObjectIds())
                    If a.Count > 0 AndAlso TypeOf a(0) Is ObjectId AndAlso Not ids.Contains(CType(a(0), ObjectId)) Then ids.Add(CType(a(0), ObjectId))
                    Return Bricscad.EditorInput.SelectionSet.FromObjectIds(ids.ToArray())
                Case "SSLENGTH"
                    Dim ss As Bricscad.EditorInput.SelectionSet = TryCast(a(0), Bricscad.EditorInput.SelectionSet)
                    Return If(ss Is Nothing, Nothing, CObj(ss.Count))
                Case "SSNAME"
                    Dim ss As Bricscad.EditorInput.SelectionSet = TryCast(a(0), Bricscad.EditorInput.SelectionSet)
                    Dim i As Integer = CInt(Num(a(1)))
                    If ss Is Nothing OrElse i < 0 OrElse i >= ss.Count Then Return Nothing
                    Return ss(i).ObjectId
                Case "SSSETFIRST"
                    Dim ss As Bricscad.EditorInput.SelectionSet = If(a.Count > 1, TryCast(a(1), Bricscad.EditorInput.SelectionSet), Nothing)
                    ed.SetImpliedSelection(If(ss Is Nothing, New ObjectId() {}, ss.GetObjectIds()))
                    Return New List(Of Object) From {Nothing, ss}
                Case "SSGET"
                    Dim res As Bricscad.EditorInput.PromptSelectionResult
                    If a.Count > 0 AndAlso TypeOf a(0) Is String AndAlso CStr(a(0)).ToUpperInvariant().TrimStart("_"c) = "X" Then
                        res = ed.SelectAll()
                    ElseIf a.Count > 0 AndAlso TypeOf a(0) Is String AndAlso CStr(a(0)).ToUpperInvariant().TrimStart("_"c) = "I" Then
                        res = ed.SelectImplied()
                    Else
                        res = ed.GetSelection()
                    End If
                    Return If(res.Status = Bricscad.EditorInput.PromptStatus.OK, res.Value, Nothing)
                Case "GETPOINT"
                    Dim opts As New Bricscad.EditorInput.PromptPointOptions(If(a.OfType(Of String).FirstOrDefault(), vbLf & "Point: "))
                    Dim bp As List(Of Object) = a.OfType(Of List(Of Object)).FirstOrDefault()
                    If bp IsNot Nothing Then
                        opts.UseBasePoint = True
                        opts.BasePoint = ToPoint(bp)
                    End If
                    opts.AllowNone = True
                    Dim r As Bricscad.EditorInput.PromptPointResult = CommandLine.AskUser(Function() ed.GetPoint(opts))
                    Return If(r.Status = Bricscad.EditorInput.PromptStatus.OK, FromPoint(r.Value), Nothing)
                Case "GETSTRING"
                    Dim r As Bricscad.EditorInput.PromptResult = CommandLine.AskUser(Function() ed.GetString(If(a.OfType(Of String).FirstOrDefault(), "")))
                    Return If(r.Status = Bricscad.EditorInput.PromptStatus.OK, r.StringResult, Nothing)
                ' GETDIST accepts only a typed number here; AutoLISP's getdist also lets the user
                ' pick two points and returns the distance between them.
                Case "GETREAL", "GETDIST"
                    Dim r As Bricscad.EditorInput.PromptDoubleResult = CommandLine.AskUser(Function() ed.GetDouble(If(a.OfType(Of String).FirstOrDefault(), "")))
                    Return If(r.Status = Bricscad.EditorInput.PromptStatus.OK, CObj(r.Value), Nothing)
                Case "GETINT"
                    Dim r As Bricscad.EditorInput.PromptIntegerResult = CommandLine.AskUser(Function() ed.GetInteger(If(a.OfType(Of String).FirstOrDefault(), "")))
                    Return If(r.Status = Bricscad.EditorInput.PromptStatus.OK, CObj(r.Value), Nothing)
                Case "GETVAR"
                    Try
                        Return Application.GetSystemVariable(CStr(a(0)))
                    Catch
                        Return Nothing
                    End Try
                Case "SETVAR"
                    Application.SetSystemVariable(CStr(a(0)), a(1))
                    Return a(1)
                ' All three write a string as it is, like princ; in AutoLISP, prin1 and print
                ' write strings quoted with escapes, and print also adds a newline before and a
                ' space after.
                Case "PRINC", "PRINT", "PRIN1"
                    If a.Count > 0 Then ed.WriteMessage(If(TypeOf a(0) Is String, CStr(a(0)), ToText(a(0))))
                    Return If(a.Count > 0, a(0), "")
                Case "TERPRI"
                    ed.WriteMessage(vbLf)
                    Return Nothing
                Case "STRCAT"
                    Return String.Concat(a.Select(Function(x) CStr(x)))
                ' RTOS ignores its mode and precision arguments, so 1.0 gives "1" here, where
                ' AutoLISP's rtos formats by the current units and precision, for example
                ' "1.0000".
                Case "ITOA", "RTOS"
                    Return Convert.ToString(a(0), Inv)
                Case "ATOI"
                    Return CInt(Val(CStr(a(0))))
                Case "ATOF"
                    Return Val(CStr(a(0)))
                Case "LIST"
                    Return New List(Of Object)(a)
                Case "CAR"
                    Dim l As List(Of Object) = TryCast(a(0), List(Of Object))
                    Return If(l Is Nothing OrElse l.Count = 0, Nothing, l(0))
                Case "CADR"
                    Dim l As List(Of Object) = TryCast(a(0), List(Of Object))
                    Return If(l Is Nothing OrElse l.Count < 2, Nothing, l(1))
                Case "CADDR"
                    Dim l As List(Of Object) = TryCast(a(0), List(Of Object))
                    Return If(l Is Nothing OrElse l.Count < 3, Nothing, l(2))
                Case "CDR"
                    Dim l As List(Of Object) = TryCast(a(0), List(Of Object))
                    Return If(l Is Nothing OrElse l.Count < 2, Nothing, CObj(l.Skip(1).ToList()))
                Case "+"
                    Return NumResult(a.Select(AddressOf Num).Sum(), a)
                Case "*"
                    Dim r As Double = 1
                    For Each v As Object In a
                        r *= Num(v)
                    Next
                    Return NumResult(r, a)
                Case "-"
                    If a.Count = 1 Then Return NumResult(-Num(a(0)), a)
                    Dim r As Double = Num(a(0))
                    For Each v As Object In a.Skip(1)
                        r -= Num(v)
                    Next
                    Return NumResult(r, a)
                Case "/"
                    Dim r As Double = Num(a(0))
                    For Each v As Object In a.Skip(1)
                        ' Division by zero raises no LISP divide-by-zero error here, unlike
                        ' AutoLISP.
                        r /= Num(v)
                    Next
                    If a.All(Function(x) TypeOf x Is Integer) Then Return CInt(Math.Truncate(r))
                    Return r
                Case "="
                    Return If(a.Skip(1).All(Function(x) Object.Equals(Convert.ToString(x, Inv), Convert.ToString(a(0), Inv))), CObj(True), Nothing)
                Case "NOT", "NULL"
                    Return If(Truthy(a(0)), Nothing, CObj(True))
                Case "PI"
                    Return Math.PI
            End Select
            ' the plug-in's <LispFunction> functions, and commands as (c:name)
            Dim cmdName As String = If(name.StartsWith("C:"), name.Substring(2), Nothing)
            If cmdName IsNot Nothing AndAlso CommandLine.FindCommand(cmdName) IsNot Nothing Then
                CommandLine.RunCommand(doc, cmdName)
                Return Nothing
            End If
            Dim m As Reflection.MethodInfo = CommandLine.FindLispFunction(name)
            If m Is Nothing Then Throw New LispError("no function definition: " & name)
            Dim rb As ResultBuffer = Nothing
            If a.Count > 0 Then
                rb = New ResultBuffer()
                For Each v As Object In a
                    AddToBuffer(rb, v)
                Next
            End If
            Dim target As Object = If(m.IsStatic, Nothing, CommandLine.InstanceFor(doc, m.DeclaringType))
            Dim ret As Object
            Try
                ret = m.Invoke(target, New Object() {rb})
            Catch ex As Reflection.TargetInvocationException
                Throw New LispError(ex.InnerException.Message)
            End Try
            Return FromLispReturn(ret)
        End Function

        Private Shared Function NumResult(r As Double, a As List(Of Object)) As Object
            If a.All(Function(x) TypeOf x Is Integer) Then Return CInt(r)
            Return r
        End Function

        Private Shared Sub AddToBuffer(rb As ResultBuffer, v As Object)
            If v Is Nothing Then
                rb.Add(New TypedValue(LispDataType.Nil))
            ElseIf TypeOf v Is Boolean Then
                rb.Add(New TypedValue(LispDataType.T_atom))
            ElseIf TypeOf v Is String Then
                rb.Add(New TypedValue(LispDataType.Text, v))
            ElseIf TypeOf v Is Integer Then
                rb.Add(New TypedValue(LispDataType.Int32, v))
            ElseIf TypeOf v Is Double Then
                rb.Add(New TypedValue(LispDataType.Double, v))
            ElseIf TypeOf v Is ObjectId Then
                rb.Add(New TypedValue(LispDataType.ObjectId, v))
            ElseIf TypeOf v Is Bricscad.EditorInput.SelectionSet Then
                rb.Add(New TypedValue(LispDataType.SelectionSet, v))
            ElseIf TypeOf v Is List(Of Object) Then
                Dim l As List(Of Object) = CType(v, List(Of Object))
                If (l.Count = 2 OrElse l.Count = 3) AndAlso l.All(Function(x) TypeOf x Is Double OrElse TypeOf x Is Integer) Then
                    rb.Add(New TypedValue(LispDataType.Point3d, ToPoint(l)))
                Else
                    rb.Add(New TypedValue(LispDataType.ListBegin))
                    For Each x As Object In l
                        AddToBuffer(rb, x)
                    Next
                    rb.Add(New TypedValue(LispDataType.ListEnd))
                End If
            Else
                rb.Add(New TypedValue(LispDataType.Text, Convert.ToString(v, Inv)))
            End If
        End Sub

        Private Shared Function FromLispReturn(ret As Object) As Object
            If ret Is Nothing Then Return Nothing
            If TypeOf ret Is Boolean Then Return If(CBool(ret), CObj(True), Nothing)
            If TypeOf ret Is Point3d Then Return FromPoint(CType(ret, Point3d))
            Dim rb As ResultBuffer = TryCast(ret, ResultBuffer)
            If rb Is Nothing Then Return ret
            Dim stack As New Stack(Of List(Of Object))
            Dim cur As New List(Of Object)
            For Each tv As TypedValue In rb.AsArray()
                Select Case CInt(tv.TypeCode)
                    Case LispDataType.ListBegin
                        stack.Push(cur)
                        cur = New List(Of Object)
                    ' A dotted pair closes the open list in the same way as ListEnd, so (a . b)
                    ' comes back as the plain list (a b), unlike AutoLISP, which keeps the dotted
                    ' pair.
                    Case LispDataType.ListEnd, LispDataType.DottedPair
                        Dim inner As List(Of Object) = cur
                        cur = stack.Pop()
                        cur.Add(inner)
                    Case LispDataType.Nil
                        cur.Add(Nothing)
                    Case LispDataType.T_atom
                        cur.Add(True)
                    Case LispDataType.Point3d
                        cur.Add(FromPoint(CType(tv.Value, Point3d)))
                    Case Else
                        cur.Add(tv.Value)
                End Select
            Next
            Return If(cur.Count = 1, cur(0), CObj(cur))
        End Function

        Private Shared Function ToCommandToken(v As Object) As Object
            If v Is CommandLine.Pause Then Return v
            If v Is Nothing Then Return ""
            If TypeOf v Is Boolean Then Return "T"
            If TypeOf v Is String Then Return v
            If TypeOf v Is Integer OrElse TypeOf v Is Double Then Return Convert.ToString(v, Inv)
            If TypeOf v Is List(Of Object) Then Return ToPoint(CType(v, List(Of Object)))
            Return v
        End Function

        Friend Shared Function ToPoint(l As List(Of Object)) As Point3d
            Return New Point3d(Num(l(0)), Num(l(1)), If(l.Count > 2, Num(l(2)), 0.0))
        End Function

        Friend Shared Function FromPoint(p As Point3d) As List(Of Object)
            Return New List(Of Object) From {p.X, p.Y, p.Z}
        End Function

        ''' <summary>A LISP value as a prompt answer (points become Point3d).</summary>
        Friend Shared Function ToAnswer(v As Object) As Object
            If v Is CommandLine.Pause Then Return Nothing
            If TypeOf v Is Boolean Then Return "T"
            Dim l As List(Of Object) = TryCast(v, List(Of Object))
            If l IsNot Nothing AndAlso (l.Count = 2 OrElse l.Count = 3) AndAlso l.All(Function(x) TypeOf x Is Double OrElse TypeOf x Is Integer) Then Return ToPoint(l)
            If TypeOf v Is Integer OrElse TypeOf v Is Double Then Return Convert.ToString(v, Inv)
            Return v
        End Function

        ''' <summary>The printed form of a value.</summary>
        Public Shared Function ToText(v As Object) As String
            If v Is Nothing Then Return "nil"
            If TypeOf v Is Boolean Then Return "T"
            If TypeOf v Is String Then Return CStr(v)
            If TypeOf v Is Double Then Return CDbl(v).ToString("0.0#####", Inv)
            If TypeOf v Is Point3d Then
                Dim p As Point3d = CType(v, Point3d)
                Return p.X.ToString(Inv) & "," & p.Y.ToString(Inv) & "," & p.Z.ToString(Inv)
            End If
            If TypeOf v Is ObjectId Then Return "<Entity name: " & CType(v, ObjectId).Handle.ToString() & ">"
            If TypeOf v Is Bricscad.EditorInput.SelectionSet Then Return "<Selection set: " & CType(v, Bricscad.EditorInput.SelectionSet).Count.ToString & ">"
            Dim l As List(Of Object) = TryCast(v, List(Of Object))
            If l IsNot Nothing Then Return "(" & String.Join(" ", l.Select(Function(x) ToText(x))) & ")"
            Return Convert.ToString(v, Inv)
        End Function

    End Class

End Namespace
