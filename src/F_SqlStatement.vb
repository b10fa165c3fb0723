' Lets a user edit an SQL statement in a text box, run it into a grid, and restore a default set
' by the caller. The reset button appears only after a non-blank default is assigned. A run
' records the last message ID first, so only messages raised by filling the grid are shown.
Option Explicit On
Option Infer Off

Imports TORTERIO.TORTERIOTools.TORTERIOMessaging
Imports System.Windows.Forms

Public Class F_SqlStatement
  Private pSqlStatementDefault As String = ""

  Public Property SQLStatementUser() As String
    Get
      Return TXT_SQLStatement.Text
    End Get
    Set(ByVal value As String)
      TXT_SQLStatement.Text = value
    End Set
  End Property
  Public Property SQLStatementDefault() As String
    Get
      Return pSqlStatementDefault
    End Get
    Set(ByVal value As String)
      ' Blank or null values are ignored, so an earlier default and the visible reset button stay
      ' as they were.
      If (Not String.IsNullOrWhiteSpace(value)) Then
        pSqlStatementDefault = value
        CMD_ResetSQL.Visible = True
      End If
    End Set
  End Property
  Public Property SQLStatementHelpText() As String
    Get
      Return Me.TTMain.GetToolTip(Me.TXT_SQLStatement)
    End Get
    Set(ByVal value As String)
      If (Not String.IsNullOrWhiteSpace(value)) Then
        Me.TTMain.SetToolTip(Me.TXT_SQLStatement, value)
      End If
    End Set
  End Property

#Region "testSqlStatement"
  Private Sub COMB_SQLStatementExecute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles COMB_SQLStatementExecute.Click
    Dim M_ID As Long = MessagesLastID(MsgTypes.All)
    ValisDbConnect.fillDGV(TXT_SQLStatement.Text, DGV_01, "", False, False, True)
    ' A higher last ID means the run logged new messages, which are shown starting after the saved
    ' ID.
    If M_ID < MessagesLastID(MsgTypes.All) Then
      MessagesShow(M_ID, MsgTypes.All, Nothing, True, False)
    End If
  End Sub

#End Region
  Private Sub CMD_ResetSQL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMD_ResetSQL.Click
    TXT_SQLStatement.Text = pSqlStatementDefault
  End Sub
End Class
