<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_ValisObjectTypeSelect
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.CMD_OKStart = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LSTBox = New System.Windows.Forms.ListBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.CMD_Cancel)
        Me.Panel1.Controls.Add(Me.CMD_OKStart)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 161)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(388, 27)
        Me.Panel1.TabIndex = 15
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(1, 1)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(96, 23)
        Me.CMD_Cancel.TabIndex = 1
        Me.CMD_Cancel.Text = "Abbruch"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'CMD_OKStart
        '
        Me.CMD_OKStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OKStart.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OKStart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OKStart.Location = New System.Drawing.Point(202, 1)
        Me.CMD_OKStart.Name = "CMD_OKStart"
        Me.CMD_OKStart.Size = New System.Drawing.Size(183, 23)
        Me.CMD_OKStart.TabIndex = 0
        Me.CMD_OKStart.Text = "START"
        Me.CMD_OKStart.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 158)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(388, 3)
        Me.Panel2.TabIndex = 16
        '
        'LSTBox
        '
        Me.LSTBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LSTBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LSTBox.FormattingEnabled = True
        Me.LSTBox.Location = New System.Drawing.Point(0, 0)
        Me.LSTBox.Name = "LSTBox"
        Me.LSTBox.Size = New System.Drawing.Size(388, 158)
        Me.LSTBox.TabIndex = 17
        '
        'F_ValisObjectTypeSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(388, 188)
        Me.Controls.Add(Me.LSTBox)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "F_ValisObjectTypeSelect"
        Me.Text = "Objekttyp wählen"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

  End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OKStart As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LSTBox As System.Windows.Forms.ListBox
End Class
