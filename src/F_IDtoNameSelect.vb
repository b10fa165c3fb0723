' A modal property-grid editor that lets the user pick an entry from a filterable grid and stores
' the choice as text of the form "name (ID)". EditValue creates the dialog, chooses a DataTable
' source from the property's name and puts it in the form's Tag. It then applies the current
' filter text and preselects the row whose ID was parsed from the existing value. setFilter
' rebinds the grid from the Tag table whenever the filter box changes, so Tag must be set before
' any filtering. TextToPG builds the stored text and TextFromPG parses it.
Imports TORTERIO.TORTERIOTools

Partial Public Class F_IDtoNameSelect
    Inherits Form

    Public Class DGVSelect
        Inherits System.Drawing.Design.UITypeEditor

        Public Shared Property FilterString As String = ""
        Public Overrides Function GetEditStyle(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.Drawing.Design.UITypeEditorEditStyle

            ' Modal style makes the property grid offer a button that opens EditValue.
            Return Drawing.Design.UITypeEditorEditStyle.Modal
        End Function

        Public Overrides Function EditValue(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            Dim RetVal As Object = Nothing
            Dim AppForm As F_IDtoNameSelect = Nothing

            Try
                ' If construction fails, AppForm stays Nothing and the error branch below runs
                ' instead.
                AppForm = New F_IDtoNameSelect
            Catch ex As Exception
            End Try

            If AppForm IsNot Nothing AndAlso AppForm.DGV_Values.SelectedRows IsNot Nothing Then
                Dim dt As DataTable = Nothing
                Dim propName As String = context.PropertyDescriptor.Name
                ' ToUpper with a wildcard Like pattern makes the match case-insensitive, so a name
                ' such as "ActiveLayerName" uses the layer list; any other name leaves dt Nothing.
                If propName.ToUpper Like "*LAYERNAME*" Then
                    dt = ValisEnvironmentContent.getLayerNames
                Else
                    'Default aber werfen als fehler
                    TORTERIOMessaging.MessageAdd2("Unbekannter Listtyp für Eigenschaft - " & propName)
                End If

                'Notwendige Tags anlegen
                If dt IsNot Nothing Then
                    ' setFilter reads its rows from Tag, so this assignment must come before the
                    ' filter is applied.
                    AppForm.Tag = dt 'Listenquelle übergeben
                    Dim iSelID As Integer = -1
                    If value IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(value.ToString()) Then
                        ' For a stored value "Roads (12)", slot 0 of the parsed array gives iSelID
                        ' = 12.
                        Dim objText() As Object = TextFromPG(value.ToString)
                        iSelID = CType(objText(0), Integer)
                    End If

                    setFilter(AppForm)
                    If iSelID >= 0 Then
                        setSelectedRow(AppForm, iSelID)
                    End If

                    ' Show the form as a modal dialog box. When the user clicks OK, pass 
                    ' the UI type editor the value from the form. When the user clicks 
                    ' Cancel, pass the UI type editor the original value (value).
                    Dim dr As DialogResult = AppForm.ShowDialog()
                    ' Cancel, or OK with no selected row, falls back to the base editor, which
                    ' keeps the original value.
                    If dr <> DialogResult.OK OrElse AppForm.DGV_Values.SelectedRows.Count = 0 Then
                        RetVal = MyBase.EditValue(context, provider, value)
                    Else
                        Dim dgvr As DataGridViewRow = AppForm.DGV_Values.SelectedRows(0)
                        ' Column 0 is taken as the display text and column 1 as the ID.
                        Dim DisplayText As String = dgvr.Cells(0).Value.ToString
                        Dim ID As Integer = CInt(dgvr.Cells(1).Value.ToString)
                        RetVal = TextToPG(ID, DisplayText)
                    End If
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Keine Datenquelle für '" & propName & "'")
                    RetVal = value
                End If
            Else
                MsgBox("Fehler beim Öffnen des Editors (Neustart scheint erforderlich)")
                RetVal = MyBase.EditValue(context, provider, value)
            End If

            If AppForm IsNot Nothing Then AppForm.Dispose()
            Return RetVal
        End Function
        Public Shared Function TextToPG(ID As Integer, Value As String) As String
            ' For example, ID 12 and "Roads" give "Roads (12)".
            Return Value & " (" & ID.ToString & ")"
        End Function

        Public Shared Function TextFromPG(Str As String) As Object()
            Dim RetVal(0 To 1) As Object

            ' With parentheses, slot 0 is the ID from between them and slot 1 the name before "(";
            ' otherwise only slot 0 is filled and slot 1 stays Nothing.
            If Str.Contains("(") AndAlso Str.Contains(")") Then
                Dim ID As String = TORTERIOString.TORTERIO_StringPart2(Str, 0, "(", ")")
                RetVal(0) = CInt(ID)
                RetVal(1) = TORTERIOString.TORTERIO_StringPart(Str, , "(").Trim
            Else
                Dim ID As String = TORTERIOString.TORTERIO_StringPart(Str, , "(").Trim()
                RetVal(0) = CInt(ID)
            End If

            Return RetVal
        End Function

        Friend Shared Sub setFilter(ByRef AppForm As F_IDtoNameSelect)

            If AppForm IsNot Nothing AndAlso AppForm.Tag IsNot Nothing Then

                AppForm.DGV_Values.SuspendLayout()

                Dim srcStr As String = AppForm.TXT_FilterStr.Text
                Dim srcFilter As String = ""
                Try
                    ' Empty text matches everything, text containing * or ? is used as its own
                    ' pattern, and plain text is wrapped, so "road" becomes "*ROAD*".
                    If String.IsNullOrWhiteSpace(srcStr) Then
                        srcFilter = "*"
                    ElseIf srcStr.Contains("*") OrElse srcStr.Contains("?") Then
                        srcFilter = srcStr.ToUpper()
                    Else : srcFilter = "*" & srcStr.ToUpper() & "*"
                    End If

                    ' Both the VALUE column and the pattern are upper-cased, so filtering ignores
                    ' case.
                    Dim results As EnumerableRowCollection(Of DataRow) = From row0 As DataRow In DirectCast(AppForm.Tag, DataTable) _
                Where row0.Field(Of String)("VALUE").ToString.ToUpper Like srcFilter
                    ' CopyToDataTable throws when no rows match; the Catch then leaves the
                    ' previous binding on the grid.
                    Dim dataView As DataTable = results.CopyToDataTable
                    Dim bsrc As New BindingSource()
                    bsrc.DataSource = dataView
                    AppForm.DGV_Values.DataSource = bsrc
                Catch ex As Exception
                    Debug.Print("Kein gültiger Datensatz nach Filter gefunden")
                End Try

                AppForm.DGV_Values.ResumeLayout()
            End If

        End Sub

        Friend Shared Sub setSelectedRow(ByRef AppForm As F_IDtoNameSelect, ID As Integer)
            If AppForm.DGV_Values.Rows.Count > 0 Then
                For Each actRow As DataGridViewRow In AppForm.DGV_Values.Rows
                    ' The ID is compared with column 1. Setting CurrentCell selects that row and
                    ' scrolls it into view, and only the first match is used.
                    If actRow.Cells(1).Value = ID Then
                        AppForm.DGV_Values.CurrentCell = actRow.Cells(0)
                        Exit For
                    Else : Debug.Print("")
                    End If
                Next
            End If
        End Sub
    End Class

    Private Sub TXT_FilterStr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_FilterStr.TextChanged
        ' Each text change rebuilds the grid from the full table in Tag, not from the rows already
        ' filtered.
        DGVSelect.setFilter(Me)
    End Sub

End Class
