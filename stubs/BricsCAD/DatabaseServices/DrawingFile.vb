' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): reading and writing drawing files.
' The stand-in keeps drawings (.dwg, .dxf, .dwt alike) in a plain text form of its own, not DWG or
' DXF. A file starts with the line "BRICSCAD-STANDIN-DRAWING 1" and a comment, then:
'   HEADER ... END        header variables, one "name = value" a line
'   SCALES ... END        annotation scales: "name" paperUnits drawingUnits
'   OBJECT <handle> <DXF name> <class> ... END   one object: its fields, one "name = value" a line
' Values: "text" (with \" \\ \n \r \t escapes), numbers (invariant), True/False, enumeration
' names, #<hex handle> for object ids (#0: none), (x y z) for points, color(BYLAYER|BYBLOCK|index|r,g,b),
' tv(code value) for typed values, [v v ...] for lists, {"key": v ...} for keyed lists,
' <field=v ...> for a structure, @Class<field=v ...> for an object kept inside another, ~ for nothing.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Teigha.Colors
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Friend Module DrawingFile
        Public Const Signature As String = "BRICSCAD-STANDIN-DRAWING 1"
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>
        ''' Only these header fields are written and read back, so any other header setting of the
        ''' Database is lost on a round trip, unlike a DWG or DXF file, which keeps the drawing's
        ''' full header.
        ''' </summary>
        Private ReadOnly HeaderFields As String() = {
            "hBlockTable", "hLayerTable", "hLinetypeTable", "hTextStyleTable", "hDimStyleTable", "hRegAppTable", "hNamedObjects",
            "hClayer", "hCeltype", "hTextstyle", "hDimstyle", "hCecolor", "hCannoscale", "hInsunits", "hInsbase", "hUcsorg",
            "hUcsxdir", "hUcsydir", "hAngbase", "hCeltscale", "hCelweight", "hDimscale", "hLtscale", "hTextsize", "hPdmode", "hPdsize",
            "mCurrentLayout"}

        '--- writing ---------------------------------------------------------------------------------

        Public Sub Write(db As Database, fileName As String)
            Dim sb As New StringBuilder
            sb.AppendLine(Signature)
            sb.AppendLine("; drawing of the BricsCAD API stand-in (its own text form, see stubs/BricsCAD/DatabaseServices/DrawingFile.vb)")
            sb.AppendLine("HEADER")
            For Each n In HeaderFields
                Dim f = GetType(Database).GetField(n, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                sb.Append("  ").Append(n).Append(" = ").AppendLine(Format(f.GetValue(db), f.FieldType))
            Next
            sb.AppendLine("END")
            sb.AppendLine("SCALES")
            For Each s In db.mScales
                sb.Append("  ").Append(Quote(s.mName)).Append(" "c).Append(s.mPaperUnits.ToString("R", Inv)).Append(" "c).AppendLine(s.mDrawingUnits.ToString("R", Inv))
            Next
            sb.AppendLine("END")
            ' erased objects (and what they own) are not kept in the file, nor references to them
            For Each o In db.AllObjects().Where(Function(x) Kept(x)).OrderBy(Function(x) x.mHandle)
                sb.Append("OBJECT ").Append(o.mHandle.ToString("X")).Append(" "c).Append(DxfNames.Of(o.GetType())).Append(" "c).AppendLine(o.GetType().FullName)
                For Each f In DBObject.StateFields(o.GetType())
                    sb.Append("  ").Append(f.Name).Append(" = ").AppendLine(Format(f.GetValue(o), f.FieldType))
                Next
                sb.AppendLine("END")
            Next
            Dim dir = Path.GetDirectoryName(Path.GetFullPath(fileName))
            If Not Directory.Exists(dir) Then Throw New Teigha.Runtime.Exception(ErrorStatus.FileAccessErr, "folder not found: " & dir)
            File.WriteAllText(fileName, sb.ToString(), New UTF8Encoding(False))
        End Sub

        ''' <summary>Neither the object nor an owner of it is erased.</summary>
        Private Function Kept(o As DBObject) As Boolean
            Do While o IsNot Nothing
                If o.mErased Then Return False
                o = o.mOwnerId.Target
            Loop
            Return True
        End Function

        Private Function Quote(s As String) As String
            Dim sb As New StringBuilder("""")
            For Each c In s
                Select Case c
                    Case """"c : sb.Append("\""")
                    Case "\"c : sb.Append("\\")
                    Case vbLf(0) : sb.Append("\n")
                    Case vbCr(0) : sb.Append("\r")
                    Case vbTab(0) : sb.Append("\t")
                    Case Else : sb.Append(c)
                End Select
            Next
            Return sb.Append(""""c).ToString()
        End Function

        Private Function Format(v As Object, declared As Type) As String
            If v Is Nothing Then Return "~"
            Dim t = v.GetType()
            If TypeOf v Is String Then Return Quote(DirectCast(v, String))
            If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", Inv)
            If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), "True", "False")
            If t.IsEnum Then Return v.ToString().Replace(", ", "|")
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Long OrElse TypeOf v Is Byte Then Return Convert.ToString(v, Inv)
            If TypeOf v Is ObjectId Then Return "#" & If(Kept(DirectCast(v, ObjectId).Target), DirectCast(v, ObjectId).HandleValue, 0).ToString("X")
            If TypeOf v Is Handle Then Return "h" & DirectCast(v, Handle).Value.ToString("X")
            If TypeOf v Is V3 Then
                Dim p = DirectCast(v, V3)
                Return "(" & p.X.ToString("R", Inv) & " " & p.Y.ToString("R", Inv) & " " & p.Z.ToString("R", Inv) & ")"
            End If
            If TypeOf v Is Teigha.Geometry.Point3d Then
                Dim p = DirectCast(v, Teigha.Geometry.Point3d)
                Return "p(" & p.X.ToString("R", Inv) & " " & p.Y.ToString("R", Inv) & " " & p.Z.ToString("R", Inv) & ")"
            End If
            If TypeOf v Is Color Then
                Dim c = DirectCast(v, Color)
                Select Case c.ColorMethod
                    Case ColorMethod.ByLayer : Return "color(BYLAYER)"
                    Case ColorMethod.ByBlock : Return "color(BYBLOCK)"
                    Case ColorMethod.ByColor : Return "color(" & c.ColorValue.R & "," & c.ColorValue.G & "," & c.ColorValue.B & ")"
                    Case Else : Return "color(" & c.ColorIndex & ")"
                End Select
            End If
            If TypeOf v Is TypedValue Then
                Dim tv = DirectCast(v, TypedValue)
                Dim val = tv.Value
                Dim txt As String
                If TypeOf val Is Short Then
                    txt = "S" & CShort(val).ToString(Inv)
                ElseIf TypeOf val Is Integer Then
                    txt = "I" & CInt(val).ToString(Inv)
                ElseIf TypeOf val Is Long Then
                    txt = "L" & CLng(val).ToString(Inv)
                ElseIf TypeOf val Is Double Then
                    txt = "D" & CDbl(val).ToString("R", Inv)
                Else
                    txt = Format(val, GetType(Object))
                End If
                Return "tv(" & tv.TypeCode & " " & txt & ")"
            End If
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(List(Of )) Then
                Dim et = t.GetGenericArguments()(0)
                Dim parts As New List(Of String)
                For Each item In DirectCast(v, IList)
                    If TypeOf item Is ObjectId AndAlso Not Kept(DirectCast(item, ObjectId).Target) Then Continue For
                    parts.Add(Format(item, et))
                Next
                Return "[" & String.Join(" ", parts) & "]"
            End If
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(Dictionary(Of ,)) Then
                Dim vt = t.GetGenericArguments()(1)
                Dim parts As New List(Of String)
                For Each kv As Object In DirectCast(v, IEnumerable)
                    Dim k = kv.GetType().GetProperty("Key").GetValue(kv)
                    Dim val = kv.GetType().GetProperty("Value").GetValue(kv)
                    If TypeOf val Is ObjectId AndAlso Not Kept(DirectCast(val, ObjectId).Target) Then Continue For
                    parts.Add(Quote(CStr(k)) & ": " & Format(val, vt))
                Next
                Return "{" & String.Join(" ", parts) & "}"
            End If
            If TypeOf v Is DBObject Then
                Dim parts As New List(Of String)
                For Each f In DBObject.StateFields(t)
                    parts.Add(f.Name & "=" & Format(f.GetValue(v), f.FieldType))
                Next
                Return "@" & t.FullName & "<" & String.Join(" ", parts) & ">"
            End If
            ' a structure or a plain class of the stand-in: its fields
            Dim fs As New List(Of String)
            For Each f In PlainFields(t)
                fs.Add(f.Name & "=" & Format(f.GetValue(v), f.FieldType))
            Next
            Return "<" & String.Join(" ", fs) & ">"
        End Function

        Private Function PlainFields(t As Type) As FieldInfo()
            Return t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        End Function

        '--- reading ---------------------------------------------------------------------------------

        ''' <summary>
        ''' The host's file system (Windows) ignores the case of folder and file names: the existing file
        ''' whose path equals fileName in any case ("\" read as "/"), else fileName as given.
        ''' </summary>
        Public Function ResolveCase(fileName As String) As String
            If String.IsNullOrEmpty(fileName) OrElse File.Exists(fileName) Then Return fileName
            Dim cur As String = Nothing
            For Each part In Path.GetFullPath(fileName.Replace("\"c, "/"c)).Split("/"c)
                If cur Is Nothing Then cur = part & "/" : Continue For
                If part.Length = 0 Then Continue For
                If Not Directory.Exists(cur) Then Return fileName
                Dim nxt = Path.Combine(cur, part)
                If Not File.Exists(nxt) AndAlso Not Directory.Exists(nxt) Then
                    nxt = Directory.EnumerateFileSystemEntries(cur).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase))
                    If nxt Is Nothing Then Return fileName
                End If
                cur = nxt
            Next
            Return If(File.Exists(cur), cur, fileName)
        End Function

        Public Sub Read(db As Database, fileName As String)
            fileName = ResolveCase(fileName)
            If Not File.Exists(fileName) Then Throw New Teigha.Runtime.Exception(ErrorStatus.FileNotFound, "file not found: " & fileName)
            Dim lines = File.ReadAllLines(fileName, Encoding.UTF8)
            ' A genuine DWG or DXF file fails here with InvalidDwgVersion, whatever its extension,
            ' because this stub reads only its own text form, while the BricsCAD API reads real
            ' drawing files.
            If lines.Length = 0 OrElse lines(0).Trim() <> Signature Then
                Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidDwgVersion, "not a drawing of the stand-in's text form: " & fileName)
            End If
            db.ClearForRead()
            Dim i = 1
            Dim asm = GetType(DBObject).Assembly
            Do While i < lines.Length
                Dim line = lines(i).Trim()
                i += 1
                If line.Length = 0 OrElse line.StartsWith(";") Then Continue Do
                If line = "HEADER" Then
                    Do While lines(i).Trim() <> "END"
                        Dim nv = SplitField(lines(i))
                        Dim f = GetType(Database).GetField(nv.Key, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                        ' A header name that Database doesn't have is skipped without error, but
                        ' an unknown object field below throws BadDxfSequence.
                        If f IsNot Nothing Then f.SetValue(db, Parse(New Reader(nv.Value, db), f.FieldType))
                        i += 1
                    Loop
                    i += 1
                ElseIf line = "SCALES" Then
                    db.mScales.Clear()
                    Do While lines(i).Trim() <> "END"
                        Dim r = New Reader(lines(i).Trim(), db)
                        Dim name = CStr(Parse(r, GetType(String)))
                        Dim pu = CDbl(Parse(r, GetType(Double)))
                        Dim du = CDbl(Parse(r, GetType(Double)))
                        db.mScales.Add(New AnnotationScale(name, pu, du))
                        i += 1
                    Loop
                    i += 1
                ElseIf line.StartsWith("OBJECT ") Then
                    Dim parts = line.Split(" "c)
                    Dim handle = Long.Parse(parts(1), NumberStyles.HexNumber, Inv)
                    Dim t = asm.GetType(parts(3), True)
                    Dim o = DirectCast(Activator.CreateInstance(t, True), DBObject)
                    Do While lines(i).Trim() <> "END"
                        Dim nv = SplitField(lines(i))
                        Dim f = DBObject.StateFields(t).FirstOrDefault(Function(x) x.Name = nv.Key)
                        If f Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.BadDxfSequence, "unknown field " & nv.Key & " in line " & (i + 1))
                        f.SetValue(o, Parse(New Reader(nv.Value, db), f.FieldType))
                        i += 1
                    Loop
                    i += 1
                    db.AddWithHandle(o, handle, o.mOwnerId)
                Else
                    Throw New Teigha.Runtime.Exception(ErrorStatus.BadDxfSequence, "unexpected line " & i & ": " & line)
                End If
            Loop
            db.mFileName = Path.GetFullPath(fileName)
        End Sub

        Private Function SplitField(line As String) As KeyValuePair(Of String, String)
            Dim k = line.IndexOf(" = ", StringComparison.Ordinal)
            Return New KeyValuePair(Of String, String)(line.Substring(0, k).Trim(), line.Substring(k + 3).Trim())
        End Function

        ''' <summary>Reads values from the text of one field.</summary>
        Private Class Reader
            Public ReadOnly S As String
            Public Pos As Integer
            Public ReadOnly Db As Database

            Public Sub New(s As String, db As Database)
                Me.S = s
                Me.Db = db
            End Sub

            Public Sub Skip()
                Do While Pos < S.Length AndAlso (S(Pos) = " "c OrElse S(Pos) = ":"c)
                    Pos += 1
                Loop
            End Sub

            Public Function Peek() As Char
                Skip()
                Return If(Pos < S.Length, S(Pos), ChrW(0))
            End Function

            Public Sub Expect(c As Char)
                Skip()
                If Pos >= S.Length OrElse S(Pos) <> c Then Throw New Teigha.Runtime.Exception(ErrorStatus.BadDxfSequence, "expected '" & c & "' at " & Pos & " in: " & S)
                Pos += 1
            End Sub

            ''' <summary>A bare word: up to a space or a bracket.</summary>
            Public Function Word() As String
                Skip()
                Dim st = Pos
                Do While Pos < S.Length AndAlso " ()[]{}<>=:".IndexOf(S(Pos)) < 0
                    Pos += 1
                Loop
                Return S.Substring(st, Pos - st)
            End Function

            Public Function Str() As String
                Expect(""""c)
                Dim sb As New StringBuilder
                Do
                    Dim c = S(Pos) : Pos += 1
                    If c = """"c Then Exit Do
                    If c = "\"c Then
                        Dim e = S(Pos) : Pos += 1
                        Select Case e
                            Case "n"c : sb.Append(vbLf)
                            Case "r"c : sb.Append(vbCr)
                            Case "t"c : sb.Append(vbTab)
                            Case Else : sb.Append(e)
                        End Select
                    Else
                        sb.Append(c)
                    End If
                Loop
                Return sb.ToString()
            End Function
        End Class

        Private Function Parse(r As Reader, t As Type) As Object
            Dim c = r.Peek()
            If c = "~"c Then r.Pos += 1 : Return Nothing
            If t Is GetType(String) Then Return r.Str()
            If t Is GetType(Double) Then Return Double.Parse(r.Word(), Inv)
            If t Is GetType(Integer) Then Return Integer.Parse(r.Word(), Inv)
            If t Is GetType(Short) Then Return Short.Parse(r.Word(), Inv)
            If t Is GetType(Long) Then Return Long.Parse(r.Word(), Inv)
            If t Is GetType(Byte) Then Return Byte.Parse(r.Word(), Inv)
            If t Is GetType(Boolean) Then Return Boolean.Parse(r.Word())
            If t.IsEnum Then Return [Enum].Parse(t, r.Word().Replace("|", ", "))
            If t Is GetType(ObjectId) Then
                r.Expect("#"c)
                Dim h = Long.Parse(r.Word(), NumberStyles.HexNumber, Inv)
                Return If(h = 0, ObjectId.Null, New ObjectId(r.Db, h))
            End If
            If t Is GetType(V3) Then
                r.Expect("("c)
                Dim p = New V3(Double.Parse(r.Word(), Inv), Double.Parse(r.Word(), Inv), Double.Parse(r.Word(), Inv))
                r.Expect(")"c)
                Return p
            End If
            If t Is GetType(Color) Then
                Dim w = r.Word()
                r.Expect("("c)
                Dim v = r.Word()
                r.Expect(")"c)
                If v = "BYLAYER" Then Return Color.FromColorIndex(ColorMethod.ByLayer, 256)
                If v = "BYBLOCK" Then Return Color.FromColorIndex(ColorMethod.ByBlock, 0)
                If v.Contains(",") Then
                    Dim rgb = v.Split(","c)
                    Return Color.FromRgb(Byte.Parse(rgb(0)), Byte.Parse(rgb(1)), Byte.Parse(rgb(2)))
                End If
                Return Color.FromColorIndex(ColorMethod.ByAci, Short.Parse(v, Inv))
            End If
            If t Is GetType(TypedValue) Then
                r.Word()
                r.Expect("("c)
                Dim code = Short.Parse(r.Word(), Inv)
                Dim v = ParseAny(r)
                r.Expect(")"c)
                Return New TypedValue(code, v)
            End If
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(List(Of )) Then
                Dim et = t.GetGenericArguments()(0)
                Dim l = DirectCast(Activator.CreateInstance(t), IList)
                r.Expect("["c)
                Do While r.Peek() <> "]"c
                    l.Add(Parse(r, et))
                Loop
                r.Expect("]"c)
                Return l
            End If
            If t.IsGenericType AndAlso t.GetGenericTypeDefinition() Is GetType(Dictionary(Of ,)) Then
                Dim vt = t.GetGenericArguments()(1)
                Dim d = DirectCast(Activator.CreateInstance(t, StringComparer.OrdinalIgnoreCase), IDictionary)
                r.Expect("{"c)
                Do While r.Peek() <> "}"c
                    Dim k = r.Str()
                    d(k) = Parse(r, vt)
                Loop
                r.Expect("}"c)
                Return d
            End If
            If c = "@"c Then
                r.Pos += 1
                Dim ot = GetType(DBObject).Assembly.GetType(r.Word(), True)
                Dim o = Activator.CreateInstance(ot, True)
                ParseFields(r, o, DBObject.StateFields(ot))
                Return o
            End If
            If t.IsValueType Then
                ' kept as ValueType: Visual Basic would copy a boxed structure held as Object
                Dim box As ValueType = DirectCast(Activator.CreateInstance(t), ValueType)
                r.Expect("<"c)
                Do While r.Peek() <> ">"c
                    Dim name = r.Word()
                    r.Expect("="c)
                    Dim f = PlainFields(t).First(Function(x) x.Name = name)
                    f.SetValue(box, Parse(r, f.FieldType))
                Loop
                r.Expect(">"c)
                Return box
            End If
            Dim obj = Activator.CreateInstance(t, True)
            ParseFields(r, obj, PlainFields(t))
            Return obj
        End Function

        Private Sub ParseFields(r As Reader, target As Object, fields As FieldInfo())
            r.Expect("<"c)
            Do While r.Peek() <> ">"c
                Dim name = r.Word()
                r.Expect("="c)
                Dim f = fields.First(Function(x) x.Name = name)
                f.SetValue(target, Parse(r, f.FieldType))
            Loop
            r.Expect(">"c)
        End Sub

        ''' <summary>A value whose type the text tells (inside typed values).</summary>
        Private Function ParseAny(r As Reader) As Object
            Dim c = r.Peek()
            If c = "~"c Then r.Pos += 1 : Return Nothing
            If c = """"c Then Return r.Str()
            If c = "#"c Then Return Parse(r, GetType(ObjectId))
            If c = "h"c Then
                r.Pos += 1
                Return New Handle(Long.Parse(r.Word(), NumberStyles.HexNumber, Inv))
            End If
            If c = "p"c Then
                r.Pos += 1
                Dim p = DirectCast(Parse(r, GetType(V3)), V3)
                Return p.P()
            End If
            Dim w = r.Word()
            If w = "True" OrElse w = "False" Then Return Boolean.Parse(w)
            Select Case w(0)
                Case "S"c : Return Short.Parse(w.Substring(1), Inv)
                Case "I"c : Return Integer.Parse(w.Substring(1), Inv)
                Case "L"c : Return Long.Parse(w.Substring(1), Inv)
                Case "D"c : Return Double.Parse(w.Substring(1), Inv)
            End Select
            Throw New Teigha.Runtime.Exception(ErrorStatus.BadDxfSequence, "unknown value: " & w)
        End Function
    End Module
End Namespace
