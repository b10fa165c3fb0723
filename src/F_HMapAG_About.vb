' Fills the about box on load: one text box from assembly info, and a second with fixed vendor
' details only when a module setting is on.
Imports System
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Security.Permissions

Public Class F_HMapAG_About
    ''' <summary>
    ''' Ten spaces, which indent each value beneath its label.
    ''' </summary>
    Private Const myTAB As String = "          "

    Private Sub F_HMapAG_About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim s As String = ""
        s &= "Produkt: " & vbNewLine & myTAB & My.Application.Info.AssemblyName & vbNewLine
        ' Each " / " in the company name starts a new indented line.
        s &= "Firma: " & vbNewLine & myTAB & My.Application.Info.CompanyName.Replace(" / ", vbNewLine & myTAB) & vbNewLine
        s &= "Version: " & vbNewLine & myTAB & My.Application.Info.Version.ToString & vbNewLine
        s &= "Copyright: " & vbNewLine & vbTab & My.Application.Info.Copyright
        Me.TXT_ABOUT1.Text = s
        ' Puts the caret at the start with no text selected.
        Me.TXT_ABOUT1.Select(0, 0)

        ' When the setting is off, the second box keeps whatever text it already had.
        If My.Settings.ModuleUse_Autograf = True Then
            s = ""
            s &= "Produkt: " & vbNewLine & myTAB & "Autograf" & vbNewLine
            s &= "Firma: " & vbNewLine & myTAB & "Muster Kartografie GmbH" & vbNewLine & myTAB & "Musterweg 1" & vbNewLine & myTAB & "D-00000 Musterstadt" & vbNewLine & myTAB & "+49 000 0000000" & vbNewLine & myTAB & "info@kartografie.example" & vbNewLine
            s &= "Version: " & vbNewLine & myTAB & My.Application.Info.Version.ToString & vbNewLine
            Me.TXT_About2.Text = s
            Me.TXT_About2.Select(0, 0)
        End If
    End Sub
End Class
