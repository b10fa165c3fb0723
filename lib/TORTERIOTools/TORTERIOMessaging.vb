' The maker's message log (TORTERIO.TORTERIOTools.TORTERIOMessaging), written from its callers.
'
' Every message gets the next ID of one increasing counter. Its type is a set of bits: its kinds
' (Info, Debug, Warning, Ask, Init, Err, Log, User) and how it is output at once (CmdLine,
' MsgBox). A filter type matches a message when they share a kind bit; All (255) has all of them.
' So the callers' pattern works: take MessagesLastID(filter) before a job, compare after it, and
' MessagesShow(thatID, filter) lists only the messages of that kind the job added.
'
' Display: a WinForms window (modal or modeless, as asked) only when ShowDialogs is True and the
' session is interactive; the lines are also written to the command line of the active drawing.
' Without windows they go to that command line, or to the console when no drawing is open.
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace TORTERIO.TORTERIOTools

    Public Module TORTERIOMessaging

        ''' <summary>
        ''' Message types. Bits 1..128 are kinds (Info, Debug, Warning, Ask, Init, Err, Log, User);
        ''' 256 echoes the message to the command line at once and 512 shows it in a message box at
        ''' once. Spelling variants of one kind share a value; the general kinds (All, Default,
        ''' Undefined ...) carry every kind bit, so they match every filter and count as errors.
        ''' None is only logged and matches no filter.
        ''' </summary>
        <Flags()>
        Public Enum MsgTypes As Integer
            None = 0
            Info = 1
            Information = 1
            MsgInfo = 1
            UserInfo = 1
            FktResult = 1
            Debug = 2
            DebugMode = 2
            Dev = 2
            FCall = 2
            Warning = 4
            Warn = 4
            Wrn = 4
            Exclamation = 4
            Excla = 4
            Attention = 4
            Alert = 4
            Hinweis_Warnung = 4
            Ask = 8
            Init = 16
            Err = 32
            [Error] = 32
            Erro = 32
            Errors = 32
            Fehler = 32
            MsgErr = 32
            MsgError = 32
            Failure = 32
            Exception = 32
            pExc = 32
            Unexpected = 32
            ErrorCustom = 32
            INF_Error = 32
            Die = 32
            NotFound = 32
            Log = 64
            User = 128
            CmdLine = 256
            MOutput = 256
            MsgBox = 512
            ErrorLog = Err Or Log
            MsgUserError = Err Or User
            ErrorBox = Err Or MsgBox
            ErrorEndDialog = Err Or MsgBox
            WarningDialog = Warning Or MsgBox
            All = 255
            isall = 255
            AllMessages = 255
            AllMainAndDlg = 255
            [Default] = 255
            Standard = 255
            Undefined = 255
            unknown = 255
            GEN = 255
            [Auto] = 255
        End Enum

        ''' <summary>One logged message.</summary>
        Friend Class MsgEntry
            Public ID As Long
            Public Time As DateTime
            Public Type As MsgTypes
            Public Text As String
            Public Source As String
            Public Exc As System.Exception

            ''' <summary>The kind bits; a message with output bits only counts as Info.</summary>
            Public ReadOnly Property Severity As MsgTypes
                Get
                    Dim sev As MsgTypes = Type And SeverityMask
                    If sev = MsgTypes.None AndAlso Type <> MsgTypes.None Then sev = MsgTypes.Info
                    Return sev
                End Get
            End Property

            Public ReadOnly Property TypeName As String
                Get
                    Dim sev As MsgTypes = Severity
                    If (sev And MsgTypes.Err) <> 0 AndAlso Exc IsNot Nothing Then Return "Fehler"
                    If sev = SeverityMask Then Return "Meldung"
                    If (sev And MsgTypes.Err) <> 0 Then Return "Fehler"
                    If (sev And MsgTypes.Warning) <> 0 Then Return "Warnung"
                    If (sev And MsgTypes.User) <> 0 Then Return "Hinweis"
                    If (sev And MsgTypes.Ask) <> 0 Then Return "Frage"
                    If (sev And MsgTypes.Init) <> 0 Then Return "Init"
                    If (sev And MsgTypes.Debug) <> 0 Then Return "Debug"
                    If (sev And MsgTypes.Info) <> 0 Then Return "Info"
                    Return "Protokoll"
                End Get
            End Property

            ''' <summary>Text with the exception's message chain, as one block.</summary>
            Public Function FullText() As String
                Dim sb As New StringBuilder(If(Text, ""))
                Dim e As System.Exception = Exc
                While e IsNot Nothing
                    sb.AppendLine()
                    sb.Append("  ").Append(e.GetType.Name).Append(": ").Append(e.Message)
                    e = e.InnerException
                End While
                Return sb.ToString
            End Function

            Public Function ToLine() As String
                Dim s As String = "[" & ID.ToString & "] " & TypeName & ": " & FullText()
                If Not String.IsNullOrEmpty(Source) Then s &= " (" & Source & ")"
                Return s
            End Function
        End Class

        Friend Const SeverityMask As MsgTypes = MsgTypes.All
        Private Const MaxKept As Integer = 20000

        Private ReadOnly pLock As New Object
        Private ReadOnly pMessages As New List(Of MsgEntry)
        Private pLastID As Long = 0
        Private pInfoWindow As TORTERIOMessagesForm = Nothing
        Private pShowDialogs As Boolean = Not IsTrue(Environment.GetEnvironmentVariable("HMAP_NO_DIALOGS"))

        ''' <summary>
        ''' False keeps every message out of windows and message boxes: they go to the command line
        ''' of the active drawing (or the console) instead. The host's command line and the tests set it to False; the
        ''' environment variable HMAP_NO_DIALOGS=1 sets it at start. Dialogs also need an
        ''' interactive session (see DialogsAllowed).
        ''' </summary>
        Public Property ShowDialogs As Boolean
            Get
                Return pShowDialogs
            End Get
            Set(value As Boolean)
                pShowDialogs = value
            End Set
        End Property

        Private Function IsTrue(ByVal s As String) As Boolean
            If String.IsNullOrEmpty(s) Then Return False
            Select Case s.Trim.ToUpperInvariant
                Case "1", "TRUE", "YES", "JA", "ON" : Return True
            End Select
            Return False
        End Function

        ''' <summary>
        ''' ShowDialogs and an interactive session. On Unix, where the runtime never reports a
        ''' session as interactive, a set DISPLAY (an X server to show windows on) counts as one.
        ''' </summary>
        Private ReadOnly Property DialogsAllowed As Boolean
            Get
                If Not pShowDialogs Then Return False
                If Environment.UserInteractive Then Return True
                Return Environment.OSVersion.Platform = PlatformID.Unix AndAlso
                       Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY"))
            End Get
        End Property

#Region "Logging"

        ''' <summary>Logs a message with the name of the routine that raised it.</summary>
        Public Sub MessageAdd(ByVal Text As String, ByVal Source As String,
                              Optional ByVal eException As System.Exception = Nothing,
                              Optional ByVal MsgType As MsgTypes = MsgTypes.All,
                              Optional ByVal ShowNow As Boolean = False,
                              Optional ByVal Owner As Object = Nothing)
            AddEntry(Text, Source, eException, MsgType, ShowNow, Owner)
        End Sub

        ''' <summary>Logs a message; its source is the calling routine.</summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub MessageAdd2(ByVal Text As String,
                               Optional ByVal ex As System.Exception = Nothing,
                               Optional ByVal MsgType As MsgTypes = MsgTypes.All,
                               Optional ByVal ShowNow As Boolean = False,
                               Optional ByVal Owner As Object = Nothing)
            AddEntry(Text, CallerName(2), ex, MsgType, ShowNow, Owner)
        End Sub

        ''' <summary>Logs the collected lines of a protocol as one message of the given type.</summary>
        <MethodImpl(MethodImplOptions.NoInlining)>
        Public Sub MessageAddMsgList(ByVal MsgType As MsgTypes, ByVal MsgList As StringBuilder)
            If MsgList Is Nothing Then Return
            Dim txt As String = MsgList.ToString.TrimEnd(ControlChars.Cr, ControlChars.Lf, " "c)
            If txt.Length = 0 Then Return
            AddEntry(txt, CallerName(2), Nothing, MsgType, False, Nothing)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Private Function CallerName(ByVal skipFrames As Integer) As String
            Try
                Dim m As System.Reflection.MethodBase = New StackFrame(skipFrames, False).GetMethod
                If m Is Nothing Then Return ""
                If m.DeclaringType Is Nothing Then Return m.Name
                Return m.DeclaringType.FullName & "." & m.Name
            Catch
                Return ""
            End Try
        End Function

        Private Sub AddEntry(ByVal Text As String, ByVal Source As String, ByVal ex As System.Exception,
                             ByVal MsgType As MsgTypes, ByVal ShowNow As Boolean, ByVal Owner As Object)
            Dim entry As New MsgEntry With {.Time = DateTime.Now, .Type = MsgType, .Text = If(Text, ""),
                                            .Source = If(Source, ""), .Exc = ex}
            SyncLock pLock
                pLastID += 1
                entry.ID = pLastID
                pMessages.Add(entry)
                If pMessages.Count > MaxKept Then pMessages.RemoveRange(0, pMessages.Count - MaxKept)
            End SyncLock
            Trace.WriteLine(entry.ToLine, "HMap")

            Try
                If ShowNow OrElse (MsgType And MsgTypes.MsgBox) <> 0 Then
                    ShowSingle(entry, Owner)
                ElseIf (MsgType And MsgTypes.CmdLine) <> 0 Then
                    WriteLines(New List(Of MsgEntry) From {entry})
                End If
            Catch
                ' Showing must never break the caller; the message stays in the log.
            End Try
        End Sub

#End Region

#Region "Queries"

        ''' <summary>The ID of the last message of any type (0 while the log is empty).</summary>
        Public Function MessagesLastID() As Long
            SyncLock pLock
                Return pLastID
            End SyncLock
        End Function

        ''' <summary>The ID of the last message that matches the type (0 if there is none).</summary>
        Public Function MessagesLastID(ByVal MsgType As MsgTypes) As Long
            SyncLock pLock
                For i As Integer = pMessages.Count - 1 To 0 Step -1
                    If Matches(pMessages(i), MsgType) Then Return pMessages(i).ID
                Next
            End SyncLock
            Return 0
        End Function

        ''' <summary>True if an error message (Err bit) was logged after the ID.</summary>
        Public Function MessagesErrOccured(ByVal Start As Long) As Boolean
            SyncLock pLock
                For i As Integer = pMessages.Count - 1 To 0 Step -1
                    Dim m As MsgEntry = pMessages(i)
                    If m.ID <= Start Then Exit For
                    If (m.Type And MsgTypes.Err) <> 0 Then Return True
                Next
            End SyncLock
            Return False
        End Function

        Private Function Matches(ByVal m As MsgEntry, ByVal Filter As MsgTypes) As Boolean
            Return (m.Severity And Filter And SeverityMask) <> 0
        End Function

        Private Function MessagesAfter(ByVal Start As Long, ByVal Filter As MsgTypes) As List(Of MsgEntry)
            Dim res As New List(Of MsgEntry)
            SyncLock pLock
                For Each m As MsgEntry In pMessages
                    If m.ID > Start AndAlso Matches(m, Filter) Then res.Add(m)
                Next
            End SyncLock
            Return res
        End Function

#End Region

#Region "Display"

        ''' <summary>
        ''' Shows the messages logged after Start that match MsgType. showDialog True shows a
        ''' modal window, False the modeless message window. closeInfoWindow True closes an open
        ''' modeless window first; False adds the messages to it.
        ''' </summary>
        Public Sub MessagesShow(ByVal Start As Long,
                                Optional ByVal MsgType As MsgTypes = MsgTypes.All,
                                Optional ByVal Owner As Object = Nothing,
                                Optional ByVal showDialog As Boolean = True,
                                Optional ByVal closeInfoWindow As Boolean = True)
            Dim list As List(Of MsgEntry) = MessagesAfter(Start, MsgType)
            If list.Count = 0 Then Return
            If Not DialogsAllowed Then
                WriteLines(list)
                Return
            End If
            WriteToEditor(list)
            Try
                ShowInWindow(list, TryCast(Owner, IWin32Window), showDialog, closeInfoWindow)
            Catch ex As System.Exception
                ' No window could be opened (no display): fall back to the console.
                For Each m As MsgEntry In list
                    Console.WriteLine(m.ToLine)
                Next
            End Try
        End Sub

        ''' <summary>Adds the messages logged after Start to the modeless message window.</summary>
        Public Sub MessagesShowNext(ByVal Start As Integer)
            MessagesShow(Start, MsgTypes.All, Nothing, False, False)
        End Sub

        Private Sub ShowInWindow(ByVal list As List(Of MsgEntry), ByVal Owner As IWin32Window,
                                 ByVal showDialog As Boolean, ByVal closeInfoWindow As Boolean)
            Dim wnd As TORTERIOMessagesForm = pInfoWindow
            If wnd IsNot Nothing AndAlso wnd.IsDisposed Then wnd = Nothing : pInfoWindow = Nothing
            If wnd IsNot Nothing AndAlso closeInfoWindow Then
                wnd.Close()
                wnd = Nothing
                pInfoWindow = Nothing
            End If
            If showDialog Then
                Using dlg As New TORTERIOMessagesForm
                    dlg.AddMessages(list)
                    If Owner IsNot Nothing Then dlg.ShowDialog(Owner) Else dlg.ShowDialog()
                End Using
            Else
                If wnd Is Nothing Then
                    wnd = New TORTERIOMessagesForm
                    pInfoWindow = wnd
                    wnd.AddMessages(list)
                    If Owner IsNot Nothing Then wnd.Show(Owner) Else wnd.Show()
                Else
                    wnd.AddMessages(list)
                    wnd.Activate()
                End If
            End If
        End Sub

        Private Sub ShowSingle(ByVal m As MsgEntry, ByVal Owner As Object)
            If Not DialogsAllowed Then
                WriteLines(New List(Of MsgEntry) From {m})
                Return
            End If
            WriteToEditor(New List(Of MsgEntry) From {m})
            Dim icon As MessageBoxIcon = MessageBoxIcon.Information
            If (m.Severity And MsgTypes.Err) <> 0 Then
                icon = MessageBoxIcon.Error
            ElseIf (m.Severity And MsgTypes.Warning) <> 0 Then
                icon = MessageBoxIcon.Warning
            End If
            Dim ownerWnd As IWin32Window = TryCast(Owner, IWin32Window)
            If ownerWnd IsNot Nothing Then
                MessageBox.Show(ownerWnd, m.FullText, "HMap - " & m.TypeName, MessageBoxButtons.OK, icon)
            Else
                MessageBox.Show(m.FullText, "HMap - " & m.TypeName, MessageBoxButtons.OK, icon)
            End If
        End Sub

        ''' <summary>
        ''' Without windows: the lines go to the command line of the active drawing (the host's
        ''' console), or to the console when no drawing is open.
        ''' </summary>
        Private Sub WriteLines(ByVal list As List(Of MsgEntry))
            If WriteToEditor(list) Then Return
            For Each m As MsgEntry In list
                Console.WriteLine(m.ToLine)
            Next
        End Sub

        ''' <summary>Writes the lines to the command line of the active drawing; False if there is none.</summary>
        Private Function WriteToEditor(ByVal list As List(Of MsgEntry)) As Boolean
            Try
                Dim doc As Object = Bricscad.ApplicationServices.Application.DocumentManager.MdiActiveDocument
                If doc Is Nothing Then Return False
                Dim ed As Object = doc.Editor
                If ed Is Nothing Then Return False
                For Each m As MsgEntry In list
                    ed.WriteMessage(vbLf & m.ToLine)
                Next
                ed.WriteMessage(vbLf)
                Return True
            Catch
                ' No host or no drawing: nothing to write to.
                Return False
            End Try
        End Function

#End Region

    End Module

    ''' <summary>The window that lists messages (ID, time, kind, text, source) with details.</summary>
    Friend Class TORTERIOMessagesForm
        Inherits Form

        Private ReadOnly pList As New ListView
        Private ReadOnly pDetail As New TextBox
        Private ReadOnly pButtons As New FlowLayoutPanel
        Private ReadOnly pClose As New Button
        Private ReadOnly pCopy As New Button

        Public Sub New()
            Text = "HMap - Meldungen"
            StartPosition = FormStartPosition.CenterScreen
            Size = New Size(720, 420)
            ShowInTaskbar = False
            KeyPreview = True

            pList.Dock = DockStyle.Fill
            pList.View = View.Details
            pList.FullRowSelect = True
            pList.HideSelection = False
            pList.Columns.Add("ID", 50)
            pList.Columns.Add("Zeit", 70)
            pList.Columns.Add("Art", 70)
            pList.Columns.Add("Meldung", 330)
            pList.Columns.Add("Quelle", 180)
            AddHandler pList.SelectedIndexChanged, AddressOf List_SelectedIndexChanged

            pDetail.Dock = DockStyle.Bottom
            pDetail.Multiline = True
            pDetail.ReadOnly = True
            pDetail.ScrollBars = ScrollBars.Vertical
            pDetail.Height = 90

            pButtons.Dock = DockStyle.Bottom
            pButtons.FlowDirection = FlowDirection.RightToLeft
            pButtons.Height = 34
            pClose.Text = "Schließen"
            pClose.DialogResult = System.Windows.Forms.DialogResult.OK
            AddHandler pClose.Click, Sub() Close()
            pCopy.Text = "Kopieren"
            pCopy.AutoSize = True
            AddHandler pCopy.Click, AddressOf Copy_Click
            pButtons.Controls.Add(pClose)
            pButtons.Controls.Add(pCopy)

            Controls.Add(pList)
            Controls.Add(pDetail)
            Controls.Add(pButtons)
            AcceptButton = pClose
            CancelButton = pClose
        End Sub

        Friend Sub AddMessages(ByVal list As List(Of TORTERIOMessaging.MsgEntry))
            pList.BeginUpdate()
            For Each m As TORTERIOMessaging.MsgEntry In list
                Dim it As New ListViewItem(m.ID.ToString)
                it.SubItems.Add(m.Time.ToString("HH:mm:ss"))
                it.SubItems.Add(m.TypeName)
                it.SubItems.Add(m.FullText.Replace(vbCrLf, " | ").Replace(vbLf, " | "))
                it.SubItems.Add(m.Source)
                it.Tag = m
                If (m.Severity And TORTERIOMessaging.MsgTypes.Err) <> 0 Then it.ForeColor = Color.DarkRed
                pList.Items.Add(it)
            Next
            pList.EndUpdate()
            If pList.Items.Count > 0 Then
                pList.Items(pList.Items.Count - 1).Selected = True
                pList.Items(pList.Items.Count - 1).EnsureVisible()
            End If
        End Sub

        Private Sub List_SelectedIndexChanged(sender As Object, e As EventArgs)
            If pList.SelectedItems.Count = 0 Then Return
            Dim m As TORTERIOMessaging.MsgEntry = TryCast(pList.SelectedItems(0).Tag, TORTERIOMessaging.MsgEntry)
            If m Is Nothing Then Return
            Dim txt As String = m.ToLine
            If m.Exc IsNot Nothing AndAlso m.Exc.StackTrace IsNot Nothing Then txt &= vbCrLf & m.Exc.StackTrace
            pDetail.Text = txt.Replace(vbLf, vbCrLf).Replace(vbCr & vbCrLf, vbCrLf)
        End Sub

        Private Sub Copy_Click(sender As Object, e As EventArgs)
            Dim sb As New StringBuilder
            For Each it As ListViewItem In pList.Items
                Dim m As TORTERIOMessaging.MsgEntry = TryCast(it.Tag, TORTERIOMessaging.MsgEntry)
                If m IsNot Nothing Then sb.AppendLine(m.ToLine)
            Next
            Try
                If sb.Length > 0 Then Clipboard.SetText(sb.ToString)
            Catch
                ' No clipboard available.
            End Try
        End Sub
    End Class

End Namespace
