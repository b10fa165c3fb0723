<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_HMapConfig
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PAN_DistTop = New System.Windows.Forms.Panel()
        Me.PAN_Main = New System.Windows.Forms.Panel()
        Me.PG_HMapProperties = New System.Windows.Forms.PropertyGrid()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CMD_ConfigImportFromFile = New System.Windows.Forms.Button()
        Me.CMD_ConfigExportToFile = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.COMB_HMapProperties = New System.Windows.Forms.ComboBox()
        Me.PAN_Main.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_DistTop
        '
        Me.PAN_DistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DistTop.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DistTop.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_DistTop.Name = "PAN_DistTop"
        Me.PAN_DistTop.Size = New System.Drawing.Size(459, 5)
        Me.PAN_DistTop.TabIndex = 4
        '
        'PAN_Main
        '
        Me.PAN_Main.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_Main.Controls.Add(Me.PG_HMapProperties)
        Me.PAN_Main.Controls.Add(Me.Panel3)
        Me.PAN_Main.Controls.Add(Me.Panel2)
        Me.PAN_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_Main.Location = New System.Drawing.Point(0, 5)
        Me.PAN_Main.Name = "PAN_Main"
        Me.PAN_Main.Size = New System.Drawing.Size(459, 535)
        Me.PAN_Main.TabIndex = 5
        '
        'PG_HMapProperties
        '
        Me.PG_HMapProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_HMapProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PG_HMapProperties.Location = New System.Drawing.Point(0, 24)
        Me.PG_HMapProperties.Name = "PG_HMapProperties"
        Me.PG_HMapProperties.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_HMapProperties.Size = New System.Drawing.Size(457, 483)
        Me.PG_HMapProperties.TabIndex = 7
        Me.PG_HMapProperties.ToolbarVisible = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.CMD_ConfigImportFromFile)
        Me.Panel3.Controls.Add(Me.CMD_ConfigExportToFile)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 507)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(457, 26)
        Me.Panel3.TabIndex = 8
        '
        'CMD_ConfigImportFromFile
        '
        Me.CMD_ConfigImportFromFile.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_ConfigImportFromFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_ConfigImportFromFile.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CMD_ConfigImportFromFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_ConfigImportFromFile.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_ConfigImportFromFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_ConfigImportFromFile.Location = New System.Drawing.Point(233, 0)
        Me.CMD_ConfigImportFromFile.Name = "CMD_ConfigImportFromFile"
        Me.CMD_ConfigImportFromFile.Size = New System.Drawing.Size(224, 26)
        Me.CMD_ConfigImportFromFile.TabIndex = 20
        Me.CMD_ConfigImportFromFile.Text = "Eigenschaften importieren"
        Me.CMD_ConfigImportFromFile.UseVisualStyleBackColor = False
        '
        'CMD_ConfigExportToFile
        '
        Me.CMD_ConfigExportToFile.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_ConfigExportToFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_ConfigExportToFile.Dock = System.Windows.Forms.DockStyle.Left
        Me.CMD_ConfigExportToFile.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_ConfigExportToFile.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_ConfigExportToFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_ConfigExportToFile.Location = New System.Drawing.Point(0, 0)
        Me.CMD_ConfigExportToFile.Name = "CMD_ConfigExportToFile"
        Me.CMD_ConfigExportToFile.Size = New System.Drawing.Size(233, 26)
        Me.CMD_ConfigExportToFile.TabIndex = 19
        Me.CMD_ConfigExportToFile.Text = "Eigenschaften exportieren"
        Me.CMD_ConfigExportToFile.UseVisualStyleBackColor = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(1)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(457, 24)
        Me.Panel2.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Eigenschaften:"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.COMB_HMapProperties)
        Me.Panel1.Location = New System.Drawing.Point(88, 1)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(368, 20)
        Me.Panel1.TabIndex = 5
        '
        'COMB_HMapProperties
        '
        Me.COMB_HMapProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapProperties.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapProperties.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapProperties.FormattingEnabled = True
        Me.COMB_HMapProperties.IntegralHeight = False
        Me.COMB_HMapProperties.ItemHeight = 13
        Me.COMB_HMapProperties.Items.AddRange(New Object() {"allgemein", "Symbole", "Signatur", "Bemassung", "Geländemodell", "Profile/Schnitte", "Verkehr", "Verkehr - Datenbankinterface"})
        Me.COMB_HMapProperties.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapProperties.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapProperties.Name = "COMB_HMapProperties"
        Me.COMB_HMapProperties.Size = New System.Drawing.Size(366, 21)
        Me.COMB_HMapProperties.TabIndex = 0
        '
        'UC_HMapConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PAN_Main)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UC_HMapConfig"
        Me.Size = New System.Drawing.Size(459, 540)
        Me.PAN_Main.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PAN_DistTop As System.Windows.Forms.Panel
    Friend WithEvents PAN_Main As System.Windows.Forms.Panel
    Friend WithEvents PG_HMapProperties As System.Windows.Forms.PropertyGrid
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents COMB_HMapProperties As System.Windows.Forms.ComboBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents CMD_ConfigImportFromFile As System.Windows.Forms.Button
    Friend WithEvents CMD_ConfigExportToFile As System.Windows.Forms.Button
End Class
