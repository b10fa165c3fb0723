<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_BenuetzungsArten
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
        Me.COMB_BANUVersion = New System.Windows.Forms.ComboBox
        Me.PAN_GST_VON = New System.Windows.Forms.Panel
        Me.TXT_GDBCode_AUS = New System.Windows.Forms.TextBox
        Me.DGV_AUS = New System.Windows.Forms.DataGridView
        Me.FIG_NR = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.BEZ = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.GDB_CODE = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TXT_Nutzungssymbol_AUS = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.L_GST_VON = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.PAN_GST_ZU = New System.Windows.Forms.Panel
        Me.TXT_GDBCode_ZU = New System.Windows.Forms.TextBox
        Me.DGV_ZU = New System.Windows.Forms.DataGridView
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.BEZ2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TXT_Nutzungssymbol_ZU = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.L_GST_ZU = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.CMD_Cancel = New System.Windows.Forms.Button
        Me.CMD_OK = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TXT_Teilungsnummer = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.PAN_GST_VON.SuspendLayout()
        CType(Me.DGV_AUS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_GST_ZU.SuspendLayout()
        CType(Me.DGV_ZU, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'COMB_BANUVersion
        '
        Me.COMB_BANUVersion.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_BANUVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_BANUVersion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_BANUVersion.Items.AddRange(New Object() {"Version 1 (bis 2012)", "Version 2 (ab 2013)"})
        Me.COMB_BANUVersion.Location = New System.Drawing.Point(-1, -1)
        Me.COMB_BANUVersion.Name = "COMB_BANUVersion"
        Me.COMB_BANUVersion.Size = New System.Drawing.Size(145, 21)
        Me.COMB_BANUVersion.TabIndex = 0
        '
        'PAN_GST_VON
        '
        Me.PAN_GST_VON.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_GST_VON.Controls.Add(Me.TXT_GDBCode_AUS)
        Me.PAN_GST_VON.Controls.Add(Me.DGV_AUS)
        Me.PAN_GST_VON.Controls.Add(Me.TXT_Nutzungssymbol_AUS)
        Me.PAN_GST_VON.Controls.Add(Me.Label1)
        Me.PAN_GST_VON.Controls.Add(Me.L_GST_VON)
        Me.PAN_GST_VON.Controls.Add(Me.Label2)
        Me.PAN_GST_VON.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_GST_VON.Location = New System.Drawing.Point(0, 49)
        Me.PAN_GST_VON.Name = "PAN_GST_VON"
        Me.PAN_GST_VON.Size = New System.Drawing.Size(284, 267)
        Me.PAN_GST_VON.TabIndex = 0
        '
        'TXT_GDBCode_AUS
        '
        Me.TXT_GDBCode_AUS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_GDBCode_AUS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_GDBCode_AUS.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_GDBCode_AUS.Location = New System.Drawing.Point(100, 241)
        Me.TXT_GDBCode_AUS.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TXT_GDBCode_AUS.Name = "TXT_GDBCode_AUS"
        Me.TXT_GDBCode_AUS.Size = New System.Drawing.Size(180, 21)
        Me.TXT_GDBCode_AUS.TabIndex = 6
        '
        'DGV_AUS
        '
        Me.DGV_AUS.AllowUserToAddRows = False
        Me.DGV_AUS.AllowUserToDeleteRows = False
        Me.DGV_AUS.AllowUserToResizeRows = False
        Me.DGV_AUS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_AUS.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_AUS.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FIG_NR, Me.BEZ, Me.GDB_CODE})
        Me.DGV_AUS.Location = New System.Drawing.Point(4, 43)
        Me.DGV_AUS.Name = "DGV_AUS"
        Me.DGV_AUS.ReadOnly = True
        Me.DGV_AUS.RowHeadersVisible = False
        Me.DGV_AUS.Size = New System.Drawing.Size(276, 195)
        Me.DGV_AUS.TabIndex = 5
        '
        'FIG_NR
        '
        Me.FIG_NR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.FIG_NR.HeaderText = "FIG-NR"
        Me.FIG_NR.Name = "FIG_NR"
        Me.FIG_NR.ReadOnly = True
        Me.FIG_NR.Width = 5
        '
        'BEZ
        '
        Me.BEZ.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.BEZ.HeaderText = "Bezeichnung"
        Me.BEZ.Name = "BEZ"
        Me.BEZ.ReadOnly = True
        '
        'GDB_CODE
        '
        Me.GDB_CODE.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.GDB_CODE.HeaderText = "GDB-CODE"
        Me.GDB_CODE.Name = "GDB_CODE"
        Me.GDB_CODE.ReadOnly = True
        Me.GDB_CODE.Width = 5
        '
        'TXT_Nutzungssymbol_AUS
        '
        Me.TXT_Nutzungssymbol_AUS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Nutzungssymbol_AUS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Nutzungssymbol_AUS.Enabled = False
        Me.TXT_Nutzungssymbol_AUS.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_Nutzungssymbol_AUS.Location = New System.Drawing.Point(100, 20)
        Me.TXT_Nutzungssymbol_AUS.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TXT_Nutzungssymbol_AUS.Name = "TXT_Nutzungssymbol_AUS"
        Me.TXT_Nutzungssymbol_AUS.Size = New System.Drawing.Size(180, 21)
        Me.TXT_Nutzungssymbol_AUS.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Nutzungssymbol:"
        '
        'L_GST_VON
        '
        Me.L_GST_VON.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_GST_VON.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_GST_VON.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_GST_VON.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_GST_VON.Location = New System.Drawing.Point(0, 0)
        Me.L_GST_VON.Margin = New System.Windows.Forms.Padding(0)
        Me.L_GST_VON.Name = "L_GST_VON"
        Me.L_GST_VON.Size = New System.Drawing.Size(282, 18)
        Me.L_GST_VON.TabIndex = 2
        Me.L_GST_VON.Text = "Grundstück AUS"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(4, 243)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "GDBCode manuell:"
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(284, 49)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(4, 267)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'PAN_GST_ZU
        '
        Me.PAN_GST_ZU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_GST_ZU.Controls.Add(Me.TXT_GDBCode_ZU)
        Me.PAN_GST_ZU.Controls.Add(Me.DGV_ZU)
        Me.PAN_GST_ZU.Controls.Add(Me.TXT_Nutzungssymbol_ZU)
        Me.PAN_GST_ZU.Controls.Add(Me.Label3)
        Me.PAN_GST_ZU.Controls.Add(Me.Label4)
        Me.PAN_GST_ZU.Controls.Add(Me.L_GST_ZU)
        Me.PAN_GST_ZU.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_GST_ZU.Location = New System.Drawing.Point(288, 49)
        Me.PAN_GST_ZU.Name = "PAN_GST_ZU"
        Me.PAN_GST_ZU.Size = New System.Drawing.Size(333, 267)
        Me.PAN_GST_ZU.TabIndex = 2
        '
        'TXT_GDBCode_ZU
        '
        Me.TXT_GDBCode_ZU.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_GDBCode_ZU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_GDBCode_ZU.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_GDBCode_ZU.Location = New System.Drawing.Point(98, 241)
        Me.TXT_GDBCode_ZU.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TXT_GDBCode_ZU.Name = "TXT_GDBCode_ZU"
        Me.TXT_GDBCode_ZU.Size = New System.Drawing.Size(229, 21)
        Me.TXT_GDBCode_ZU.TabIndex = 11
        '
        'DGV_ZU
        '
        Me.DGV_ZU.AllowUserToAddRows = False
        Me.DGV_ZU.AllowUserToDeleteRows = False
        Me.DGV_ZU.AllowUserToResizeRows = False
        Me.DGV_ZU.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_ZU.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_ZU.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.BEZ2, Me.DataGridViewTextBoxColumn3})
        Me.DGV_ZU.Location = New System.Drawing.Point(2, 43)
        Me.DGV_ZU.Name = "DGV_ZU"
        Me.DGV_ZU.ReadOnly = True
        Me.DGV_ZU.RowHeadersVisible = False
        Me.DGV_ZU.Size = New System.Drawing.Size(325, 195)
        Me.DGV_ZU.TabIndex = 10
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.DataGridViewTextBoxColumn1.HeaderText = "FIG-NR"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        Me.DataGridViewTextBoxColumn1.Width = 5
        '
        'BEZ2
        '
        Me.BEZ2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.BEZ2.HeaderText = "Bezeichnung"
        Me.BEZ2.Name = "BEZ2"
        Me.BEZ2.ReadOnly = True
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.DataGridViewTextBoxColumn3.HeaderText = "GDB-CODE"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.ReadOnly = True
        Me.DataGridViewTextBoxColumn3.Width = 5
        '
        'TXT_Nutzungssymbol_ZU
        '
        Me.TXT_Nutzungssymbol_ZU.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Nutzungssymbol_ZU.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Nutzungssymbol_ZU.Enabled = False
        Me.TXT_Nutzungssymbol_ZU.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_Nutzungssymbol_ZU.Location = New System.Drawing.Point(98, 20)
        Me.TXT_Nutzungssymbol_ZU.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TXT_Nutzungssymbol_ZU.Name = "TXT_Nutzungssymbol_ZU"
        Me.TXT_Nutzungssymbol_ZU.Size = New System.Drawing.Size(229, 21)
        Me.TXT_Nutzungssymbol_ZU.TabIndex = 9
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(2, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(97, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Nutzungssymbol:"
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(2, 243)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 16)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "GDBCode manuell:"
        '
        'L_GST_ZU
        '
        Me.L_GST_ZU.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_GST_ZU.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_GST_ZU.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_GST_ZU.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_GST_ZU.Location = New System.Drawing.Point(0, 0)
        Me.L_GST_ZU.Margin = New System.Windows.Forms.Padding(0)
        Me.L_GST_ZU.Name = "L_GST_ZU"
        Me.L_GST_ZU.Size = New System.Drawing.Size(331, 18)
        Me.L_GST_ZU.TabIndex = 2
        Me.L_GST_ZU.Text = "Grundstück ZU"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.CMD_Cancel)
        Me.Panel1.Controls.Add(Me.CMD_OK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 316)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(621, 25)
        Me.Panel1.TabIndex = 3
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.COMB_BANUVersion)
        Me.Panel3.Location = New System.Drawing.Point(4, 2)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(145, 22)
        Me.Panel3.TabIndex = 5
        '
        'CMD_Cancel
        '
        Me.CMD_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CMD_Cancel.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Cancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightBlue
        Me.CMD_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Cancel.Location = New System.Drawing.Point(150, 2)
        Me.CMD_Cancel.Name = "CMD_Cancel"
        Me.CMD_Cancel.Size = New System.Drawing.Size(88, 22)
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
        Me.CMD_OK.Location = New System.Drawing.Point(239, 2)
        Me.CMD_OK.Name = "CMD_OK"
        Me.CMD_OK.Size = New System.Drawing.Size(380, 22)
        Me.CMD_OK.TabIndex = 2
        Me.CMD_OK.Text = "SPEICHERN"
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.TXT_Teilungsnummer)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(621, 45)
        Me.Panel2.TabIndex = 4
        '
        'TXT_Teilungsnummer
        '
        Me.TXT_Teilungsnummer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Teilungsnummer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Teilungsnummer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_Teilungsnummer.Location = New System.Drawing.Point(100, 20)
        Me.TXT_Teilungsnummer.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TXT_Teilungsnummer.Name = "TXT_Teilungsnummer"
        Me.TXT_Teilungsnummer.Size = New System.Drawing.Size(515, 21)
        Me.TXT_Teilungsnummer.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(4, 23)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(97, 16)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Teilungsnummer:"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Margin = New System.Windows.Forms.Padding(0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(619, 18)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = "Teilungsnummer"
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Location = New System.Drawing.Point(0, 45)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(621, 4)
        Me.Splitter2.TabIndex = 5
        Me.Splitter2.TabStop = False
        '
        'F_BenuetzungsArten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(621, 341)
        Me.Controls.Add(Me.PAN_GST_ZU)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.PAN_GST_VON)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "F_BenuetzungsArten"
        Me.Text = "TEILUNG (Nummer, Benutzungsart, Nutzung)"
        Me.PAN_GST_VON.ResumeLayout(False)
        Me.PAN_GST_VON.PerformLayout()
        CType(Me.DGV_AUS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_GST_ZU.ResumeLayout(False)
        Me.PAN_GST_ZU.PerformLayout()
        CType(Me.DGV_ZU, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents COMB_BANUVersion As System.Windows.Forms.ComboBox
    Friend WithEvents PAN_GST_VON As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents PAN_GST_ZU As System.Windows.Forms.Panel
    Friend WithEvents L_GST_VON As System.Windows.Forms.Label
    Friend WithEvents L_GST_ZU As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents DGV_AUS As System.Windows.Forms.DataGridView
    Friend WithEvents TXT_Nutzungssymbol_AUS As System.Windows.Forms.TextBox
    Friend WithEvents FIG_NR As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BEZ As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GDB_CODE As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TXT_GDBCode_AUS As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_GDBCode_ZU As System.Windows.Forms.TextBox
    Friend WithEvents DGV_ZU As System.Windows.Forms.DataGridView
    Friend WithEvents TXT_Nutzungssymbol_ZU As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TXT_Teilungsnummer As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BEZ2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
End Class
