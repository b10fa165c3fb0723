Imports System
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_HMapAG_About
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TXT_ABOUT1 = New System.Windows.Forms.TextBox()
        Me.CMD_OkCLose = New System.Windows.Forms.Button()
        Me.TXT_About2 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TXT_ABOUT1
        '
        Me.TXT_ABOUT1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_ABOUT1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_ABOUT1.Location = New System.Drawing.Point(2, 2)
        Me.TXT_ABOUT1.Multiline = True
        Me.TXT_ABOUT1.Name = "TXT_ABOUT1"
        Me.TXT_ABOUT1.ReadOnly = True
        Me.TXT_ABOUT1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_ABOUT1.Size = New System.Drawing.Size(350, 179)
        Me.TXT_ABOUT1.TabIndex = 0
        '
        'CMD_OkCLose
        '
        Me.CMD_OkCLose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OkCLose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OkCLose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OkCLose.Location = New System.Drawing.Point(561, 182)
        Me.CMD_OkCLose.Name = "CMD_OkCLose"
        Me.CMD_OkCLose.Size = New System.Drawing.Size(142, 26)
        Me.CMD_OkCLose.TabIndex = 1
        Me.CMD_OkCLose.Text = "OK / Schließen"
        Me.CMD_OkCLose.UseVisualStyleBackColor = True
        '
        'TXT_About2
        '
        Me.TXT_About2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_About2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_About2.Location = New System.Drawing.Point(353, 2)
        Me.TXT_About2.Multiline = True
        Me.TXT_About2.Name = "TXT_About2"
        Me.TXT_About2.ReadOnly = True
        Me.TXT_About2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_About2.Size = New System.Drawing.Size(350, 179)
        Me.TXT_About2.TabIndex = 2
        '
        'F_HMapAG_About
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(704, 209)
        Me.Controls.Add(Me.TXT_About2)
        Me.Controls.Add(Me.CMD_OkCLose)
        Me.Controls.Add(Me.TXT_ABOUT1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "F_HMapAG_About"
        Me.Text = "ABOUT"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_ABOUT1 As System.Windows.Forms.TextBox
    Friend WithEvents CMD_OkCLose As System.Windows.Forms.Button
    Friend WithEvents TXT_About2 As System.Windows.Forms.TextBox
End Class
