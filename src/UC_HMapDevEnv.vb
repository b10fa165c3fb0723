''' <summary>
''' Shows the assembly name and a major.minor.minor-revision version on load, and refreshes the
''' control when its size really changes.
''' </summary>
Public Class UC_HMapDevEnv

    Dim pPrevSize As New Size(0, 0)
    Private Sub DevEnv_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        TXT_DevEnv_AppName.Text = My.Application.Info.AssemblyName
        TXT_DevEnv_AppVersion.Text = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.MinorRevision.ToString

    End Sub

    Private Sub UC_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Comparing with the stored size limits Update to resizes that change the size.
        If Me.Size <> pPrevSize Then
            Me.Update()
            pPrevSize = Me.Size
        End If

    End Sub

    Public Sub myFinalize()

    End Sub

End Class
