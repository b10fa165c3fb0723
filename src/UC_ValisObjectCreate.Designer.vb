<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_ValisObjectCreate
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.PAN_Dist00 = New System.Windows.Forms.Panel()
        Me.TT_Main = New System.Windows.Forms.ToolTip(Me.components)
        Me.COMB_01_GisObjectType = New System.Windows.Forms.ComboBox()
        Me.COMB_02_DataType = New System.Windows.Forms.ComboBox()
        Me.PAN_01a_GisObjectType = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PAN_01_GisObjectTypeCOMBO = New System.Windows.Forms.Panel()
        Me.L_01_GisTypeSelect = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CMD_StartOK_GisOnly = New System.Windows.Forms.Button()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.CMD_OKStart = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.PAN_01b_GISProperties = New System.Windows.Forms.Panel()
        Me.PG_CreationPropsGIS = New System.Windows.Forms.PropertyGrid()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.PAN_02b_DataProperties = New System.Windows.Forms.Panel()
        Me.PG_CreationPropsDATA = New System.Windows.Forms.PropertyGrid()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PAN_01_GIS = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.PAN_02a_DataType = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PAN_02_DataTypeCOMBO = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PAN_02_Data = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.PAN_01a_GisObjectType.SuspendLayout
        Me.PAN_01_GisObjectTypeCOMBO.SuspendLayout
        Me.Panel1.SuspendLayout
        Me.PAN_01b_GISProperties.SuspendLayout
        Me.PAN_02b_DataProperties.SuspendLayout
        Me.PAN_01_GIS.SuspendLayout
        Me.PAN_02a_DataType.SuspendLayout
        Me.PAN_02_DataTypeCOMBO.SuspendLayout
        Me.PAN_02_Data.SuspendLayout
        Me.SuspendLayout
        '
        'PAN_Dist00
        '
        Me.PAN_Dist00.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.PAN_Dist00.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist00.Location = New System.Drawing.Point(0, 0)
        Me.PAN_Dist00.Name = "PAN_Dist00"
        Me.PAN_Dist00.Size = New System.Drawing.Size(518, 3)
        Me.PAN_Dist00.TabIndex = 12
        '
        'COMB_01_GisObjectType
        '
        Me.COMB_01_GisObjectType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.COMB_01_GisObjectType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_01_GisObjectType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_01_GisObjectType.FormattingEnabled = true
        Me.COMB_01_GisObjectType.Location = New System.Drawing.Point(1, -1)
        Me.COMB_01_GisObjectType.Name = "COMB_01_GisObjectType"
        Me.COMB_01_GisObjectType.Size = New System.Drawing.Size(440, 21)
        Me.COMB_01_GisObjectType.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_01_GisObjectType, "Liste der Datenbanken in DB-Server."&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Wenn diese Liste leer wäre"& _
        " oder der Login nicht möglich war, dann entweder Button """&"Refresh"" (recht"& _
        "s) klicken oder gesamt neu starten.")
        '
        'COMB_02_DataType
        '
        Me.COMB_02_DataType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.COMB_02_DataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_02_DataType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_02_DataType.FormattingEnabled = true
        Me.COMB_02_DataType.Location = New System.Drawing.Point(1, -1)
        Me.COMB_02_DataType.Name = "COMB_02_DataType"
        Me.COMB_02_DataType.Size = New System.Drawing.Size(440, 21)
        Me.COMB_02_DataType.TabIndex = 0
        Me.TT_Main.SetToolTip(Me.COMB_02_DataType, "Liste der Datenbanken in DB-Server."&Global.Microsoft.VisualBasic.ChrW(13)&Global.Microsoft.VisualBasic.ChrW(10)&"Wenn diese Liste leer wäre"& _
        " oder der Login nicht möglich war, dann entweder Button """&"Refresh"" (recht"& _
        "s) klicken oder gesamt neu starten.")
        '
        'PAN_01a_GisObjectType
        '
        Me.PAN_01a_GisObjectType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_01a_GisObjectType.Controls.Add(Me.Label2)
        Me.PAN_01a_GisObjectType.Controls.Add(Me.PAN_01_GisObjectTypeCOMBO)
        Me.PAN_01a_GisObjectType.Controls.Add(Me.L_01_GisTypeSelect)
        Me.PAN_01a_GisObjectType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_01a_GisObjectType.Location = New System.Drawing.Point(0, 0)
        Me.PAN_01a_GisObjectType.Name = "PAN_01a_GisObjectType"
        Me.PAN_01a_GisObjectType.Size = New System.Drawing.Size(518, 42)
        Me.PAN_01a_GisObjectType.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(-2, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 15)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Typ:"
        '
        'PAN_01_GisObjectTypeCOMBO
        '
        Me.PAN_01_GisObjectTypeCOMBO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_01_GisObjectTypeCOMBO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_01_GisObjectTypeCOMBO.Controls.Add(Me.COMB_01_GisObjectType)
        Me.PAN_01_GisObjectTypeCOMBO.Location = New System.Drawing.Point(73, 19)
        Me.PAN_01_GisObjectTypeCOMBO.Name = "PAN_01_GisObjectTypeCOMBO"
        Me.PAN_01_GisObjectTypeCOMBO.Size = New System.Drawing.Size(442, 20)
        Me.PAN_01_GisObjectTypeCOMBO.TabIndex = 5
        '
        'L_01_GisTypeSelect
        '
        Me.L_01_GisTypeSelect.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_01_GisTypeSelect.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_01_GisTypeSelect.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.L_01_GisTypeSelect.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_01_GisTypeSelect.Location = New System.Drawing.Point(0, 0)
        Me.L_01_GisTypeSelect.Margin = New System.Windows.Forms.Padding(0)
        Me.L_01_GisTypeSelect.Name = "L_01_GisTypeSelect"
        Me.L_01_GisTypeSelect.Size = New System.Drawing.Size(516, 18)
        Me.L_01_GisTypeSelect.TabIndex = 4
        Me.L_01_GisTypeSelect.Text = "GIS Objekttyp"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.CMD_StartOK_GisOnly)
        Me.Panel1.Controls.Add(Me.CMD_Cancel)
        Me.Panel1.Controls.Add(Me.CMD_OKStart)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 539)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(518, 27)
        Me.Panel1.TabIndex = 14
        '
        'CMD_StartOK_GisOnly
        '
        Me.CMD_StartOK_GisOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CMD_StartOK_GisOnly.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_StartOK_GisOnly.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_StartOK_GisOnly.Location = New System.Drawing.Point(184, 1)
        Me.CMD_StartOK_GisOnly.Name = "CMD_StartOK_GisOnly"
        Me.CMD_StartOK_GisOnly.Size = New System.Drawing.Size(147, 23)
        Me.CMD_StartOK_GisOnly.TabIndex = 2
        Me.CMD_StartOK_GisOnly.Text = "START (Gis)"
        Me.CMD_StartOK_GisOnly.UseVisualStyleBackColor = true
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
        Me.CMD_Cancel.UseVisualStyleBackColor = true
        '
        'CMD_OKStart
        '
        Me.CMD_OKStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.CMD_OKStart.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_OKStart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_OKStart.Location = New System.Drawing.Point(332, 1)
        Me.CMD_OKStart.Name = "CMD_OKStart"
        Me.CMD_OKStart.Size = New System.Drawing.Size(183, 23)
        Me.CMD_OKStart.TabIndex = 0
        Me.CMD_OKStart.Text = "START (Gis + Objekt)"
        Me.CMD_OKStart.UseVisualStyleBackColor = true
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 536)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(518, 3)
        Me.Panel2.TabIndex = 15
        '
        'PAN_01b_GISProperties
        '
        Me.PAN_01b_GISProperties.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_01b_GISProperties.Controls.Add(Me.PG_CreationPropsGIS)
        Me.PAN_01b_GISProperties.Controls.Add(Me.Label1)
        Me.PAN_01b_GISProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_01b_GISProperties.Location = New System.Drawing.Point(0, 45)
        Me.PAN_01b_GISProperties.Name = "PAN_01b_GISProperties"
        Me.PAN_01b_GISProperties.Size = New System.Drawing.Size(518, 241)
        Me.PAN_01b_GISProperties.TabIndex = 18
        '
        'PG_CreationPropsGIS
        '
        Me.PG_CreationPropsGIS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_CreationPropsGIS.Location = New System.Drawing.Point(0, 18)
        Me.PG_CreationPropsGIS.Name = "PG_CreationPropsGIS"
        Me.PG_CreationPropsGIS.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_CreationPropsGIS.Size = New System.Drawing.Size(516, 221)
        Me.PG_CreationPropsGIS.TabIndex = 6
        Me.PG_CreationPropsGIS.ToolbarVisible = false
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Margin = New System.Windows.Forms.Padding(0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(516, 18)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "GIS Erstellungseigenschaften"
        '
        'PAN_02b_DataProperties
        '
        Me.PAN_02b_DataProperties.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_02b_DataProperties.Controls.Add(Me.PG_CreationPropsDATA)
        Me.PAN_02b_DataProperties.Controls.Add(Me.Label3)
        Me.PAN_02b_DataProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_02b_DataProperties.Location = New System.Drawing.Point(0, 45)
        Me.PAN_02b_DataProperties.Name = "PAN_02b_DataProperties"
        Me.PAN_02b_DataProperties.Size = New System.Drawing.Size(518, 197)
        Me.PAN_02b_DataProperties.TabIndex = 19
        '
        'PG_CreationPropsDATA
        '
        Me.PG_CreationPropsDATA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_CreationPropsDATA.Location = New System.Drawing.Point(0, 18)
        Me.PG_CreationPropsDATA.Name = "PG_CreationPropsDATA"
        Me.PG_CreationPropsDATA.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_CreationPropsDATA.Size = New System.Drawing.Size(516, 177)
        Me.PG_CreationPropsDATA.TabIndex = 6
        Me.PG_CreationPropsDATA.ToolbarVisible = false
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(516, 18)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Datentyp Erstellungseigenschaften"
        '
        'PAN_01_GIS
        '
        Me.PAN_01_GIS.Controls.Add(Me.PAN_01b_GISProperties)
        Me.PAN_01_GIS.Controls.Add(Me.Panel3)
        Me.PAN_01_GIS.Controls.Add(Me.PAN_01a_GisObjectType)
        Me.PAN_01_GIS.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_01_GIS.Location = New System.Drawing.Point(0, 3)
        Me.PAN_01_GIS.MinimumSize = New System.Drawing.Size(250, 200)
        Me.PAN_01_GIS.Name = "PAN_01_GIS"
        Me.PAN_01_GIS.Size = New System.Drawing.Size(518, 286)
        Me.PAN_01_GIS.TabIndex = 20
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 42)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(518, 3)
        Me.Panel3.TabIndex = 19
        '
        'PAN_02a_DataType
        '
        Me.PAN_02a_DataType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_02a_DataType.Controls.Add(Me.Label5)
        Me.PAN_02a_DataType.Controls.Add(Me.PAN_02_DataTypeCOMBO)
        Me.PAN_02a_DataType.Controls.Add(Me.Label4)
        Me.PAN_02a_DataType.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_02a_DataType.Location = New System.Drawing.Point(0, 0)
        Me.PAN_02a_DataType.Name = "PAN_02a_DataType"
        Me.PAN_02a_DataType.Size = New System.Drawing.Size(518, 42)
        Me.PAN_02a_DataType.TabIndex = 22
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(-2, 22)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(59, 15)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Typ:"
        '
        'PAN_02_DataTypeCOMBO
        '
        Me.PAN_02_DataTypeCOMBO.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_02_DataTypeCOMBO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_02_DataTypeCOMBO.Controls.Add(Me.COMB_02_DataType)
        Me.PAN_02_DataTypeCOMBO.Location = New System.Drawing.Point(73, 19)
        Me.PAN_02_DataTypeCOMBO.Name = "PAN_02_DataTypeCOMBO"
        Me.PAN_02_DataTypeCOMBO.Size = New System.Drawing.Size(442, 20)
        Me.PAN_02_DataTypeCOMBO.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(516, 18)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Datentyp"
        '
        'PAN_02_Data
        '
        Me.PAN_02_Data.Controls.Add(Me.PAN_02b_DataProperties)
        Me.PAN_02_Data.Controls.Add(Me.Panel5)
        Me.PAN_02_Data.Controls.Add(Me.PAN_02a_DataType)
        Me.PAN_02_Data.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_02_Data.Location = New System.Drawing.Point(0, 294)
        Me.PAN_02_Data.MinimumSize = New System.Drawing.Size(300, 150)
        Me.PAN_02_Data.Name = "PAN_02_Data"
        Me.PAN_02_Data.Size = New System.Drawing.Size(518, 242)
        Me.PAN_02_Data.TabIndex = 23
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 42)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(518, 3)
        Me.Panel5.TabIndex = 23
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 289)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(518, 5)
        Me.Splitter1.TabIndex = 24
        Me.Splitter1.TabStop = false
        '
        'UC_ValisObjectCreate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PAN_01_GIS)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.PAN_02_Data)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.PAN_Dist00)
        Me.Name = "UC_ValisObjectCreate"
        Me.Size = New System.Drawing.Size(518, 566)
        Me.PAN_01a_GisObjectType.ResumeLayout(false)
        Me.PAN_01_GisObjectTypeCOMBO.ResumeLayout(false)
        Me.Panel1.ResumeLayout(false)
        Me.PAN_01b_GISProperties.ResumeLayout(false)
        Me.PAN_02b_DataProperties.ResumeLayout(false)
        Me.PAN_01_GIS.ResumeLayout(false)
        Me.PAN_02a_DataType.ResumeLayout(false)
        Me.PAN_02_DataTypeCOMBO.ResumeLayout(false)
        Me.PAN_02_Data.ResumeLayout(false)
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents PAN_Dist00 As System.Windows.Forms.Panel
    Friend WithEvents TT_Main As System.Windows.Forms.ToolTip
    Friend WithEvents PAN_01a_GisObjectType As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PAN_01_GisObjectTypeCOMBO As System.Windows.Forms.Panel
    Friend WithEvents COMB_01_GisObjectType As System.Windows.Forms.ComboBox
    Friend WithEvents L_01_GisTypeSelect As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OKStart As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PAN_01b_GISProperties As System.Windows.Forms.Panel
    Friend WithEvents PG_CreationPropsGIS As System.Windows.Forms.PropertyGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PAN_02b_DataProperties As System.Windows.Forms.Panel
    Friend WithEvents PG_CreationPropsDATA As System.Windows.Forms.PropertyGrid
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PAN_01_GIS As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PAN_02a_DataType As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PAN_02_DataTypeCOMBO As System.Windows.Forms.Panel
    Friend WithEvents COMB_02_DataType As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PAN_02_Data As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents CMD_StartOK_GisOnly As System.Windows.Forms.Button
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter

End Class
