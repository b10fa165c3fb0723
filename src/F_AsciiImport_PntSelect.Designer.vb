<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_AsciiImport_PntSelect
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
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LST_Copy = New System.Windows.Forms.ListView()
        Me.PAN_Cmd1 = New System.Windows.Forms.Panel()
        Me.CMD_BackToOrig = New System.Windows.Forms.Button()
        Me.CMD_OrigToCopy = New System.Windows.Forms.Button()
        Me.LST_OrigFile = New System.Windows.Forms.ListView()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.PAN_Cmd1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CMD_Cancel)
        Me.Panel1.Controls.Add(Me.CMD_OK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 561)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(623, 25)
        Me.Panel1.TabIndex = 0
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Cancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(0, 2)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(141, 22)
        Me.CMD_Cancel.TabIndex = 3
        Me.CMD_Cancel.Text = "Abbruch"
        Me.CMD_Cancel.UseVisualStyleBackColor = True
        '
        'CMD_OK
        '
        Me.CMD_OK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OK.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_OK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_OK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OK.Location = New System.Drawing.Point(143, 2)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(480, 22)
        Me.CMD_OK.TabIndex = 2
        Me.CMD_OK.Text = "IMPORT"
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LST_Copy)
        Me.Panel2.Controls.Add(Me.PAN_Cmd1)
        Me.Panel2.Controls.Add(Me.LST_OrigFile)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(623, 561)
        Me.Panel2.TabIndex = 1
        '
        'LST_Copy
        '
        Me.LST_Copy.AutoArrange = False
        Me.LST_Copy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LST_Copy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LST_Copy.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LST_Copy.FullRowSelect = True
        Me.LST_Copy.GridLines = True
        Me.LST_Copy.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LST_Copy.HideSelection = False
        Me.LST_Copy.Location = New System.Drawing.Point(341, 0)
        Me.LST_Copy.Name = "LST_Copy"
        Me.LST_Copy.ShowGroups = False
        Me.LST_Copy.Size = New System.Drawing.Size(282, 561)
        Me.LST_Copy.TabIndex = 2
        Me.LST_Copy.UseCompatibleStateImageBehavior = False
        Me.LST_Copy.View = System.Windows.Forms.View.Details
        '
        'PAN_Cmd1
        '
        Me.PAN_Cmd1.Controls.Add(Me.CMD_BackToOrig)
        Me.PAN_Cmd1.Controls.Add(Me.CMD_OrigToCopy)
        Me.PAN_Cmd1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_Cmd1.Location = New System.Drawing.Point(291, 0)
        Me.PAN_Cmd1.Name = "PAN_Cmd1"
        Me.PAN_Cmd1.Size = New System.Drawing.Size(50, 561)
        Me.PAN_Cmd1.TabIndex = 1
        '
        'CMD_BackToOrig
        '
        Me.CMD_BackToOrig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_BackToOrig.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_BackToOrig.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_BackToOrig.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_BackToOrig.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_BackToOrig.Location = New System.Drawing.Point(2, 26)
        Me.CMD_BackToOrig.Name = "CMD_BackToOrig"
        Me.CMD_BackToOrig.Size = New System.Drawing.Size(46, 22)
        Me.CMD_BackToOrig.TabIndex = 1
        Me.CMD_BackToOrig.Text = "<<<<"
        Me.CMD_BackToOrig.UseVisualStyleBackColor = True
        '
        'CMD_OrigToCopy
        '
        Me.CMD_OrigToCopy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_OrigToCopy.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_OrigToCopy.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_OrigToCopy.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_OrigToCopy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OrigToCopy.Location = New System.Drawing.Point(2, 2)
        Me.CMD_OrigToCopy.Name = "CMD_OrigToCopy"
        Me.CMD_OrigToCopy.Size = New System.Drawing.Size(46, 22)
        Me.CMD_OrigToCopy.TabIndex = 0
        Me.CMD_OrigToCopy.Text = ">>>>"
        Me.CMD_OrigToCopy.UseVisualStyleBackColor = True
        '
        'LST_OrigFile
        '
        Me.LST_OrigFile.AutoArrange = False
        Me.LST_OrigFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LST_OrigFile.Dock = System.Windows.Forms.DockStyle.Left
        Me.LST_OrigFile.Font = New System.Drawing.Font("Lucida Console", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LST_OrigFile.FullRowSelect = True
        Me.LST_OrigFile.GridLines = True
        Me.LST_OrigFile.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LST_OrigFile.HideSelection = False
        Me.LST_OrigFile.Location = New System.Drawing.Point(0, 0)
        Me.LST_OrigFile.Name = "LST_OrigFile"
        Me.LST_OrigFile.ShowGroups = False
        Me.LST_OrigFile.Size = New System.Drawing.Size(291, 561)
        Me.LST_OrigFile.TabIndex = 0
        Me.LST_OrigFile.UseCompatibleStateImageBehavior = False
        Me.LST_OrigFile.View = System.Windows.Forms.View.Details
        '
        'F_AsciiImport_PntSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(623, 586)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "F_AsciiImport_PntSelect"
        Me.Text = "HMap AsciiImport PntFilter"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.PAN_Cmd1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents LST_OrigFile As System.Windows.Forms.ListView
    Friend WithEvents LST_Copy As System.Windows.Forms.ListView
    Friend WithEvents PAN_Cmd1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_OrigToCopy As System.Windows.Forms.Button
    Friend WithEvents CMD_BackToOrig As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
End Class
