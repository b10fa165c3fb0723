' Stand-in for the BricsCAD command line (no API of its own in the host; used by the stand-in's
' Document.SendStringToExecute, the automation SendCommand/PostCommand/RunCommand, the LISP
' (command ...) function, the editor's prompts and the host program).
'
' Input model: text sent to the command line is split into tokens (blank, CR and LF end a token;
' quoted strings and parenthesised LISP expressions stay whole). The first token of a run is a
' command name; the tokens after it answer that command's prompts. Each synchronous run pushes an
' input frame; a prompt reads from the innermost frame that still has tokens, then from
' Editor.Answers, then from Editor.InputSource (the host's standard input, one whole line per
' answer; a LISP get-function reads only these two); when all are empty the prompt is cancelled. Text posted while a command runs (SendStringToExecute, PostCommand,
' RunCommand) waits and runs after the outermost command has ended, all posted text as one stream.
' Commands are looked up in the <CommandMethod> methods of the loaded assemblies, then in the
' built-in commands (Builtins.vb); "(...)" tokens are LISP expressions (Lisp.vb).
Imports System.Reflection
Imports System.Text
Imports Teigha.Runtime

Namespace Bricscad.ApplicationServices

    Public NotInheritable Class CommandLine

        Private Sub New()
        End Sub

        ''' <summary>Marks an answer that must come from the user, not from the sent text (LISP "pause").</summary>
        Public Shared ReadOnly Pause As New Object()

        Private Class Frame
            Public ReadOnly Tokens As New LinkedList(Of Object)
        End Class

        Private Shared ReadOnly sFrames As New List(Of Frame)
        Private Shared ReadOnly sDeferred As New List(Of String)
        Friend Shared sTransparentDepth As Integer = 0
        Private Shared sLastCommand As String = ""

        ' ---------------------------------------------------------------- tokens

        ''' <summary>Splits command-line text into tokens; an empty token is an Enter.</summary>
        Public Shared Function Tokenize(text As String) As List(Of Object)
            Dim result As New List(Of Object)
            If text Is Nothing Then Return result
            Dim cur As New StringBuilder()
            Dim hasToken As Boolean = False
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If c = "("c AndAlso cur.Length = 0 Then
                    ' a LISP expression up to its balanced closing parenthesis
                    Dim depth As Integer = 0
                    Dim inStr As Boolean = False
                    Dim j As Integer = i
                    While j < text.Length
                        Dim cj As Char = text(j)
                        If inStr Then
                            If cj = "\"c Then
                                j += 1
                            ElseIf cj = """"c Then
                                inStr = False
                            End If
                        ElseIf cj = """"c Then
                            inStr = True
                        ElseIf cj = "("c Then
                            depth += 1
                        ElseIf cj = ")"c Then
                            depth -= 1
                            If depth = 0 Then Exit While
                        End If
                        j += 1
                    End While
                    cur.Append(text, i, Math.Min(j + 1, text.Length) - i)
                    hasToken = True
                    i = j + 1
                    Continue While
                End If
                If c = """"c Then
                    Dim j As Integer = text.IndexOf(""""c, i + 1)
                    If j < 0 Then j = text.Length
                    cur.Append(text, i + 1, j - i - 1)
                    hasToken = True
                    i = j + 1
                    Continue While
                End If
                If c = " "c OrElse c = vbCr OrElse c = vbLf OrElse c = vbTab Then
                    result.Add(cur.ToString())
                    cur.Clear()
                    hasToken = False
                    If c = vbCr AndAlso i + 1 < text.Length AndAlso text(i + 1) = vbLf Then i += 1
                    i += 1
                    Continue While
                End If
                cur.Append(c)
                hasToken = True
                i += 1
            End While
            If hasToken Then result.Add(cur.ToString())
            Return result
        End Function

        ' ---------------------------------------------------------------- input

        ''' <summary>
        ''' The next answer for a prompt: a String (typed text, "" = Enter), or a value (Point3d,
        ''' ObjectId, SelectionSet, number) that a test or a LISP expression supplied; Nothing = Cancel.
        ''' LISP expressions are evaluated; a "'name" token runs that transparent command first.
        ''' </summary>
        Friend Shared Function NextInput(doc As Document, Optional forEcho As Action(Of String) = Nothing) As Object
            Do
                Dim item As Object = RawNextInput()
                If item Is Nothing Then Return Nothing
                Dim s As String = TryCast(item, String)
                If s IsNot Nothing Then
                    If forEcho IsNot Nothing Then forEcho(s)
                    If s.StartsWith("(") Then
                        Dim v As Object = Lisp.EvaluateText(doc, s)
                        Return If(v Is Nothing, "", Lisp.ToAnswer(v))
                    End If
                    If s.StartsWith("'") AndAlso s.Length > 1 Then
                        sTransparentDepth += 1
                        Try
                            RunCommand(doc, s.Substring(1))
                        Finally
                            sTransparentDepth -= 1
                        End Try
                        Continue Do
                    End If
                ElseIf forEcho IsNot Nothing Then
                    forEcho(Lisp.ToText(item))
                End If
                Return item
            Loop
        End Function

        Private Shared Function RawNextInput() As Object
            If sAskingUser > 0 Then Return UserInput()
            For k As Integer = sFrames.Count - 1 To 0 Step -1
                Dim f As Frame = sFrames(k)
                If f.Tokens.Count > 0 Then
                    Dim t As Object = f.Tokens.First.Value
                    f.Tokens.RemoveFirst()
                    If t Is Pause Then Exit For
                    Return t
                End If
            Next
            Return UserInput()
        End Function

        Private Shared sAskingUser As Integer = 0

        ''' <summary>Runs a LISP get-function: the user answers it, not the text sent after it.</summary>
        Friend Shared Function AskUser(Of T)(ask As Func(Of T)) As T
            sAskingUser += 1
            Try
                Return ask()
            Finally
                sAskingUser -= 1
            End Try
        End Function

        ''' <summary>Input from the user: Editor.Answers, then Editor.InputSource; Nothing when none is left.</summary>
        Private Shared Function UserInput() As Object
            If Bricscad.EditorInput.Editor.Answers.Count > 0 Then Return Bricscad.EditorInput.Editor.Answers.Dequeue()
            Dim src As Func(Of String) = Bricscad.EditorInput.Editor.InputSource
            If src IsNot Nothing Then Return src()
            Return Nothing
        End Function

        ' ---------------------------------------------------------------- running

        ''' <summary>True while any command runs.</summary>
        Public Shared ReadOnly Property IsBusy As Boolean
            Get
                For Each d As Document In Application.DocumentManager
                    If d.CommandStack.Count > 0 Then Return True
                Next
                Return False
            End Get
        End Property

        ''' <summary>Runs the text now: its commands in turn, their answers from the text first.</summary>
        Public Shared Sub Execute(doc As Document, text As String)
            Execute(doc, Tokenize(text))
        End Sub

        ''' <summary>Runs the tokens now (the first a command, then its answers, then further commands).</summary>
        Public Shared Sub Execute(doc As Document, tokens As IEnumerable(Of Object))
            Dim f As New Frame()
            For Each t As Object In tokens
                f.Tokens.AddLast(t)
            Next
            sFrames.Add(f)
            Try
                While f.Tokens.Count > 0
                    Dim t As Object = f.Tokens.First.Value
                    f.Tokens.RemoveFirst()
                    Dim s As String = TryCast(t, String)
                    If s Is Nothing OrElse t Is Pause Then Continue While
                    If s.StartsWith("(") Then
                        Dim v As Object = Lisp.EvaluateText(doc, s)
                        ' at the command prompt the value is shown, as the host's LISP does
                        If sFrames.Count = 1 AndAlso Not IsBusy Then doc.Editor.WriteMessage(Lisp.ToText(v) & vbLf)
                    ElseIf s.Trim.Length = 0 Then
                        ' Enter at the command prompt: nothing to do
                    Else
                        RunCommand(doc, s)
                    End If
                End While
            Finally
                sFrames.Remove(f)
            End Try
        End Sub

        ''' <summary>Text sent while a command runs waits for its end; else it runs now.</summary>
        Public Shared Sub Post(doc As Document, text As String)
            If sTransparentDepth > 0 Then
                ' answers the prompt that started the transparent command
                Dim f As New Frame()
                For Each t As Object In Tokenize(text)
                    f.Tokens.AddLast(t)
                Next
                If f.Tokens.Count > 0 AndAlso TypeOf f.Tokens.Last.Value Is String AndAlso CStr(f.Tokens.Last.Value) = "" AndAlso text.EndsWith(vbCr) Then f.Tokens.RemoveLast()
                sFrames.Add(f)
            ElseIf IsBusy Then
                sDeferred.Add(text)
            Else
                Execute(doc, text)
                RunDeferred(doc)
            End If
        End Sub

        Private Shared Sub RunDeferred(doc As Document)
            While sDeferred.Count > 0 AndAlso Not IsBusy
                Dim all As String = String.Concat(sDeferred)
                sDeferred.Clear()
                Dim d As Document = If(Application.DocumentManager.MdiActiveDocument, doc)
                Execute(d, all)
            End While
        End Sub

        ''' <summary>Runs one command by name (plug-in command, then built-in); prints an error when unknown.</summary>
        Public Shared Function RunCommand(doc As Document, name As String) As Boolean
            Dim n As String = name.Trim()
            If n.StartsWith("'") Then n = n.Substring(1)
            n = n.TrimStart("_"c, "."c)
            Dim dashed As Boolean = n.StartsWith("-")
            n = n.TrimStart("-"c)
            If n.Length = 0 Then Return False
            Dim plugin As MethodInfo = FindCommand(n)
            Dim builtin As Action(Of Document) = Nothing
            If plugin Is Nothing AndAlso Not Builtins.Commands.TryGetValue(n, builtin) Then
                doc.Editor.WriteMessage(vbLf & "Unknown command """ & name.Trim() & """." & vbLf)
                Return False
            End If
            Dim globalName As String = If(plugin IsNot Nothing, CType(plugin.GetCustomAttributes(GetType(CommandMethodAttribute), False)(0), CommandMethodAttribute).GlobalName, n.ToUpperInvariant())
            Dim comName As String = globalName.ToUpperInvariant()
            sLastCommand = globalName
            doc.CommandStack.Add(globalName)
            doc.OnCommandWillStart(comName)
            CType(Application.AcadApplication, BricscadApp.AcadApplication).OnCommandBegin(comName)
            Dim failed As Boolean = False
            Dim lock As DocumentLock = Nothing
            Try
                If plugin IsNot Nothing Then
                    Dim flags As CommandFlags = CType(plugin.GetCustomAttributes(GetType(CommandMethodAttribute), False)(0), CommandMethodAttribute).Flags
                    If (flags And CommandFlags.Session) = 0 Then lock = doc.LockDocument()
                    Dim target As Object = Nothing
                    If Not plugin.IsStatic Then target = InstanceFor(doc, plugin.DeclaringType)
                    plugin.Invoke(target, Nothing)
                Else
                    lock = doc.LockDocument()
                    Dim aside As List(Of Teigha.DatabaseServices.Transaction) = doc.Database.TransactionManager.SetAside()
                    Try
                        builtin(doc)
                    Finally
                        doc.Database.TransactionManager.PutBack(aside)
                    End Try
                End If
            Catch ex As TargetInvocationException
                failed = True
                doc.Editor.WriteMessage(vbLf & "; error: " & ex.InnerException.GetType().Name & ": " & ex.InnerException.Message & vbLf)
            Catch ex As System.Exception
                failed = True
                doc.Editor.WriteMessage(vbLf & "; error: " & ex.GetType().Name & ": " & ex.Message & vbLf)
            Finally
                If lock IsNot Nothing Then lock.Dispose()
                doc.CommandStack.RemoveAt(doc.CommandStack.Count - 1)
            End Try
            doc.OnCommandEnded(comName, False, failed)
            CType(Application.AcadApplication, BricscadApp.AcadApplication).OnCommandEnd(comName)
            If Not IsBusy Then RunDeferred(doc)
            Return Not failed
        End Function

        ' ---------------------------------------------------------------- registry

        Private Shared ReadOnly sScanned As New HashSet(Of String)
        Private Shared ReadOnly sCommands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly sLispFunctions As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private Shared ReadOnly sExtensionApps As New List(Of Type)
        Private Shared ReadOnly sInstances As New Dictionary(Of String, Object)

        Private Shared Sub ScanAssemblies()
            For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                If asm.IsDynamic Then Continue For
                Dim key As String = asm.FullName
                If sScanned.Contains(key) Then Continue For
                sScanned.Add(key)
                Dim nm As String = asm.GetName().Name
                If nm = "mscorlib" OrElse nm.StartsWith("System") OrElse nm.StartsWith("Microsoft") OrElse nm.StartsWith("Mono.") OrElse nm.StartsWith("xunit") Then Continue For
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                Catch
                    Continue For
                End Try
                For Each t As Type In types
                    If Not t.IsAbstract AndAlso Not t.IsInterface AndAlso GetType(IExtensionApplication).IsAssignableFrom(t) Then sExtensionApps.Add(t)
                    Dim methods As MethodInfo()
                    Try
                        methods = t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
                    Catch
                        Continue For
                    End Try
                    For Each m As MethodInfo In methods
                        For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                            sCommands(a.GlobalName) = m
                        Next
                        For Each a As LispFunctionAttribute In m.GetCustomAttributes(GetType(LispFunctionAttribute), False)
                            sLispFunctions(a.GlobalName) = m
                        Next
                    Next
                Next
            Next
        End Sub

        ''' <summary>The method of a &lt;CommandMethod&gt; with this global name in a loaded assembly, or Nothing.</summary>
        Public Shared Function FindCommand(globalName As String) As MethodInfo
            ScanAssemblies()
            Dim m As MethodInfo = Nothing
            Return If(sCommands.TryGetValue(globalName, m), m, Nothing)
        End Function

        ''' <summary>The method of a &lt;LispFunction&gt; with this name in a loaded assembly, or Nothing.</summary>
        Public Shared Function FindLispFunction(name As String) As MethodInfo
            ScanAssemblies()
            Dim m As MethodInfo = Nothing
            Return If(sLispFunctions.TryGetValue(name, m), m, Nothing)
        End Function

        Friend Shared Function InstanceFor(doc As Document, t As Type) As Object
            Dim key As String = doc.GetHashCode().ToString & "|" & t.AssemblyQualifiedName
            Dim o As Object = Nothing
            If Not sInstances.TryGetValue(key, o) Then
                o = Activator.CreateInstance(t, True)
                sInstances(key) = o
            End If
            Return o
        End Function

        ''' <summary>
        ''' Loads a plug-in assembly as the host does: every IExtensionApplication in it is created and
        ''' its Initialize called. An exception from Initialize is passed on to the caller.
        ''' </summary>
        Public Shared Function LoadAssembly(path As String) As Assembly
            Dim asm As Assembly = Assembly.LoadFrom(path)
            Dim apps As New List(Of Type)
            Dim named As ExtensionApplicationAttribute = CType(Attribute.GetCustomAttribute(asm, GetType(ExtensionApplicationAttribute)), ExtensionApplicationAttribute)
            If named IsNot Nothing Then
                apps.Add(named.Type)
            Else
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                apps.AddRange(types.Where(Function(t) Not t.IsAbstract AndAlso Not t.IsInterface AndAlso GetType(IExtensionApplication).IsAssignableFrom(t)))
            End If
            ScanAssemblies()
            For Each t As Type In apps
                Dim app As IExtensionApplication = CType(Activator.CreateInstance(t, True), IExtensionApplication)
                sLoadedApps.Add(app)
                Try
                    app.Initialize()
                Catch
                    ' a plug-in whose Initialize threw is not loaded: its commands and LISP functions are not offered
                    For Each reg As Dictionary(Of String, MethodInfo) In {sCommands, sLispFunctions}
                        For Each k As String In reg.Where(Function(p) p.Value.Module.Assembly Is asm).Select(Function(p) p.Key).ToList()
                            reg.Remove(k)
                        Next
                    Next
                    Throw
                End Try
            Next
            Return asm
        End Function

        Private Shared ReadOnly sLoadedApps As New List(Of IExtensionApplication)

        ''' <summary>Calls Terminate of every extension application loaded (as at the host's end).</summary>
        Public Shared Sub UnloadAll()
            For Each app As IExtensionApplication In sLoadedApps
                Try
                    app.Terminate()
                Catch
                End Try
            Next
            sLoadedApps.Clear()
        End Sub

    End Class

End Namespace
