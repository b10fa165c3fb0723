' Stand-in for the BricsCAD host program: a command line over the BricsCAD API stand-in.
'   BricsCADHost.exe <plug-in.dll> [drawing file]
' Opens the drawing (or a new one), loads the plug-in assembly and calls Initialize of its
' IExtensionApplication as the host does at load (an exception there is reported: the plug-in
' did not load), then reads standard input: each line is a command (a <CommandMethod> of the loaded
' assemblies or a built-in, or a LISP expression); the lines after it answer that command's prompts.
' What the editor writes goes to standard output. Commands of the host itself: QUIT/EXIT, SAVEAS.
Imports System.IO
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput

Module Program

    Function Main(args As String()) As Integer
        ' BricsCAD has no managed entry assembly; a second AppDomain has none either, so the plug-in's
        ' My.Application.Info names the plug-in: the host's work runs there
        If AppDomain.CurrentDomain.IsDefaultAppDomain() Then
            Dim domain As AppDomain = AppDomain.CreateDomain("BricsCAD", Nothing, AppDomain.CurrentDomain.SetupInformation)
            domain.SetData("args", args)
            domain.DoCallBack(AddressOf RunInDomain)
            Return CInt(domain.GetData("rc"))
        End If
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: BricsCADHost <plug-in.dll> [drawing]")
            Return 2
        End If
        Dim doc As Document
        If args.Length > 1 Then
            doc = Application.DocumentManager.Open(Path.GetFullPath(args(1)))
            Application.DocumentManager.MdiActiveDocument = doc
        Else
            doc = Application.DocumentManager.MdiActiveDocument
        End If
        Editor.InputSource = Function() ReadLine()
        Console.WriteLine("BricsCAD stand-in " & Application.Version.ToString() & " - drawing " & doc.Name)

        Dim plugin As String = Path.GetFullPath(args(0))
        Dim loaded As Boolean = False
        Try
            CommandLine.LoadAssembly(plugin)
            loaded = True
            Console.WriteLine("Loaded " & Path.GetFileName(plugin) & ".")
        Catch ex As Exception
            Dim inner As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Console.WriteLine("Failed to load " & Path.GetFileName(plugin) & ": Initialize threw " & inner.GetType().Name & ": " & inner.Message)
        End Try

        Do
            Dim current As Document = Application.DocumentManager.MdiActiveDocument
            If current Is Nothing Then Exit Do
            Console.Write(vbLf & "Command: ")
            Dim line As String = ReadLine()
            If line Is Nothing Then Exit Do
            Dim cmd As String = line.Trim()
            Console.WriteLine(cmd)
            If cmd.Length = 0 Then Continue Do
            Select Case cmd.ToUpperInvariant().TrimStart("_"c, "."c)
                Case "QUIT", "EXIT"
                    Exit Do
                Case "SAVEAS"
                    Dim r As PromptResult = current.Editor.GetString(New PromptStringOptions("Save drawing as: ") With {.AllowSpaces = True})
                    If r.Status = PromptStatus.OK AndAlso r.StringResult.Trim().Length > 0 Then
                        current.Database.SaveAs(r.StringResult.Trim(), Teigha.DatabaseServices.DwgVersion.Current)
                        Console.WriteLine("Saved " & r.StringResult.Trim())
                    End If
                    Continue Do
            End Select
            CommandLine.Post(current, cmd)
            System.Windows.Forms.Application.DoEvents()
        Loop

        Console.WriteLine()
        Application.Quit()
        If loaded Then CommandLine.UnloadAll()
        Return 0
    End Function

    Private Sub RunInDomain()
        AppDomain.CurrentDomain.SetData("rc", Main(CType(AppDomain.CurrentDomain.GetData("args"), String())))
    End Sub

    Private Function ReadLine() As String
        System.Windows.Forms.Application.DoEvents()
        Return Console.In.ReadLine()
    End Function

End Module

