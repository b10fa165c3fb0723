<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_HMapDrawUI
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapDrawUI))
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.PAN_DistTop = New System.Windows.Forms.Panel()
        Me.PAN_HMapDrawMain = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CMD_DrawFunc_DeleteFromTree = New System.Windows.Forms.Button()
        Me.TREE_HMapDraw_Functions = New System.Windows.Forms.TreeView()
        Me.TreeImgLst = New System.Windows.Forms.ImageList(Me.components)
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.CMD_DrawFunc_SaveToTree = New System.Windows.Forms.Button()
        Me.CMD_DrawFunc_NewForTree = New System.Windows.Forms.Button()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.PG_HMapDrawFunc = New System.Windows.Forms.PropertyGrid()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CHK_PanVisible_HMapDrawMain = New System.Windows.Forms.CheckBox()
        Me.L_HMapMain_DrawEdit = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.COMB_HMapDrawMain_ConfigFile = New System.Windows.Forms.ComboBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.CMD_DrawFunc_ConfigImport = New System.Windows.Forms.Button()
        Me.CMD_DrawFunc_ConfigExport = New System.Windows.Forms.Button()
        Me.PAN_HMapLayer = New System.Windows.Forms.Panel()
        Me.CMD_LayerState = New System.Windows.Forms.Button()
        Me.DGV_LayerReplaces = New System.Windows.Forms.DataGridView()
        Me.CHK = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Description = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescLong = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PAN_HMapDrawConfigFile = New System.Windows.Forms.Panel()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.PAN_HMapDrawMain.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_HMapLayer.SuspendLayout()
        CType(Me.DGV_LayerReplaces, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PAN_HMapDrawConfigFile.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_DistTop
        '
        Me.PAN_DistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DistTop.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DistTop.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_DistTop.Name = "PAN_DistTop"
        Me.PAN_DistTop.Size = New System.Drawing.Size(352, 5)
        Me.PAN_DistTop.TabIndex = 5
        '
        'PAN_HMapDrawMain
        '
        Me.PAN_HMapDrawMain.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapDrawMain.Controls.Add(Me.Panel2)
        Me.PAN_HMapDrawMain.Controls.Add(Me.Splitter2)
        Me.PAN_HMapDrawMain.Controls.Add(Me.Panel6)
        Me.PAN_HMapDrawMain.Controls.Add(Me.CHK_PanVisible_HMapDrawMain)
        Me.PAN_HMapDrawMain.Controls.Add(Me.L_HMapMain_DrawEdit)
        Me.PAN_HMapDrawMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_HMapDrawMain.Location = New System.Drawing.Point(0, 268)
        Me.PAN_HMapDrawMain.Name = "PAN_HMapDrawMain"
        Me.PAN_HMapDrawMain.Size = New System.Drawing.Size(352, 197)
        Me.PAN_HMapDrawMain.TabIndex = 6
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CMD_DrawFunc_DeleteFromTree)
        Me.Panel2.Controls.Add(Me.TREE_HMapDraw_Functions)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 18)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(176, 177)
        Me.Panel2.TabIndex = 16
        '
        'CMD_DrawFunc_DeleteFromTree
        '
        Me.CMD_DrawFunc_DeleteFromTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_DeleteFromTree.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_DeleteFromTree.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawFunc_DeleteFromTree.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_DeleteFromTree.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_DeleteFromTree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_DeleteFromTree.Location = New System.Drawing.Point(2, 152)
        Me.CMD_DrawFunc_DeleteFromTree.Name = "CMD_DrawFunc_DeleteFromTree"
        Me.CMD_DrawFunc_DeleteFromTree.Size = New System.Drawing.Size(174, 24)
        Me.CMD_DrawFunc_DeleteFromTree.TabIndex = 26
        Me.CMD_DrawFunc_DeleteFromTree.Text = "Löschen"
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_DeleteFromTree, "Löschen der markierten Zeichnungsfunktion")
        Me.CMD_DrawFunc_DeleteFromTree.UseVisualStyleBackColor = False
        '
        'TREE_HMapDraw_Functions
        '
        Me.TREE_HMapDraw_Functions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TREE_HMapDraw_Functions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TREE_HMapDraw_Functions.HideSelection = False
        Me.TREE_HMapDraw_Functions.ImageIndex = 0
        Me.TREE_HMapDraw_Functions.ImageList = Me.TreeImgLst
        Me.TREE_HMapDraw_Functions.Location = New System.Drawing.Point(2, 4)
        Me.TREE_HMapDraw_Functions.Name = "TREE_HMapDraw_Functions"
        Me.TREE_HMapDraw_Functions.SelectedImageIndex = 0
        Me.TREE_HMapDraw_Functions.Size = New System.Drawing.Size(174, 147)
        Me.TREE_HMapDraw_Functions.TabIndex = 0
        '
        'TreeImgLst
        '
        Me.TreeImgLst.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.TreeImgLst.ImageSize = New System.Drawing.Size(16, 16)
        Me.TreeImgLst.TransparentColor = System.Drawing.Color.Transparent
        '
        'Splitter2
        '
        Me.Splitter2.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Splitter2.Location = New System.Drawing.Point(176, 18)
        Me.Splitter2.MinExtra = 0
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(4, 177)
        Me.Splitter2.TabIndex = 17
        Me.Splitter2.TabStop = False
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.CMD_DrawFunc_SaveToTree)
        Me.Panel6.Controls.Add(Me.CMD_DrawFunc_NewForTree)
        Me.Panel6.Controls.Add(Me.Panel4)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(180, 18)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(170, 177)
        Me.Panel6.TabIndex = 18
        '
        'CMD_DrawFunc_SaveToTree
        '
        Me.CMD_DrawFunc_SaveToTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_SaveToTree.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_SaveToTree.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawFunc_SaveToTree.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_SaveToTree.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_SaveToTree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_SaveToTree.Location = New System.Drawing.Point(0, 152)
        Me.CMD_DrawFunc_SaveToTree.Name = "CMD_DrawFunc_SaveToTree"
        Me.CMD_DrawFunc_SaveToTree.Size = New System.Drawing.Size(124, 24)
        Me.CMD_DrawFunc_SaveToTree.TabIndex = 25
        Me.CMD_DrawFunc_SaveToTree.Text = "Speichern"
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_SaveToTree, "Speichern der Detaileinstellungen in Zeichnungsfunktionstree")
        Me.CMD_DrawFunc_SaveToTree.UseVisualStyleBackColor = False
        '
        'CMD_DrawFunc_NewForTree
        '
        Me.CMD_DrawFunc_NewForTree.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_NewForTree.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_NewForTree.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawFunc_NewForTree.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_NewForTree.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_NewForTree.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_NewForTree.Location = New System.Drawing.Point(126, 152)
        Me.CMD_DrawFunc_NewForTree.Name = "CMD_DrawFunc_NewForTree"
        Me.CMD_DrawFunc_NewForTree.Size = New System.Drawing.Size(42, 24)
        Me.CMD_DrawFunc_NewForTree.TabIndex = 26
        Me.CMD_DrawFunc_NewForTree.Text = "NEU"
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_NewForTree, "Erstellt eine neue Zeichnungsfunktion")
        Me.CMD_DrawFunc_NewForTree.UseVisualStyleBackColor = False
        '
        'Panel4
        '
        Me.Panel4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.PG_HMapDrawFunc)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Location = New System.Drawing.Point(0, 4)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(168, 147)
        Me.Panel4.TabIndex = 24
        '
        'PG_HMapDrawFunc
        '
        Me.PG_HMapDrawFunc.AllowDrop = True
        Me.PG_HMapDrawFunc.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_HMapDrawFunc.Location = New System.Drawing.Point(0, 18)
        Me.PG_HMapDrawFunc.Name = "PG_HMapDrawFunc"
        Me.PG_HMapDrawFunc.Size = New System.Drawing.Size(166, 127)
        Me.PG_HMapDrawFunc.TabIndex = 23
        Me.PG_HMapDrawFunc.ToolbarVisible = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.Margin = New System.Windows.Forms.Padding(0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(166, 18)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Details"
        '
        'CHK_PanVisible_HMapDrawMain
        '
        Me.CHK_PanVisible_HMapDrawMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_PanVisible_HMapDrawMain.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_PanVisible_HMapDrawMain.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_HMapDrawMain.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CHK_PanVisible_HMapDrawMain.FlatAppearance.BorderSize = 0
        Me.CHK_PanVisible_HMapDrawMain.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_HMapDrawMain.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_PanVisible_HMapDrawMain.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_PanVisible_HMapDrawMain.Image = My.Resources.Resources.PANVisible
        Me.CHK_PanVisible_HMapDrawMain.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_PanVisible_HMapDrawMain.Location = New System.Drawing.Point(325, -3)
        Me.CHK_PanVisible_HMapDrawMain.Name = "CHK_PanVisible_HMapDrawMain"
        Me.CHK_PanVisible_HMapDrawMain.Size = New System.Drawing.Size(28, 20)
        Me.CHK_PanVisible_HMapDrawMain.TabIndex = 15
        Me.CHK_PanVisible_HMapDrawMain.UseVisualStyleBackColor = False
        '
        'L_HMapMain_DrawEdit
        '
        Me.L_HMapMain_DrawEdit.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_HMapMain_DrawEdit.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_HMapMain_DrawEdit.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_HMapMain_DrawEdit.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_HMapMain_DrawEdit.Location = New System.Drawing.Point(0, 0)
        Me.L_HMapMain_DrawEdit.Margin = New System.Windows.Forms.Padding(0)
        Me.L_HMapMain_DrawEdit.Name = "L_HMapMain_DrawEdit"
        Me.L_HMapMain_DrawEdit.Size = New System.Drawing.Size(350, 18)
        Me.L_HMapMain_DrawEdit.TabIndex = 14
        Me.L_HMapMain_DrawEdit.Text = "Zeichnungsfunktionen"
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.COMB_HMapDrawMain_ConfigFile)
        Me.Panel1.Location = New System.Drawing.Point(1, 21)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(348, 20)
        Me.Panel1.TabIndex = 0
        '
        'COMB_HMapDrawMain_ConfigFile
        '
        Me.COMB_HMapDrawMain_ConfigFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_HMapDrawMain_ConfigFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_HMapDrawMain_ConfigFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapDrawMain_ConfigFile.FormattingEnabled = True
        Me.COMB_HMapDrawMain_ConfigFile.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapDrawMain_ConfigFile.Name = "COMB_HMapDrawMain_ConfigFile"
        Me.COMB_HMapDrawMain_ConfigFile.Size = New System.Drawing.Size(347, 21)
        Me.COMB_HMapDrawMain_ConfigFile.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapDrawMain_ConfigFile, "Auswahl der Konfiguration für Layerfilter und Zeichnungsfunktionen")
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.CMD_DrawFunc_ConfigImport)
        Me.Panel3.Controls.Add(Me.CMD_DrawFunc_ConfigExport)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 469)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(352, 28)
        Me.Panel3.TabIndex = 20
        '
        'CMD_DrawFunc_ConfigImport
        '
        Me.CMD_DrawFunc_ConfigImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_ConfigImport.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_ConfigImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawFunc_ConfigImport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_ConfigImport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_ConfigImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_ConfigImport.Location = New System.Drawing.Point(306, 1)
        Me.CMD_DrawFunc_ConfigImport.Name = "CMD_DrawFunc_ConfigImport"
        Me.CMD_DrawFunc_ConfigImport.Size = New System.Drawing.Size(42, 23)
        Me.CMD_DrawFunc_ConfigImport.TabIndex = 27
        Me.CMD_DrawFunc_ConfigImport.Text = "Imp."
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_ConfigImport, "Importiert Daten aus ASCII-Datei")
        Me.CMD_DrawFunc_ConfigImport.UseVisualStyleBackColor = False
        '
        'CMD_DrawFunc_ConfigExport
        '
        Me.CMD_DrawFunc_ConfigExport.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawFunc_ConfigExport.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_DrawFunc_ConfigExport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawFunc_ConfigExport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawFunc_ConfigExport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawFunc_ConfigExport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawFunc_ConfigExport.Location = New System.Drawing.Point(1, 1)
        Me.CMD_DrawFunc_ConfigExport.Name = "CMD_DrawFunc_ConfigExport"
        Me.CMD_DrawFunc_ConfigExport.Size = New System.Drawing.Size(303, 23)
        Me.CMD_DrawFunc_ConfigExport.TabIndex = 19
        Me.CMD_DrawFunc_ConfigExport.Text = "Einstellungen exportieren / speichern"
        Me.TTMain.SetToolTip(Me.CMD_DrawFunc_ConfigExport, "Speichern der Layerfilter und der Zeichnungsfunktionen")
        Me.CMD_DrawFunc_ConfigExport.UseVisualStyleBackColor = False
        '
        'PAN_HMapLayer
        '
        Me.PAN_HMapLayer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapLayer.Controls.Add(Me.CMD_LayerState)
        Me.PAN_HMapLayer.Controls.Add(Me.DGV_LayerReplaces)
        Me.PAN_HMapLayer.Controls.Add(Me.CheckBox1)
        Me.PAN_HMapLayer.Controls.Add(Me.Label4)
        Me.PAN_HMapLayer.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HMapLayer.Location = New System.Drawing.Point(0, 54)
        Me.PAN_HMapLayer.Name = "PAN_HMapLayer"
        Me.PAN_HMapLayer.Size = New System.Drawing.Size(352, 210)
        Me.PAN_HMapLayer.TabIndex = 10
        '
        'CMD_LayerState
        '
        Me.CMD_LayerState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_LayerState.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_LayerState.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_LayerState.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_LayerState.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_LayerState.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_LayerState.Location = New System.Drawing.Point(2, 182)
        Me.CMD_LayerState.Name = "CMD_LayerState"
        Me.CMD_LayerState.Size = New System.Drawing.Size(346, 24)
        Me.CMD_LayerState.TabIndex = 26
        Me.CMD_LayerState.Text = "In Zeichnung übernehmen"
        Me.TTMain.SetToolTip(Me.CMD_LayerState, "Die Hakerl der Layerfilterliste setzen die Layer entsprechend auf gefroren/getaut." & vbCrLf & _
                "Ist ein Ansichtsfenster aktiv, dann gilt dies nur für das aktuelle Ansichtsfens" & _
                "ter.")
        Me.CMD_LayerState.UseVisualStyleBackColor = False
        '
        'DGV_LayerReplaces
        '
        Me.DGV_LayerReplaces.AllowUserToAddRows = False
        Me.DGV_LayerReplaces.AllowUserToDeleteRows = False
        Me.DGV_LayerReplaces.AllowUserToResizeRows = False
        Me.DGV_LayerReplaces.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_LayerReplaces.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_LayerReplaces.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.CHK, Me.Description, Me.DescLong})
        Me.DGV_LayerReplaces.Location = New System.Drawing.Point(2, 21)
        Me.DGV_LayerReplaces.MultiSelect = False
        Me.DGV_LayerReplaces.Name = "DGV_LayerReplaces"
        Me.DGV_LayerReplaces.RowHeadersVisible = False
        Me.DGV_LayerReplaces.RowTemplate.Height = 18
        Me.DGV_LayerReplaces.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_LayerReplaces.Size = New System.Drawing.Size(346, 159)
        Me.DGV_LayerReplaces.TabIndex = 18
        Me.TTMain.SetToolTip(Me.DGV_LayerReplaces, resources.GetString("DGV_LayerReplaces.ToolTip"))
        '
        'CHK
        '
        Me.CHK.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.CHK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CHK.HeaderText = ""
        Me.CHK.Name = "CHK"
        Me.CHK.ThreeState = True
        Me.CHK.Width = 5
        '
        'Description
        '
        Me.Description.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Description.DefaultCellStyle = DataGridViewCellStyle5
        Me.Description.HeaderText = "Name"
        Me.Description.Name = "Description"
        Me.Description.ReadOnly = True
        Me.Description.Width = 60
        '
        'DescLong
        '
        Me.DescLong.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DescLong.DefaultCellStyle = DataGridViewCellStyle6
        Me.DescLong.HeaderText = "Ersetzung"
        Me.DescLong.Name = "DescLong"
        Me.DescLong.ReadOnly = True
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox1.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CheckBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox1.FlatAppearance.BorderSize = 0
        Me.CheckBox1.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CheckBox1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox1.Image = My.Resources.Resources.PANVisible
        Me.CheckBox1.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CheckBox1.Location = New System.Drawing.Point(325, -3)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(28, 20)
        Me.CheckBox1.TabIndex = 17
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label4.Location = New System.Drawing.Point(0, 0)
        Me.Label4.Margin = New System.Windows.Forms.Padding(0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(350, 18)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Layer"
        '
        'PAN_HMapDrawConfigFile
        '
        Me.PAN_HMapDrawConfigFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapDrawConfigFile.Controls.Add(Me.Panel1)
        Me.PAN_HMapDrawConfigFile.Controls.Add(Me.CheckBox2)
        Me.PAN_HMapDrawConfigFile.Controls.Add(Me.Label5)
        Me.PAN_HMapDrawConfigFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HMapDrawConfigFile.Location = New System.Drawing.Point(0, 5)
        Me.PAN_HMapDrawConfigFile.Name = "PAN_HMapDrawConfigFile"
        Me.PAN_HMapDrawConfigFile.Size = New System.Drawing.Size(352, 45)
        Me.PAN_HMapDrawConfigFile.TabIndex = 10
        '
        'CheckBox2
        '
        Me.CheckBox2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox2.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CheckBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox2.Enabled = False
        Me.CheckBox2.FlatAppearance.BorderSize = 0
        Me.CheckBox2.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CheckBox2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox2.Image = My.Resources.Resources.PANVisible
        Me.CheckBox2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CheckBox2.Location = New System.Drawing.Point(325, -3)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(28, 20)
        Me.CheckBox2.TabIndex = 17
        Me.CheckBox2.UseVisualStyleBackColor = False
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
        Me.Label5.Size = New System.Drawing.Size(350, 18)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Konfiguration"
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 50)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(352, 4)
        Me.Panel5.TabIndex = 11
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.SystemColors.ButtonHighlight
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 264)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(352, 4)
        Me.Splitter1.TabIndex = 12
        Me.Splitter1.TabStop = False
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 465)
        Me.Panel7.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(352, 4)
        Me.Panel7.TabIndex = 21
        '
        'UC_HMapDrawUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PAN_HMapDrawMain)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.PAN_HMapLayer)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.PAN_HMapDrawConfigFile)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.MinimumSize = New System.Drawing.Size(240, 0)
        Me.Name = "UC_HMapDrawUI"
        Me.Size = New System.Drawing.Size(352, 497)
        Me.PAN_HMapDrawMain.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PAN_HMapLayer.ResumeLayout(False)
        CType(Me.DGV_LayerReplaces, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PAN_HMapDrawConfigFile.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PAN_DistTop As System.Windows.Forms.Panel
    Friend WithEvents PAN_HMapDrawMain As System.Windows.Forms.Panel
    Friend WithEvents CHK_PanVisible_HMapDrawMain As System.Windows.Forms.CheckBox
    Friend WithEvents L_HMapMain_DrawEdit As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents COMB_HMapDrawMain_ConfigFile As System.Windows.Forms.ComboBox
    Friend WithEvents TREE_HMapDraw_Functions As System.Windows.Forms.TreeView
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents CMD_DrawFunc_ConfigExport As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents PG_HMapDrawFunc As System.Windows.Forms.PropertyGrid
    Friend WithEvents CMD_DrawFunc_DeleteFromTree As System.Windows.Forms.Button
    Friend WithEvents CMD_DrawFunc_SaveToTree As System.Windows.Forms.Button
    Friend WithEvents PAN_HMapLayer As System.Windows.Forms.Panel
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PAN_HMapDrawConfigFile As System.Windows.Forms.Panel
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents DGV_LayerReplaces As System.Windows.Forms.DataGridView
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents CMD_LayerState As System.Windows.Forms.Button
    Friend WithEvents CMD_DrawFunc_NewForTree As System.Windows.Forms.Button
    Friend WithEvents TreeImgLst As System.Windows.Forms.ImageList
    Friend WithEvents CMD_DrawFunc_ConfigImport As System.Windows.Forms.Button
  Friend WithEvents CHK As System.Windows.Forms.DataGridViewCheckBoxColumn
  Friend WithEvents Description As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents DescLong As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
