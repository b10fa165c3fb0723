''' <summary>
''' A dialog for picking lines from a text file. Init reads the file and fills the original list
''' with its non-blank lines. The two button handlers move selected lines between the original list
''' and the copy list. FilteredFileContent then joins the copy list's lines, each followed by a
''' newline, and pressedOK reports whether OK was clicked. Init must run before the lists are used,
''' because it creates the single column each list shows.
''' </summary>
Public Class F_AsciiImport_PntSelect
    ''' <summary>
    ''' Set only by the OK click, so it stays False if the dialog is closed any other way.
    ''' </summary>
    Private pButtonOK_pressed As Boolean = False
    Private pFileName As String = ""

    Private Sub CMD_OK_Click(sender As Object, e As EventArgs) Handles CMD_OK.Click
        pButtonOK_pressed = True
    End Sub
    ''' <summary>
    ''' Only the text is carried over, and moved lines go to the end of the copy list in enumeration
    ''' order, so their original file order is not kept.
    ''' </summary>
    Private Sub CMD_OrigToCopy_Click(sender As Object, e As EventArgs) Handles CMD_OrigToCopy.Click
        If LST_OrigFile.SelectedItems Is Nothing Then Return
        If LST_OrigFile.SelectedItems.Count = 0 Then Return
        ' The layout suspend and resume calls bracket both lists so the moves show as one update.
        LST_OrigFile.SuspendLayout()
        LST_Copy.SuspendLayout()
        For Each mItem As ListViewItem In LST_OrigFile.SelectedItems
            LST_Copy.Items.Add(mItem.Text)
        Next
        For Each mItem As ListViewItem In LST_OrigFile.SelectedItems
            mItem.Remove()
        Next

        LST_OrigFile.ResumeLayout()
        LST_Copy.ResumeLayout()
    End Sub
    ''' <summary>
    ''' This mirrors the forward move, so returned lines land at the end of the original list rather
    ''' than at their former position.
    ''' </summary>
    Private Sub CMD_BackToOrig_Click(sender As Object, e As EventArgs) Handles CMD_BackToOrig.Click
        If LST_Copy.SelectedItems Is Nothing Then Return
        If LST_Copy.SelectedItems.Count = 0 Then Return
        LST_OrigFile.SuspendLayout()
        LST_Copy.SuspendLayout()


        For Each mItem As ListViewItem In LST_Copy.SelectedItems
            LST_OrigFile.Items.Add(mItem.Text)
        Next
        For Each mItem As ListViewItem In LST_Copy.SelectedItems
            mItem.Remove()
        Next

        LST_OrigFile.ResumeLayout()
        LST_Copy.ResumeLayout()
    End Sub
    ReadOnly Property pressedOK() As Boolean
        Get
            Return pButtonOK_pressed
        End Get
    End Property
    ReadOnly Property FilteredFileContent As String
        Get
            Dim mResult As String = ""

            ' An empty copy list yields an empty string. Lines "A" and "B" yield "A", newline,
            ' "B", newline.
            If LST_Copy.Items.Count > 0 Then
                For Each mItem As ListViewItem In LST_Copy.Items
                    mResult &= mItem.Text & vbNewLine
                Next
            End If
            Return mResult
        End Get
    End Property
    ''' <summary>
    ''' Returns False and posts a message on an empty name, a missing file, empty content or any
    ''' exception while reading. Once a check fails, the later ones are skipped. The list is not
    ''' cleared first, so a second call appends the lines again.
    ''' </summary>
    Function Init(ByVal FullFileName As String) As Boolean
        Dim ErrDescr As String
        Dim mResult As Boolean = True
        If mResult Then
            If Not (FullFileName.Trim.Length > 0) Then
                ErrDescr = "Keine Datei für Import ausgewählt"
                Call TORTERIOTools.TORTERIOMessaging.MessageAdd(ErrDescr, "TORTERIO.HMap.F_AsciiImport_PntSelect.Init")
                mResult = False
            End If
        End If
        If mResult Then
            If Not My.Computer.FileSystem.FileExists(FullFileName.Trim) Then
                ErrDescr = "Gewählte Datei '" & FullFileName & "' existiert nicht"
                Call TORTERIOTools.TORTERIOMessaging.MessageAdd(ErrDescr, "TORTERIO.HMap.F_AsciiImport_PntSelect.Init")
                mResult = False
            End If
        End If
        If mResult Then
            Try
                ' A column is added only when none exists, so repeated calls don't stack columns.
                If LST_OrigFile.Columns.Count = 0 Then
                    Dim c1 As ColumnHeader = LST_OrigFile.Columns.Add("Punkt")
                    c1.Width = LST_OrigFile.Width
                End If
                If LST_Copy.Columns.Count = 0 Then
                    Dim c1 As ColumnHeader = LST_Copy.Columns.Add("Punkt")
                    c1.Width = LST_Copy.Width
                End If

                ' Trimming the whole text drops leading and trailing blank lines and makes a
                ' whitespace-only file count as empty.
                Dim ts As String = My.Computer.FileSystem.ReadAllText(FullFileName).Trim
                If ts.Trim.Length > 0 Then
                    ' Splits on CR+LF as well as bare LF line ends.
                    Dim tsa() As String = Split(ts.Replace(vbCrLf, vbLf), vbLf)
                    For Each t1 As String In tsa
                        ' Lines that are only whitespace are skipped. Kept lines keep their own
                        ' spacing.
                        If t1.Trim.Length > 0 Then
                            LST_OrigFile.Items.Add(t1)
                        End If
                    Next
                Else
                    ErrDescr = "Gewählte Datei '" & FullFileName & "' enthält keine Daten"
                    Call TORTERIOTools.TORTERIOMessaging.MessageAdd(ErrDescr, "TORTERIO.HMap.F_AsciiImport_PntSelect.Init")
                    mResult = False
                End If
            Catch ex As Exception
                ErrDescr = "Gewählte Datei '" & FullFileName & "' nicht zugreifbar"
                Call TORTERIOTools.TORTERIOMessaging.MessageAdd(ErrDescr, "TORTERIO.HMap.F_AsciiImport_PntSelect.Init")
                mResult = False
            End Try
        End If

        Return mResult
    End Function
    Private Sub F_AsciiImport_PntSelect_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' For example, a form 800 wide with a panel 100 wide gives 400 - 50 = 350.
        LST_OrigFile.Width = Me.Width / 2 - PAN_Cmd1.Width / 2
        ' These guards matter because Resize can fire before Init has created the columns.
        If LST_OrigFile.Columns.Count > 0 Then
            LST_OrigFile.Columns(0).Width = LST_OrigFile.Width
        End If
        If LST_Copy.Columns.Count > 0 Then
            LST_Copy.Columns(0).Width = LST_Copy.Width
        End If
    End Sub
End Class
