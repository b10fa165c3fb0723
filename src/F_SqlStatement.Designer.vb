<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_SqlStatement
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
    Me.components = New System.ComponentModel.Container()
    Me.TXT_SQLStatement = New System.Windows.Forms.TextBox()
    Me.PAN_01_Statement = New System.Windows.Forms.Panel()
    Me.L_01_SqlStatement = New System.Windows.Forms.Label()
    Me.COMB_SQLStatementExecute = New System.Windows.Forms.Button()
    Me.PAN_SaveCancel = New System.Windows.Forms.Panel()
    Me.CMD_Save = New System.Windows.Forms.Button()
    Me.CMD_Cancel = New System.Windows.Forms.Button()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.Splitter1 = New System.Windows.Forms.Splitter()
    Me.PAN_DbResult = New System.Windows.Forms.Panel()
    Me.DGV_01 = New System.Windows.Forms.DataGridView()
    Me.CMD_ResetSQL = New System.Windows.Forms.Button()
    Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
    Me.PAN_01_Statement.SuspendLayout()
    Me.PAN_SaveCancel.SuspendLayout()
    Me.PAN_DbResult.SuspendLayout()
    CType(Me.DGV_01, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'TXT_SQLStatement
    '
    Me.TXT_SQLStatement.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.TXT_SQLStatement.Location = New System.Drawing.Point(1, 19)
    Me.TXT_SQLStatement.Multiline = True
    Me.TXT_SQLStatement.Name = "TXT_SQLStatement"
    Me.TXT_SQLStatement.Size = New System.Drawing.Size(773, 43)
    Me.TXT_SQLStatement.TabIndex = 1
    Me.TTMain.SetToolTip(Me.TXT_SQLStatement, "SQL Statement to query")
    '
    'PAN_01_Statement
    '
    Me.PAN_01_Statement.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.PAN_01_Statement.Controls.Add(Me.COMB_SQLStatementExecute)
    Me.PAN_01_Statement.Controls.Add(Me.L_01_SqlStatement)
    Me.PAN_01_Statement.Controls.Add(Me.TXT_SQLStatement)
    Me.PAN_01_Statement.Dock = System.Windows.Forms.DockStyle.Top
    Me.PAN_01_Statement.Location = New System.Drawing.Point(0, 0)
    Me.PAN_01_Statement.MinimumSize = New System.Drawing.Size(0, 65)
    Me.PAN_01_Statement.Name = "PAN_01_Statement"
    Me.PAN_01_Statement.Size = New System.Drawing.Size(810, 65)
    Me.PAN_01_Statement.TabIndex = 2
    '
    'L_01_SqlStatement
    '
    Me.L_01_SqlStatement.BackColor = System.Drawing.SystemColors.ControlDark
    Me.L_01_SqlStatement.Dock = System.Windows.Forms.DockStyle.Top
    Me.L_01_SqlStatement.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.L_01_SqlStatement.ForeColor = System.Drawing.SystemColors.InactiveBorder
    Me.L_01_SqlStatement.Location = New System.Drawing.Point(0, 0)
    Me.L_01_SqlStatement.Margin = New System.Windows.Forms.Padding(0)
    Me.L_01_SqlStatement.Name = "L_01_SqlStatement"
    Me.L_01_SqlStatement.Size = New System.Drawing.Size(808, 18)
    Me.L_01_SqlStatement.TabIndex = 2
    Me.L_01_SqlStatement.Text = "SQL Statement:"
    '
    'COMB_SQLStatementExecute
    '
    Me.COMB_SQLStatementExecute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.COMB_SQLStatementExecute.BackgroundImage = Global.TORTERIO.HMap.My.Resources.Resources.update
    Me.COMB_SQLStatementExecute.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
    Me.COMB_SQLStatementExecute.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.COMB_SQLStatementExecute.Location = New System.Drawing.Point(775, 31)
    Me.COMB_SQLStatementExecute.Name = "COMB_SQLStatementExecute"
    Me.COMB_SQLStatementExecute.Size = New System.Drawing.Size(32, 31)
    Me.COMB_SQLStatementExecute.TabIndex = 30
    Me.TTMain.SetToolTip(Me.COMB_SQLStatementExecute, "refresh DB-View")
    Me.COMB_SQLStatementExecute.UseVisualStyleBackColor = True
    '
    'PAN_SaveCancel
    '
    Me.PAN_SaveCancel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.PAN_SaveCancel.Controls.Add(Me.CMD_ResetSQL)
    Me.PAN_SaveCancel.Controls.Add(Me.CMD_Cancel)
    Me.PAN_SaveCancel.Controls.Add(Me.CMD_Save)
    Me.PAN_SaveCancel.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PAN_SaveCancel.Location = New System.Drawing.Point(0, 455)
    Me.PAN_SaveCancel.Name = "PAN_SaveCancel"
    Me.PAN_SaveCancel.Size = New System.Drawing.Size(810, 28)
    Me.PAN_SaveCancel.TabIndex = 3
    '
    'CMD_Save
    '
    Me.CMD_Save.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CMD_Save.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.CMD_Save.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.CMD_Save.Location = New System.Drawing.Point(578, 1)
    Me.CMD_Save.Name = "CMD_Save"
    Me.CMD_Save.Size = New System.Drawing.Size(229, 24)
    Me.CMD_Save.TabIndex = 0
    Me.CMD_Save.Text = "OK / Save"
    Me.TTMain.SetToolTip(Me.CMD_Save, "Close dialog with saving the SQL-Statement as new setting.")
    Me.CMD_Save.UseVisualStyleBackColor = True
    '
    'CMD_Cancel
    '
    Me.CMD_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.CMD_Cancel.Location = New System.Drawing.Point(469, 1)
    Me.CMD_Cancel.Name = "CMD_Cancel"
    Me.CMD_Cancel.Size = New System.Drawing.Size(108, 24)
    Me.CMD_Cancel.TabIndex = 1
    Me.CMD_Cancel.Text = "Cancel"
    Me.TTMain.SetToolTip(Me.CMD_Cancel, "Cancel and close dialog")
    Me.CMD_Cancel.UseVisualStyleBackColor = True
    '
    'Panel1
    '
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.Panel1.Location = New System.Drawing.Point(0, 452)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(810, 3)
    Me.Panel1.TabIndex = 4
    '
    'Splitter1
    '
    Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
    Me.Splitter1.Location = New System.Drawing.Point(0, 65)
    Me.Splitter1.Name = "Splitter1"
    Me.Splitter1.Size = New System.Drawing.Size(810, 3)
    Me.Splitter1.TabIndex = 5
    Me.Splitter1.TabStop = False
    '
    'PAN_DbResult
    '
    Me.PAN_DbResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.PAN_DbResult.Controls.Add(Me.DGV_01)
    Me.PAN_DbResult.Dock = System.Windows.Forms.DockStyle.Fill
    Me.PAN_DbResult.Location = New System.Drawing.Point(0, 68)
    Me.PAN_DbResult.Name = "PAN_DbResult"
    Me.PAN_DbResult.Size = New System.Drawing.Size(810, 384)
    Me.PAN_DbResult.TabIndex = 6
    '
    'DGV_01
    '
    Me.DGV_01.AllowUserToAddRows = False
    Me.DGV_01.AllowUserToDeleteRows = False
    Me.DGV_01.AllowUserToResizeRows = False
    Me.DGV_01.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.DGV_01.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.DGV_01.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
    Me.DGV_01.Location = New System.Drawing.Point(1, 1)
    Me.DGV_01.MultiSelect = False
    Me.DGV_01.Name = "DGV_01"
    Me.DGV_01.ReadOnly = True
    Me.DGV_01.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
    Me.DGV_01.Size = New System.Drawing.Size(773, 380)
    Me.DGV_01.TabIndex = 8
    '
    'CMD_ResetSQL
    '
    Me.CMD_ResetSQL.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CMD_ResetSQL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.CMD_ResetSQL.Location = New System.Drawing.Point(1, 1)
    Me.CMD_ResetSQL.Name = "CMD_ResetSQL"
    Me.CMD_ResetSQL.Size = New System.Drawing.Size(108, 24)
    Me.CMD_ResetSQL.TabIndex = 2
    Me.CMD_ResetSQL.Text = "Reset SQL"
    Me.TTMain.SetToolTip(Me.CMD_ResetSQL, "reset the SQL-Statement to it's default setting.")
    Me.CMD_ResetSQL.UseVisualStyleBackColor = True
    Me.CMD_ResetSQL.Visible = False
    '
    'F_SqlStatement
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(810, 483)
    Me.Controls.Add(Me.PAN_DbResult)
    Me.Controls.Add(Me.Splitter1)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.PAN_SaveCancel)
    Me.Controls.Add(Me.PAN_01_Statement)
    Me.MinimumSize = New System.Drawing.Size(450, 235)
    Me.Name = "F_SqlStatement"
    Me.Text = "SqlStatement Test / Set"
    Me.PAN_01_Statement.ResumeLayout(False)
    Me.PAN_01_Statement.PerformLayout()
    Me.PAN_SaveCancel.ResumeLayout(False)
    Me.PAN_DbResult.ResumeLayout(False)
    CType(Me.DGV_01, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents TXT_SQLStatement As System.Windows.Forms.TextBox
  Friend WithEvents PAN_01_Statement As System.Windows.Forms.Panel
  Friend WithEvents L_01_SqlStatement As System.Windows.Forms.Label
  Friend WithEvents COMB_SQLStatementExecute As System.Windows.Forms.Button
  Friend WithEvents PAN_SaveCancel As System.Windows.Forms.Panel
  Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
  Friend WithEvents CMD_Save As System.Windows.Forms.Button
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
  Friend WithEvents PAN_DbResult As System.Windows.Forms.Panel
  Friend WithEvents DGV_01 As System.Windows.Forms.DataGridView
  Friend WithEvents TTMain As System.Windows.Forms.ToolTip
  Friend WithEvents CMD_ResetSQL As System.Windows.Forms.Button
End Class
