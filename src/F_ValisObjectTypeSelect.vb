''' <summary>
''' Lets the user pick one DbData entry by its table name in a modal list and returns it, or Nothing
''' unless the dialog ends with OK and an item is selected; the form is disposed before returning.
''' </summary>
Public Class F_ValisObjectTypeSelect


  Public Shared Function showForm(ByRef DataOnObject As Dictionary(Of String, HMapValis2.HMapValis_DbData)) As HMapValis2.HMapValis_DbData
    Dim rv As HMapValis2.HMapValis_DbData = Nothing

    Dim myBox As New F_ValisObjectTypeSelect

    For Each valisObj As HMapValis2.HMapValis_DbData In DataOnObject.Values
      myBox.LSTBox.Items.Add(valisObj.DbDataTableName)
    Next

    '' Modaler Dialog:
      Dim vDialogResult As System.Windows.Forms.DialogResult
    vDialogResult = Bricscad.ApplicationServices.Application.ShowModalDialog(myBox)

    If vDialogResult = System.Windows.Forms.DialogResult.OK Then
      If myBox.LSTBox.SelectedItem IsNot Nothing Then

        ' The match is by name, so when table names repeat, the first value enumerated wins.
        For Each valisObj As HMapValis2.HMapValis_DbData In DataOnObject.Values
            If valisObj.DbDataTableName = myBox.LSTBox.SelectedItem.ToString Then
              rv = valisObj
              Exit For
            End If
          Next
        End If
      Else
        rv = Nothing
      End If


      '' Alles plätten ...
      If myBox IsNot Nothing AndAlso Not myBox.IsDisposed Then
        myBox.Dispose()
      End If
    Return rv
  End Function

End Class
