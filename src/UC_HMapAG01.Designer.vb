<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_HMapAG01
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapAG01))
        Me.PAN_OuterBorder = New System.Windows.Forms.Panel()
        Me.PAN_Menu = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PAN_CommandProperties = New System.Windows.Forms.Panel()
        Me.PG_CommandSettings = New System.Windows.Forms.PropertyGrid()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.TXT_CommandName = New System.Windows.Forms.TextBox()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.CHK_MenuUseWithClick = New System.Windows.Forms.CheckBox()
        Me.CHK_MenuMainAsLetter = New System.Windows.Forms.CheckBox()
        Me.CHK_MenuSideLeft = New System.Windows.Forms.CheckBox()
        Me.CMD_CommandStartBottom = New System.Windows.Forms.Button()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.CMD_CommandStartTop = New System.Windows.Forms.Button()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.PAN_MenDist2 = New System.Windows.Forms.Panel()
        Me.TS_Sub = New System.Windows.Forms.ToolStrip()
        Me.TB_Drawing_SUB01_DrawingInitialize = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB01_ControlfileEdit = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB01_Info = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointEdit = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointInsert = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointCreateOnObjects = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointFilter = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointManipulate = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointCheck = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointImport = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointExport = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointList = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointZoom = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointElevCreate = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB02_PointCompareSollIst = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB03_Attrib_DUMMY = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockInsert = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockRotate = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockScale = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockTransform = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockInsertOnVP = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_DrawOrder = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockZtoH = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockInterpolate = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockReplace = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB04_BlockFlurstueck = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawMauer = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawZaun = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawBoeschung = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawTreppe = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawDimOrtho = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawDimensionByPoint = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB05_DrawSpiral = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB06_CalcHelmertTrafo = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB06_CalcKleinpunkt = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB07_ToolsTextScale = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB07_ToolsTextUnderline = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB07_ToolsTextLesbar = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB08_GsrtEinlesen = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB09_DgmCreate01 = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB09_ProfileCreate = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB09_ProfileMove = New System.Windows.Forms.ToolStripButton()
        Me.TB_Drawing_SUB09_ProfileUpdate = New System.Windows.Forms.ToolStripButton()
        Me.PAN_MenDist1 = New System.Windows.Forms.Panel()
        Me.TS_Main = New System.Windows.Forms.ToolStrip()
        Me.TB_Drawing = New System.Windows.Forms.ToolStripButton()
        Me.TB_Points = New System.Windows.Forms.ToolStripButton()
        Me.TB_Attributes = New System.Windows.Forms.ToolStripButton()
        Me.TB_Blocks = New System.Windows.Forms.ToolStripButton()
        Me.TB_Signature = New System.Windows.Forms.ToolStripButton()
        Me.TB_Transform = New System.Windows.Forms.ToolStripButton()
        Me.TB_Tools = New System.Windows.Forms.ToolStripButton()
        Me.TB_Gsrt = New System.Windows.Forms.ToolStripButton()
        Me.TB_Dgm = New System.Windows.Forms.ToolStripButton()
        Me.L_Main = New System.Windows.Forms.Label()
        Me.TT_Main = New System.Windows.Forms.ToolTip(Me.components)
        Me.PAN_OuterBorder.SuspendLayout()
        Me.PAN_Menu.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PAN_CommandProperties.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TS_Sub.SuspendLayout()
        Me.TS_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_OuterBorder
        '
        Me.PAN_OuterBorder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_OuterBorder.Controls.Add(Me.PAN_Menu)
        Me.PAN_OuterBorder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_OuterBorder.Location = New System.Drawing.Point(0, 0)
        Me.PAN_OuterBorder.Name = "PAN_OuterBorder"
        Me.PAN_OuterBorder.Size = New System.Drawing.Size(337, 1800)
        Me.PAN_OuterBorder.TabIndex = 0
        '
        'PAN_Menu
        '
        Me.PAN_Menu.Controls.Add(Me.Panel1)
        Me.PAN_Menu.Controls.Add(Me.L_Main)
        Me.PAN_Menu.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_Menu.Location = New System.Drawing.Point(0, 0)
        Me.PAN_Menu.Name = "PAN_Menu"
        Me.PAN_Menu.Size = New System.Drawing.Size(335, 1798)
        Me.PAN_Menu.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.AutoScrollMinSize = New System.Drawing.Size(200, 300)
        Me.Panel1.Controls.Add(Me.PAN_CommandProperties)
        Me.Panel1.Controls.Add(Me.PAN_MenDist2)
        Me.Panel1.Controls.Add(Me.TS_Sub)
        Me.Panel1.Controls.Add(Me.PAN_MenDist1)
        Me.Panel1.Controls.Add(Me.TS_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 18)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(335, 1780)
        Me.Panel1.TabIndex = 3
        '
        'PAN_CommandProperties
        '
        Me.PAN_CommandProperties.Controls.Add(Me.PG_CommandSettings)
        Me.PAN_CommandProperties.Controls.Add(Me.Panel2)
        Me.PAN_CommandProperties.Controls.Add(Me.TXT_CommandName)
        Me.PAN_CommandProperties.Controls.Add(Me.Panel7)
        Me.PAN_CommandProperties.Controls.Add(Me.CMD_CommandStartBottom)
        Me.PAN_CommandProperties.Controls.Add(Me.Panel6)
        Me.PAN_CommandProperties.Controls.Add(Me.CMD_CommandStartTop)
        Me.PAN_CommandProperties.Controls.Add(Me.Panel5)
        Me.PAN_CommandProperties.Controls.Add(Me.Panel3)
        Me.PAN_CommandProperties.Controls.Add(Me.Panel4)
        Me.PAN_CommandProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_CommandProperties.Location = New System.Drawing.Point(78, 0)
        Me.PAN_CommandProperties.Name = "PAN_CommandProperties"
        Me.PAN_CommandProperties.Size = New System.Drawing.Size(257, 1780)
        Me.PAN_CommandProperties.TabIndex = 6
        '
        'PG_CommandSettings
        '
        Me.PG_CommandSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_CommandSettings.Location = New System.Drawing.Point(0, 41)
        Me.PG_CommandSettings.Name = "PG_CommandSettings"
        Me.PG_CommandSettings.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_CommandSettings.Size = New System.Drawing.Size(254, 1633)
        Me.PG_CommandSettings.TabIndex = 8
        Me.PG_CommandSettings.ToolbarVisible = False
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 1674)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(254, 4)
        Me.Panel2.TabIndex = 10
        '
        'TXT_CommandName
        '
        Me.TXT_CommandName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TXT_CommandName.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TXT_CommandName.Location = New System.Drawing.Point(0, 1678)
        Me.TXT_CommandName.Name = "TXT_CommandName"
        Me.TXT_CommandName.ReadOnly = True
        Me.TXT_CommandName.Size = New System.Drawing.Size(254, 13)
        Me.TXT_CommandName.TabIndex = 9
        Me.TXT_CommandName.Tag = "Befehl:"
        Me.TXT_CommandName.Text = "Befehl: ---"
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.CHK_MenuUseWithClick)
        Me.Panel7.Controls.Add(Me.CHK_MenuMainAsLetter)
        Me.Panel7.Controls.Add(Me.CHK_MenuSideLeft)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel7.Location = New System.Drawing.Point(0, 1691)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(254, 50)
        Me.Panel7.TabIndex = 7
        '
        'CHK_MenuUseWithClick
        '
        Me.CHK_MenuUseWithClick.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_MenuUseWithClick.AutoSize = True
        Me.CHK_MenuUseWithClick.Location = New System.Drawing.Point(106, 27)
        Me.CHK_MenuUseWithClick.Name = "CHK_MenuUseWithClick"
        Me.CHK_MenuUseWithClick.Size = New System.Drawing.Size(86, 17)
        Me.CHK_MenuUseWithClick.TabIndex = 9
        Me.CHK_MenuUseWithClick.Text = "Menu CLICK"
        Me.TT_Main.SetToolTip(Me.CHK_MenuUseWithClick, "Wenn aktiviert, dann ist das Iconmenü mit Maus-Klick zu bedienen." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Anderenfalls reicht es, die Maus darüber zu " & _
                "bewegen (ohne Klick).")
        Me.CHK_MenuUseWithClick.UseVisualStyleBackColor = True
        '
        'CHK_MenuMainAsLetter
        '
        Me.CHK_MenuMainAsLetter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_MenuMainAsLetter.AutoSize = True
        Me.CHK_MenuMainAsLetter.Location = New System.Drawing.Point(3, 27)
        Me.CHK_MenuMainAsLetter.Name = "CHK_MenuMainAsLetter"
        Me.CHK_MenuMainAsLetter.Size = New System.Drawing.Size(97, 17)
        Me.CHK_MenuMainAsLetter.TabIndex = 8
        Me.CHK_MenuMainAsLetter.Text = "Menu as Letter"
        Me.CHK_MenuMainAsLetter.UseVisualStyleBackColor = True
        '
        'CHK_MenuSideLeft
        '
        Me.CHK_MenuSideLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_MenuSideLeft.AutoSize = True
        Me.CHK_MenuSideLeft.Checked = True
        Me.CHK_MenuSideLeft.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_MenuSideLeft.Location = New System.Drawing.Point(3, 6)
        Me.CHK_MenuSideLeft.Name = "CHK_MenuSideLeft"
        Me.CHK_MenuSideLeft.Size = New System.Drawing.Size(85, 17)
        Me.CHK_MenuSideLeft.TabIndex = 7
        Me.CHK_MenuSideLeft.Text = "DocSideLeft"
        Me.CHK_MenuSideLeft.UseVisualStyleBackColor = True
        '
        'CMD_CommandStartBottom
        '
        Me.CMD_CommandStartBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CMD_CommandStartBottom.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_CommandStartBottom.Location = New System.Drawing.Point(0, 1741)
        Me.CMD_CommandStartBottom.Name = "CMD_CommandStartBottom"
        Me.CMD_CommandStartBottom.Size = New System.Drawing.Size(254, 35)
        Me.CMD_CommandStartBottom.TabIndex = 6
        Me.CMD_CommandStartBottom.Text = "Start / OK"
        Me.TT_Main.SetToolTip(Me.CMD_CommandStartBottom, "Startet die Funktion mit den eingestellten Vorgabewerten")
        Me.CMD_CommandStartBottom.UseVisualStyleBackColor = True
        '
        'Panel6
        '
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 38)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(254, 3)
        Me.Panel6.TabIndex = 5
        '
        'CMD_CommandStartTop
        '
        Me.CMD_CommandStartTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.CMD_CommandStartTop.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_CommandStartTop.Location = New System.Drawing.Point(0, 3)
        Me.CMD_CommandStartTop.Name = "CMD_CommandStartTop"
        Me.CMD_CommandStartTop.Size = New System.Drawing.Size(254, 35)
        Me.CMD_CommandStartTop.TabIndex = 1
        Me.CMD_CommandStartTop.Text = "Start / OK"
        Me.TT_Main.SetToolTip(Me.CMD_CommandStartTop, "Startet die Funktion mit den eingestellten Vorgabewerten")
        Me.CMD_CommandStartTop.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(254, 3)
        Me.Panel5.TabIndex = 4
        '
        'Panel3
        '
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 1776)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(254, 4)
        Me.Panel3.TabIndex = 2
        '
        'Panel4
        '
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel4.Location = New System.Drawing.Point(254, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(3, 1780)
        Me.Panel4.TabIndex = 3
        '
        'PAN_MenDist2
        '
        Me.PAN_MenDist2.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_MenDist2.Location = New System.Drawing.Point(75, 0)
        Me.PAN_MenDist2.Name = "PAN_MenDist2"
        Me.PAN_MenDist2.Size = New System.Drawing.Size(3, 1780)
        Me.PAN_MenDist2.TabIndex = 5
        '
        'TS_Sub
        '
        Me.TS_Sub.AutoSize = False
        Me.TS_Sub.Dock = System.Windows.Forms.DockStyle.Left
        Me.TS_Sub.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.TS_Sub.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TB_Drawing_SUB01_DrawingInitialize, Me.TB_Drawing_SUB01_ControlfileEdit, Me.TB_Drawing_SUB01_Info, Me.TB_Drawing_SUB02_PointEdit, Me.TB_Drawing_SUB02_PointInsert, Me.TB_Drawing_SUB02_PointCreateOnObjects, Me.TB_Drawing_SUB02_PointFilter, Me.TB_Drawing_SUB02_PointManipulate, Me.TB_Drawing_SUB02_PointCheck, Me.TB_Drawing_SUB02_PointImport, Me.TB_Drawing_SUB02_PointExport, Me.TB_Drawing_SUB02_PointList, Me.TB_Drawing_SUB02_PointZoom, Me.TB_Drawing_SUB02_PointUseForCoordinateInput, Me.TB_Drawing_SUB02_PointElevCreate, Me.TB_Drawing_SUB02_PointCompareSollIst, Me.TB_Drawing_SUB03_Attrib_DUMMY, Me.TB_Drawing_SUB04_BlockInsert, Me.TB_Drawing_SUB04_BlockRotate, Me.TB_Drawing_SUB04_BlockScale, Me.TB_Drawing_SUB04_BlockTransform, Me.TB_Drawing_SUB04_BlockInsertOnVP, Me.TB_Drawing_SUB04_BlockInsertOnPolyline, Me.TB_Drawing_SUB04_DrawOrder, Me.TB_Drawing_SUB04_BlockZtoH, Me.TB_Drawing_SUB04_BlockInterpolate, Me.TB_Drawing_SUB04_BlockReplace, Me.TB_Drawing_SUB04_BlockScaleToPlanscale, Me.TB_Drawing_SUB04_BlockFlurstueck, Me.TB_Drawing_SUB05_DrawMauer, Me.TB_Drawing_SUB05_DrawZaun, Me.TB_Drawing_SUB05_DrawBoeschung, Me.TB_Drawing_SUB05_DrawTreppe, Me.TB_Drawing_SUB05_DrawDimOrtho, Me.TB_Drawing_SUB05_DrawDimensionByPoint, Me.TB_Drawing_SUB05_DrawDimensionByPolyline, Me.TB_Drawing_SUB05_Draw3DPolyFrom2D, Me.TB_Drawing_SUB05_DrawSpiral, Me.TB_Drawing_SUB06_CalcHelmertTrafo, Me.TB_Drawing_SUB06_CalcKleinpunkt, Me.TB_Drawing_SUB06_CalcZwangspunktDiag, Me.TB_Drawing_SUB07_ToolsTextScale, Me.TB_Drawing_SUB07_ToolsTextUnderline, Me.TB_Drawing_SUB07_ToolsTextLesbar, Me.TB_Drawing_SUB08_GsrtEinlesen, Me.TB_Drawing_SUB09_DgmCreate01, Me.TB_Drawing_SUB09_DgmBreaklineUpdate, Me.TB_Drawing_SUB09_ProfileCreate, Me.TB_Drawing_SUB09_ProfileMove, Me.TB_Drawing_SUB09_ProfileUpdate})
        Me.TS_Sub.Location = New System.Drawing.Point(39, 0)
        Me.TS_Sub.Name = "TS_Sub"
        Me.TS_Sub.Size = New System.Drawing.Size(36, 1780)
        Me.TS_Sub.TabIndex = 4
        Me.TS_Sub.Text = "MEN_Sub"
        '
        'TB_Drawing_SUB01_DrawingInitialize
        '
        Me.TB_Drawing_SUB01_DrawingInitialize.AutoSize = False
        Me.TB_Drawing_SUB01_DrawingInitialize.AutoToolTip = False
        Me.TB_Drawing_SUB01_DrawingInitialize.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB01_DrawingInitialize.Image = My.Resources.Resources.AG_INITDWG_32x32_TORTERIO
        Me.TB_Drawing_SUB01_DrawingInitialize.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB01_DrawingInitialize.Name = "TB_Drawing_SUB01_DrawingInitialize"
        Me.TB_Drawing_SUB01_DrawingInitialize.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB01_DrawingInitialize.Tag = "MEN01;AG_DwgInit"
        Me.TB_Drawing_SUB01_DrawingInitialize.Text = "Zeichnung initialisieren"
        Me.TB_Drawing_SUB01_DrawingInitialize.ToolTipText = "Stellt grundsätzliche Parameter wie z.B. den Bezugsmaßstab ein."
        '
        'TB_Drawing_SUB01_ControlfileEdit
        '
        Me.TB_Drawing_SUB01_ControlfileEdit.AutoSize = False
        Me.TB_Drawing_SUB01_ControlfileEdit.AutoToolTip = False
        Me.TB_Drawing_SUB01_ControlfileEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB01_ControlfileEdit.Enabled = False
        Me.TB_Drawing_SUB01_ControlfileEdit.Image = My.Resources.Resources.AG_STEUER_32x32_TORTERIO
        Me.TB_Drawing_SUB01_ControlfileEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB01_ControlfileEdit.Name = "TB_Drawing_SUB01_ControlfileEdit"
        Me.TB_Drawing_SUB01_ControlfileEdit.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB01_ControlfileEdit.Tag = "MEN01;AG_ControlFilesEdit"
        Me.TB_Drawing_SUB01_ControlfileEdit.Text = "Steuerdatei editieren"
        Me.TB_Drawing_SUB01_ControlfileEdit.ToolTipText = "Steuerdateien editieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: STEUERDAT"
        '
        'TB_Drawing_SUB01_Info
        '
        Me.TB_Drawing_SUB01_Info.AutoSize = False
        Me.TB_Drawing_SUB01_Info.AutoToolTip = False
        Me.TB_Drawing_SUB01_Info.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB01_Info.Image = My.Resources.Resources.AG_INFO_32x32_TORTERIO
        Me.TB_Drawing_SUB01_Info.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB01_Info.Name = "TB_Drawing_SUB01_Info"
        Me.TB_Drawing_SUB01_Info.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB01_Info.Tag = "MEN01;AG_ProgInfo"
        Me.TB_Drawing_SUB01_Info.Text = "Info"
        Me.TB_Drawing_SUB01_Info.ToolTipText = "Information über Programm" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: HMAPINFO"
        '
        'TB_Drawing_SUB02_PointEdit
        '
        Me.TB_Drawing_SUB02_PointEdit.AutoSize = False
        Me.TB_Drawing_SUB02_PointEdit.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointEdit.Enabled = False
        Me.TB_Drawing_SUB02_PointEdit.Image = CType(resources.GetObject("TB_Drawing_SUB02_PointEdit.Image"), System.Drawing.Image)
        Me.TB_Drawing_SUB02_PointEdit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointEdit.Name = "TB_Drawing_SUB02_PointEdit"
        Me.TB_Drawing_SUB02_PointEdit.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointEdit.Tag = "MEN02;AG_PointsEdit"
        Me.TB_Drawing_SUB02_PointEdit.Text = "Punkt editieren"
        Me.TB_Drawing_SUB02_PointEdit.ToolTipText = "Punkt editieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPEDIT"
        '
        'TB_Drawing_SUB02_PointInsert
        '
        Me.TB_Drawing_SUB02_PointInsert.AutoSize = False
        Me.TB_Drawing_SUB02_PointInsert.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointInsert.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointInsert.Enabled = False
        Me.TB_Drawing_SUB02_PointInsert.Image = My.Resources.Resources.AG_VPEING_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointInsert.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointInsert.Name = "TB_Drawing_SUB02_PointInsert"
        Me.TB_Drawing_SUB02_PointInsert.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointInsert.Tag = "MEN02;AG_PointsEnter"
        Me.TB_Drawing_SUB02_PointInsert.Text = "Punkt eingeben"
        Me.TB_Drawing_SUB02_PointInsert.ToolTipText = "Eingabe von Punkten mit Nr, X, Y, Z" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPEING"
        '
        'TB_Drawing_SUB02_PointCreateOnObjects
        '
        Me.TB_Drawing_SUB02_PointCreateOnObjects.AutoSize = False
        Me.TB_Drawing_SUB02_PointCreateOnObjects.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointCreateOnObjects.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointCreateOnObjects.Enabled = False
        Me.TB_Drawing_SUB02_PointCreateOnObjects.Image = My.Resources.Resources.AG_VPMACH_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointCreateOnObjects.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointCreateOnObjects.Name = "TB_Drawing_SUB02_PointCreateOnObjects"
        Me.TB_Drawing_SUB02_PointCreateOnObjects.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointCreateOnObjects.Tag = "MEN02;AG_PointsCreate"
        Me.TB_Drawing_SUB02_PointCreateOnObjects.Text = "Punkt erzeugen"
        Me.TB_Drawing_SUB02_PointCreateOnObjects.ToolTipText = "Elemente mit VPs versorgen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPMACHVP" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB02_PointFilter
        '
        Me.TB_Drawing_SUB02_PointFilter.AutoSize = False
        Me.TB_Drawing_SUB02_PointFilter.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointFilter.Image = My.Resources.Resources.AG_VPFILTER_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointFilter.Name = "TB_Drawing_SUB02_PointFilter"
        Me.TB_Drawing_SUB02_PointFilter.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointFilter.Tag = "MEN02;AG_PointsFilter"
        Me.TB_Drawing_SUB02_PointFilter.Text = "Punkt filtern"
        Me.TB_Drawing_SUB02_PointFilter.ToolTipText = "Punkte nach Nummer, Höhe oder Datum, Layername oder Blockname filtern (selektieren)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPFILTER"
        '
        'TB_Drawing_SUB02_PointManipulate
        '
        Me.TB_Drawing_SUB02_PointManipulate.AutoSize = False
        Me.TB_Drawing_SUB02_PointManipulate.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointManipulate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointManipulate.Image = My.Resources.Resources.AG_VPMANIP_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointManipulate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointManipulate.Name = "TB_Drawing_SUB02_PointManipulate"
        Me.TB_Drawing_SUB02_PointManipulate.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointManipulate.Tag = "MEN02;AG_PointsManipulate"
        Me.TB_Drawing_SUB02_PointManipulate.Text = "Manipulieren"
        Me.TB_Drawing_SUB02_PointManipulate.ToolTipText = "Punkte manipulieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl VPMANIP"
        '
        'TB_Drawing_SUB02_PointCheck
        '
        Me.TB_Drawing_SUB02_PointCheck.AutoSize = False
        Me.TB_Drawing_SUB02_PointCheck.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointCheck.Image = My.Resources.Resources.AG_VPPRUEF_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointCheck.Name = "TB_Drawing_SUB02_PointCheck"
        Me.TB_Drawing_SUB02_PointCheck.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointCheck.Tag = "MEN02;AG_PointsCheck"
        Me.TB_Drawing_SUB02_PointCheck.Text = "Prüfen"
        Me.TB_Drawing_SUB02_PointCheck.ToolTipText = "Punkte auf Doppelnumerierung prüfen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPPRUEF"
        '
        'TB_Drawing_SUB02_PointImport
        '
        Me.TB_Drawing_SUB02_PointImport.AutoSize = False
        Me.TB_Drawing_SUB02_PointImport.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointImport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointImport.Image = CType(resources.GetObject("TB_Drawing_SUB02_PointImport.Image"), System.Drawing.Image)
        Me.TB_Drawing_SUB02_PointImport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointImport.Name = "TB_Drawing_SUB02_PointImport"
        Me.TB_Drawing_SUB02_PointImport.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointImport.Tag = "MEN02;AG_PointsImport"
        Me.TB_Drawing_SUB02_PointImport.Text = "Punkte einspielen"
        Me.TB_Drawing_SUB02_PointImport.ToolTipText = "Punkte im freien Format einspielen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPEIN"
        '
        'TB_Drawing_SUB02_PointExport
        '
        Me.TB_Drawing_SUB02_PointExport.AutoSize = False
        Me.TB_Drawing_SUB02_PointExport.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointExport.Image = My.Resources.Resources.AG_VPAUS02_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointExport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointExport.Name = "TB_Drawing_SUB02_PointExport"
        Me.TB_Drawing_SUB02_PointExport.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointExport.Tag = "MEN02;AG_PointsExport"
        Me.TB_Drawing_SUB02_PointExport.Text = "Ausspielen"
        Me.TB_Drawing_SUB02_PointExport.ToolTipText = "Punkte im freien Format ausspielen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPAUS"
        '
        'TB_Drawing_SUB02_PointList
        '
        Me.TB_Drawing_SUB02_PointList.AutoSize = False
        Me.TB_Drawing_SUB02_PointList.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointList.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointList.Image = My.Resources.Resources.AG_VPLIST_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointList.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointList.Name = "TB_Drawing_SUB02_PointList"
        Me.TB_Drawing_SUB02_PointList.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointList.Tag = "MEN02;AG_PointsList"
        Me.TB_Drawing_SUB02_PointList.Text = "Listen"
        Me.TB_Drawing_SUB02_PointList.ToolTipText = "Punkte in eine Textdatei schreiben" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPLIST"
        '
        'TB_Drawing_SUB02_PointZoom
        '
        Me.TB_Drawing_SUB02_PointZoom.AutoSize = False
        Me.TB_Drawing_SUB02_PointZoom.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointZoom.Image = My.Resources.Resources.AG_VPZOOM_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointZoom.Name = "TB_Drawing_SUB02_PointZoom"
        Me.TB_Drawing_SUB02_PointZoom.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointZoom.Tag = "MEN02;AG_PointsZoom"
        Me.TB_Drawing_SUB02_PointZoom.Text = "Zoomen"
        Me.TB_Drawing_SUB02_PointZoom.ToolTipText = "Punktnummer suchen und Zoomen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: VPZOOM"
        '
        'TB_Drawing_SUB02_PointUseForCoordinateInput
        '
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.AutoSize = False
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.Image = My.Resources.Resources.AG_PN_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.Name = "TB_Drawing_SUB02_PointUseForCoordinateInput"
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.Tag = "MEN02;AG_PointsCoordinateToCommand"
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.Text = "Punkt nach Nummer"
        Me.TB_Drawing_SUB02_PointUseForCoordinateInput.ToolTipText = "Koordinateneingabe nach Punktnummer (transparenter Befehl)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: 'PN"
        '
        'TB_Drawing_SUB02_PointElevCreate
        '
        Me.TB_Drawing_SUB02_PointElevCreate.AutoSize = False
        Me.TB_Drawing_SUB02_PointElevCreate.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointElevCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointElevCreate.Enabled = False
        Me.TB_Drawing_SUB02_PointElevCreate.Image = CType(resources.GetObject("TB_Drawing_SUB02_PointElevCreate.Image"), System.Drawing.Image)
        Me.TB_Drawing_SUB02_PointElevCreate.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TB_Drawing_SUB02_PointElevCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointElevCreate.Name = "TB_Drawing_SUB02_PointElevCreate"
        Me.TB_Drawing_SUB02_PointElevCreate.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointElevCreate.Tag = "MEN02;AG_PointsElevCreate"
        Me.TB_Drawing_SUB02_PointElevCreate.Text = "Höhenpunkte erzeugen"
        Me.TB_Drawing_SUB02_PointElevCreate.ToolTipText = "Höhenpunkte auf vorhandenen VPs erzeugen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: HPMACH"
        '
        'TB_Drawing_SUB02_PointCompareSollIst
        '
        Me.TB_Drawing_SUB02_PointCompareSollIst.AutoSize = False
        Me.TB_Drawing_SUB02_PointCompareSollIst.AutoToolTip = False
        Me.TB_Drawing_SUB02_PointCompareSollIst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB02_PointCompareSollIst.Enabled = False
        Me.TB_Drawing_SUB02_PointCompareSollIst.Image = My.Resources.Resources.AG_SOLLIST_32x32_TORTERIO
        Me.TB_Drawing_SUB02_PointCompareSollIst.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB02_PointCompareSollIst.Name = "TB_Drawing_SUB02_PointCompareSollIst"
        Me.TB_Drawing_SUB02_PointCompareSollIst.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB02_PointCompareSollIst.Tag = "MEN02;AG_PointsCompare"
        Me.TB_Drawing_SUB02_PointCompareSollIst.Text = "Soll-Ist Vergleich"
        Me.TB_Drawing_SUB02_PointCompareSollIst.ToolTipText = "Vergleich von Soll- mit Ist-Koordinaten" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: SOLLIST"
        '
        'TB_Drawing_SUB03_Attrib_DUMMY
        '
        Me.TB_Drawing_SUB03_Attrib_DUMMY.AutoSize = False
        Me.TB_Drawing_SUB03_Attrib_DUMMY.AutoToolTip = False
        Me.TB_Drawing_SUB03_Attrib_DUMMY.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB03_Attrib_DUMMY.Enabled = False
        Me.TB_Drawing_SUB03_Attrib_DUMMY.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TB_Drawing_SUB03_Attrib_DUMMY.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB03_Attrib_DUMMY.Name = "TB_Drawing_SUB03_Attrib_DUMMY"
        Me.TB_Drawing_SUB03_Attrib_DUMMY.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB03_Attrib_DUMMY.Tag = "MEN03;AG_notImplementedYet"
        Me.TB_Drawing_SUB03_Attrib_DUMMY.Text = "<not implemented yet>"
        '
        'TB_Drawing_SUB04_BlockInsert
        '
        Me.TB_Drawing_SUB04_BlockInsert.AutoSize = False
        Me.TB_Drawing_SUB04_BlockInsert.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockInsert.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockInsert.Image = My.Resources.Resources.AG_BLKEINF_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockInsert.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockInsert.Name = "TB_Drawing_SUB04_BlockInsert"
        Me.TB_Drawing_SUB04_BlockInsert.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockInsert.Tag = "MEN04;AG_Punkt"
        Me.TB_Drawing_SUB04_BlockInsert.Text = "Einfügen"
        Me.TB_Drawing_SUB04_BlockInsert.ToolTipText = "Blöcke maßstäblich einfügen, entsprechend der Größendefinition in der BDD einfüge" & _
    "n" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: BLKEINF" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB04_BlockRotate
        '
        Me.TB_Drawing_SUB04_BlockRotate.AutoSize = False
        Me.TB_Drawing_SUB04_BlockRotate.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockRotate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockRotate.Image = My.Resources.Resources.AG_BLKDREH_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockRotate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockRotate.Name = "TB_Drawing_SUB04_BlockRotate"
        Me.TB_Drawing_SUB04_BlockRotate.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockRotate.Tag = "MEN04;AG_BlockRotate"
        Me.TB_Drawing_SUB04_BlockRotate.Text = "Drehen"
        Me.TB_Drawing_SUB04_BlockRotate.ToolTipText = "Blöcke um ihren Einfügepunkt drehen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: BLKDREH"
        '
        'TB_Drawing_SUB04_BlockScale
        '
        Me.TB_Drawing_SUB04_BlockScale.AutoSize = False
        Me.TB_Drawing_SUB04_BlockScale.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockScale.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockScale.Image = My.Resources.Resources.AG_BLKSKAL_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockScale.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockScale.Name = "TB_Drawing_SUB04_BlockScale"
        Me.TB_Drawing_SUB04_BlockScale.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockScale.Tag = "MEN04;AG_BlockScale"
        Me.TB_Drawing_SUB04_BlockScale.Text = "Skalieren"
        Me.TB_Drawing_SUB04_BlockScale.ToolTipText = "Blöcke um ihren Einfügepunkt skalieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: BLKSKAL"
        '
        'TB_Drawing_SUB04_BlockTransform
        '
        Me.TB_Drawing_SUB04_BlockTransform.AutoSize = False
        Me.TB_Drawing_SUB04_BlockTransform.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockTransform.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockTransform.Enabled = False
        Me.TB_Drawing_SUB04_BlockTransform.Image = My.Resources.Resources.AG_BLKTRANS_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockTransform.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockTransform.Name = "TB_Drawing_SUB04_BlockTransform"
        Me.TB_Drawing_SUB04_BlockTransform.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockTransform.Tag = "MEN04;AG_BlockTransform"
        Me.TB_Drawing_SUB04_BlockTransform.Text = "Transformieren"
        Me.TB_Drawing_SUB04_BlockTransform.ToolTipText = "Block auf 2 Punkte transformieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: BLKTRANS"
        '
        'TB_Drawing_SUB04_BlockInsertOnVP
        '
        Me.TB_Drawing_SUB04_BlockInsertOnVP.AutoSize = False
        Me.TB_Drawing_SUB04_BlockInsertOnVP.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockInsertOnVP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockInsertOnVP.Image = My.Resources.Resources.AG_BLKEINVP_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockInsertOnVP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockInsertOnVP.Name = "TB_Drawing_SUB04_BlockInsertOnVP"
        Me.TB_Drawing_SUB04_BlockInsertOnVP.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockInsertOnVP.Tag = "MEN04;AG_BlockOnVP"
        Me.TB_Drawing_SUB04_BlockInsertOnVP.Text = "Auf VP einfügen"
        Me.TB_Drawing_SUB04_BlockInsertOnVP.ToolTipText = "Blöcke auf VPs einfügen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: BLKEINFVP"
        '
        'TB_Drawing_SUB04_BlockInsertOnPolyline
        '
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.AutoSize = False
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.Image = My.Resources.Resources.HMap_PointAlongCurve_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.Name = "TB_Drawing_SUB04_BlockInsertOnPolyline"
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.Tag = "MEN04;HMapPointAlongCurve"
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.Text = "Blöcke entlang Polylinien einfügen"
        Me.TB_Drawing_SUB04_BlockInsertOnPolyline.ToolTipText = "Blöcke an Vertices von Polylinien einfügen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: HMapPointAlongCurve"
        '
        'TB_Drawing_SUB04_DrawOrder
        '
        Me.TB_Drawing_SUB04_DrawOrder.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_DrawOrder.Image = My.Resources.Resources.HMap_DRAWORDER_32x32_TORTERIO
        Me.TB_Drawing_SUB04_DrawOrder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_DrawOrder.Name = "TB_Drawing_SUB04_DrawOrder"
        Me.TB_Drawing_SUB04_DrawOrder.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB04_DrawOrder.Tag = "MEN04;AG_DrawOrder"
        Me.TB_Drawing_SUB04_DrawOrder.Text = "Zeichnungsreihenfolge herstellen"
        Me.TB_Drawing_SUB04_DrawOrder.ToolTipText = "Blöcke Anzeigenreihenfolge aktualisieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_DRAWORDER" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB04_BlockZtoH
        '
        Me.TB_Drawing_SUB04_BlockZtoH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockZtoH.Image = My.Resources.Resources.HMap_BLOCK_ZtoH_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockZtoH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockZtoH.Name = "TB_Drawing_SUB04_BlockZtoH"
        Me.TB_Drawing_SUB04_BlockZtoH.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB04_BlockZtoH.Tag = "MEN04;AG_PunktZtoH"
        Me.TB_Drawing_SUB04_BlockZtoH.Text = "Block Z zu Höhe"
        Me.TB_Drawing_SUB04_BlockZtoH.ToolTipText = "Block Z auf Wert der Höhe setzen, oder auf 0 setzen." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_PUNKTZTOH" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB04_BlockInterpolate
        '
        Me.TB_Drawing_SUB04_BlockInterpolate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockInterpolate.Image = My.Resources.Resources.HMap_INTERPOLATE_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockInterpolate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockInterpolate.Name = "TB_Drawing_SUB04_BlockInterpolate"
        Me.TB_Drawing_SUB04_BlockInterpolate.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB04_BlockInterpolate.Tag = "MEN04;AG_PunktInterpolate"
        Me.TB_Drawing_SUB04_BlockInterpolate.Text = "Punkthöhe interpolieren"
        Me.TB_Drawing_SUB04_BlockInterpolate.ToolTipText = "Punkthöhe interpolieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_PUNKTINTERPOLATE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB04_BlockReplace
        '
        Me.TB_Drawing_SUB04_BlockReplace.AutoSize = False
        Me.TB_Drawing_SUB04_BlockReplace.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockReplace.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockReplace.Enabled = False
        Me.TB_Drawing_SUB04_BlockReplace.Image = My.Resources.Resources.AG_BLKTAU_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockReplace.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockReplace.Name = "TB_Drawing_SUB04_BlockReplace"
        Me.TB_Drawing_SUB04_BlockReplace.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockReplace.Tag = "MEN04;AG_BlockExchange"
        Me.TB_Drawing_SUB04_BlockReplace.Text = "Austauschen"
        Me.TB_Drawing_SUB04_BlockReplace.ToolTipText = "Blöcke austauschen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl BLKTAUSCH"
        '
        'TB_Drawing_SUB04_BlockScaleToPlanscale
        '
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.AutoSize = False
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.Enabled = False
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.Image = My.Resources.Resources.AG_BLKANPAS_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.Name = "TB_Drawing_SUB04_BlockScaleToPlanscale"
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.Tag = "MEN04;AG_BlockScaleToPlanscale"
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.Text = "Maßstäblich anpassen"
        Me.TB_Drawing_SUB04_BlockScaleToPlanscale.ToolTipText = "Blöcke entsprechend Ihrer Definition in der BDD anpassen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: BLKANPASS"
        '
        'TB_Drawing_SUB04_BlockFlurstueck
        '
        Me.TB_Drawing_SUB04_BlockFlurstueck.AutoSize = False
        Me.TB_Drawing_SUB04_BlockFlurstueck.AutoToolTip = False
        Me.TB_Drawing_SUB04_BlockFlurstueck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB04_BlockFlurstueck.Enabled = False
        Me.TB_Drawing_SUB04_BlockFlurstueck.Image = My.Resources.Resources.AG_FLSTKNR_32x32_TORTERIO
        Me.TB_Drawing_SUB04_BlockFlurstueck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB04_BlockFlurstueck.Name = "TB_Drawing_SUB04_BlockFlurstueck"
        Me.TB_Drawing_SUB04_BlockFlurstueck.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB04_BlockFlurstueck.Tag = "MEN04;AG_BlockFlurstueck"
        Me.TB_Drawing_SUB04_BlockFlurstueck.Text = "Flurstücksnummer"
        Me.TB_Drawing_SUB04_BlockFlurstueck.ToolTipText = "Flurstücksnummer als Block mit Attribut darstellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: FLSTKSNR"
        '
        'TB_Drawing_SUB05_DrawMauer
        '
        Me.TB_Drawing_SUB05_DrawMauer.AutoSize = False
        Me.TB_Drawing_SUB05_DrawMauer.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawMauer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawMauer.Image = My.Resources.Resources.AG_MAUER_32x32_TORTERIO
        Me.TB_Drawing_SUB05_DrawMauer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawMauer.Name = "TB_Drawing_SUB05_DrawMauer"
        Me.TB_Drawing_SUB05_DrawMauer.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawMauer.Tag = "MEN05;AG_Mauer"
        Me.TB_Drawing_SUB05_DrawMauer.Text = "Mauer"
        Me.TB_Drawing_SUB05_DrawMauer.ToolTipText = "Mauer aus Polylinie oder Spline konstruieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_MAUER"
        '
        'TB_Drawing_SUB05_DrawZaun
        '
        Me.TB_Drawing_SUB05_DrawZaun.AutoSize = False
        Me.TB_Drawing_SUB05_DrawZaun.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawZaun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawZaun.Image = My.Resources.Resources.AG_ZAUN_32x32_TORTERIO
        Me.TB_Drawing_SUB05_DrawZaun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawZaun.Name = "TB_Drawing_SUB05_DrawZaun"
        Me.TB_Drawing_SUB05_DrawZaun.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawZaun.Tag = "MEN05;AG_Zaun"
        Me.TB_Drawing_SUB05_DrawZaun.Text = "Zaun"
        Me.TB_Drawing_SUB05_DrawZaun.ToolTipText = "Zaun aus Polylinie oder Spline konstruieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_ZAUN"
        '
        'TB_Drawing_SUB05_DrawBoeschung
        '
        Me.TB_Drawing_SUB05_DrawBoeschung.AutoSize = False
        Me.TB_Drawing_SUB05_DrawBoeschung.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawBoeschung.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawBoeschung.Image = My.Resources.Resources.AG_BOESCH_32x32_TORTERIO
        Me.TB_Drawing_SUB05_DrawBoeschung.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawBoeschung.Name = "TB_Drawing_SUB05_DrawBoeschung"
        Me.TB_Drawing_SUB05_DrawBoeschung.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawBoeschung.Tag = "MEN05;AG_Boesch"
        Me.TB_Drawing_SUB05_DrawBoeschung.Text = "Böschung"
        Me.TB_Drawing_SUB05_DrawBoeschung.ToolTipText = "Böschung erstellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_BOESCH"
        '
        'TB_Drawing_SUB05_DrawTreppe
        '
        Me.TB_Drawing_SUB05_DrawTreppe.AutoSize = False
        Me.TB_Drawing_SUB05_DrawTreppe.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawTreppe.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawTreppe.Image = My.Resources.Resources.AG_TREPPE_32x32_TORTERIO
        Me.TB_Drawing_SUB05_DrawTreppe.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawTreppe.Name = "TB_Drawing_SUB05_DrawTreppe"
        Me.TB_Drawing_SUB05_DrawTreppe.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawTreppe.Tag = "MEN05;AG_Treppe"
        Me.TB_Drawing_SUB05_DrawTreppe.Text = "Treppe"
        Me.TB_Drawing_SUB05_DrawTreppe.ToolTipText = "Treppe erstellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_TREPPE"
        '
        'TB_Drawing_SUB05_DrawDimOrtho
        '
        Me.TB_Drawing_SUB05_DrawDimOrtho.AutoSize = False
        Me.TB_Drawing_SUB05_DrawDimOrtho.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawDimOrtho.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawDimOrtho.Enabled = False
        Me.TB_Drawing_SUB05_DrawDimOrtho.Image = My.Resources.Resources.AG_ORTHO_32x32_TORTERIO
        Me.TB_Drawing_SUB05_DrawDimOrtho.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawDimOrtho.Name = "TB_Drawing_SUB05_DrawDimOrtho"
        Me.TB_Drawing_SUB05_DrawDimOrtho.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawDimOrtho.Tag = "MEN05;AG_DrawDimOrtho"
        Me.TB_Drawing_SUB05_DrawDimOrtho.Text = "Orthogonalvermaßung"
        Me.TB_Drawing_SUB05_DrawDimOrtho.ToolTipText = "Orthogonalbemaßung erstellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: ORTHOMASS"
        '
        'TB_Drawing_SUB05_DrawDimensionByPoint
        '
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.AutoSize = False
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.Image = My.Resources.Resources.AG_DIM1_99x99_TORTERIO
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.Name = "TB_Drawing_SUB05_DrawDimensionByPoint"
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.Tag = "MEN05;AG_BEMASSUNG_PKT"
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.Text = "Sperrmaß durch Punkte zeigen"
        Me.TB_Drawing_SUB05_DrawDimensionByPoint.ToolTipText = "Erzeugen einer Sperrbemaßung durch Zeigen von " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Punkten" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_BEMASSU" & _
    "NG_PKT"
        '
        'TB_Drawing_SUB05_DrawDimensionByPolyline
        '
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.AutoSize = False
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.Image = My.Resources.Resources.AG_DIM2_99x99_TORTERIO
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.Name = "TB_Drawing_SUB05_DrawDimensionByPolyline"
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.Tag = "MEN05;AG_BEMASSUNG_PLINE"
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.Text = "Sperrmaß entlang Polylinie"
        Me.TB_Drawing_SUB05_DrawDimensionByPolyline.ToolTipText = "Erstellt Bemaßungen entlang (geraden)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Polylinien-Segementen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_BEMASSUNG_PLINE"
        '
        'TB_Drawing_SUB05_Draw3DPolyFrom2D
        '
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.AutoSize = False
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.AutoToolTip = False
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.Image = My.Resources.Resources.AG_MACH3D_32x32_TORTERIO
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.Name = "TB_Drawing_SUB05_Draw3DPolyFrom2D"
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.Tag = "MEN05;AG_DRAW3DFROM2D"
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.Text = "3D-Polylinie aus 2D ableiten"
        Me.TB_Drawing_SUB05_Draw3DPolyFrom2D.ToolTipText = "3D-Polylinie aus 2D Objekten (Linien, Bögen, 2D-Polylinien) - Höhen aus VP" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: MACH3D"
        '
        'TB_Drawing_SUB05_DrawSpiral
        '
        Me.TB_Drawing_SUB05_DrawSpiral.AutoSize = False
        Me.TB_Drawing_SUB05_DrawSpiral.AutoToolTip = False
        Me.TB_Drawing_SUB05_DrawSpiral.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB05_DrawSpiral.Enabled = False
        Me.TB_Drawing_SUB05_DrawSpiral.Image = My.Resources.Resources.AG_KLOTOIDE_32x32_TORTERIO
        Me.TB_Drawing_SUB05_DrawSpiral.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB05_DrawSpiral.Name = "TB_Drawing_SUB05_DrawSpiral"
        Me.TB_Drawing_SUB05_DrawSpiral.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB05_DrawSpiral.Tag = "MEN05;AG_DrawSpiral"
        Me.TB_Drawing_SUB05_DrawSpiral.Text = "Klotoide"
        Me.TB_Drawing_SUB05_DrawSpiral.ToolTipText = "Klotoide nach einer beliebigen Kombination A, L, R, T sowie dR und R erstellen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: KLOTOID" & _
    "E"
        '
        'TB_Drawing_SUB06_CalcHelmertTrafo
        '
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.AutoSize = False
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.AutoToolTip = False
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.Enabled = False
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.Image = My.Resources.Resources.AG_TRANS_32x32_TORTERIO
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.Name = "TB_Drawing_SUB06_CalcHelmertTrafo"
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.Tag = "MEN06;AG_CalcHelmertTrafo"
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.Text = "Helmert Transformation"
        Me.TB_Drawing_SUB06_CalcHelmertTrafo.ToolTipText = "Berechnet eine Helmert-Transformation" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: TRANS"
        '
        'TB_Drawing_SUB06_CalcKleinpunkt
        '
        Me.TB_Drawing_SUB06_CalcKleinpunkt.AutoSize = False
        Me.TB_Drawing_SUB06_CalcKleinpunkt.AutoToolTip = False
        Me.TB_Drawing_SUB06_CalcKleinpunkt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB06_CalcKleinpunkt.Image = My.Resources.Resources.AG_KLEINPKT_32x32_TORTERIO
        Me.TB_Drawing_SUB06_CalcKleinpunkt.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB06_CalcKleinpunkt.Name = "TB_Drawing_SUB06_CalcKleinpunkt"
        Me.TB_Drawing_SUB06_CalcKleinpunkt.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB06_CalcKleinpunkt.Tag = "MEN06;AG_CalcKleinpunkt"
        Me.TB_Drawing_SUB06_CalcKleinpunkt.Text = "Kleinpunkt"
        Me.TB_Drawing_SUB06_CalcKleinpunkt.ToolTipText = "Kleinpunktberechnung mit Längenausgleich" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: KLEINPKT"
        '
        'TB_Drawing_SUB06_CalcZwangspunktDiag
        '
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.AutoSize = False
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.AutoToolTip = False
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.Enabled = False
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.Image = CType(resources.GetObject("TB_Drawing_SUB06_CalcZwangspunktDiag.Image"), System.Drawing.Image)
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.Name = "TB_Drawing_SUB06_CalcZwangspunktDiag"
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.Tag = "MEN06;AG_CalcZwangspunktDiag"
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.Text = "Zwangspunktdiagnose"
        Me.TB_Drawing_SUB06_CalcZwangspunktDiag.ToolTipText = "Punkte auf bestehende Trasse loten" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: ZPD"
        '
        'TB_Drawing_SUB07_ToolsTextScale
        '
        Me.TB_Drawing_SUB07_ToolsTextScale.AutoSize = False
        Me.TB_Drawing_SUB07_ToolsTextScale.AutoToolTip = False
        Me.TB_Drawing_SUB07_ToolsTextScale.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB07_ToolsTextScale.Image = My.Resources.Resources.AG_TXTSKAL_32x32_TORTERIO
        Me.TB_Drawing_SUB07_ToolsTextScale.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB07_ToolsTextScale.Name = "TB_Drawing_SUB07_ToolsTextScale"
        Me.TB_Drawing_SUB07_ToolsTextScale.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB07_ToolsTextScale.Tag = "MEN07;AG_TextScale"
        Me.TB_Drawing_SUB07_ToolsTextScale.Text = "Texte skalieren"
        Me.TB_Drawing_SUB07_ToolsTextScale.ToolTipText = "Skaliert ein- und mehrzeilige Texte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: TXTSKAL"
        '
        'TB_Drawing_SUB07_ToolsTextUnderline
        '
        Me.TB_Drawing_SUB07_ToolsTextUnderline.AutoSize = False
        Me.TB_Drawing_SUB07_ToolsTextUnderline.AutoToolTip = False
        Me.TB_Drawing_SUB07_ToolsTextUnderline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB07_ToolsTextUnderline.Image = My.Resources.Resources.AG_TXTUNTER_32x32_TORTERIO
        Me.TB_Drawing_SUB07_ToolsTextUnderline.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB07_ToolsTextUnderline.Name = "TB_Drawing_SUB07_ToolsTextUnderline"
        Me.TB_Drawing_SUB07_ToolsTextUnderline.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB07_ToolsTextUnderline.Tag = "MEN07;AG_TextUnderline"
        Me.TB_Drawing_SUB07_ToolsTextUnderline.Text = "Text unterstreichen"
        Me.TB_Drawing_SUB07_ToolsTextUnderline.ToolTipText = "Text unterstreichen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: TXTUNTER"
        '
        'TB_Drawing_SUB07_ToolsTextLesbar
        '
        Me.TB_Drawing_SUB07_ToolsTextLesbar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB07_ToolsTextLesbar.Image = My.Resources.Resources.HMap_TEXTLESBAR_32x32_TORTERIO
        Me.TB_Drawing_SUB07_ToolsTextLesbar.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB07_ToolsTextLesbar.Name = "TB_Drawing_SUB07_ToolsTextLesbar"
        Me.TB_Drawing_SUB07_ToolsTextLesbar.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB07_ToolsTextLesbar.Tag = "MEN07;AG_TextLesbar"
        Me.TB_Drawing_SUB07_ToolsTextLesbar.Text = "Text Lesbar (Blockattribute bekannter Blöcke)"
        Me.TB_Drawing_SUB07_ToolsTextLesbar.ToolTipText = "Text unterstreichen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_TEXTLESBAR"
        '
        'TB_Drawing_SUB08_GsrtEinlesen
        '
        Me.TB_Drawing_SUB08_GsrtEinlesen.AutoSize = False
        Me.TB_Drawing_SUB08_GsrtEinlesen.AutoToolTip = False
        Me.TB_Drawing_SUB08_GsrtEinlesen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB08_GsrtEinlesen.Image = My.Resources.Resources.AG_GSRTEIN_32x32_TORTERIO
        Me.TB_Drawing_SUB08_GsrtEinlesen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB08_GsrtEinlesen.Name = "TB_Drawing_SUB08_GsrtEinlesen"
        Me.TB_Drawing_SUB08_GsrtEinlesen.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing_SUB08_GsrtEinlesen.Tag = "MEN08"
        Me.TB_Drawing_SUB08_GsrtEinlesen.Text = "GSRT einlesen"
        Me.TB_Drawing_SUB08_GsrtEinlesen.ToolTipText = "Graphik aus GSRT-Aufnahmedatei erzeugen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: GSRTEIN"
        '
        'TB_Drawing_SUB09_DgmCreate01
        '
        Me.TB_Drawing_SUB09_DgmCreate01.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB09_DgmCreate01.Image = My.Resources.Resources.HMap_DGMCreate01_32x32_TORTERIO
        Me.TB_Drawing_SUB09_DgmCreate01.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB09_DgmCreate01.Name = "TB_Drawing_SUB09_DgmCreate01"
        Me.TB_Drawing_SUB09_DgmCreate01.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB09_DgmCreate01.Tag = "MEN09;AG_DgmCreate01"
        Me.TB_Drawing_SUB09_DgmCreate01.Text = "DGM erzeugen"
        Me.TB_Drawing_SUB09_DgmCreate01.ToolTipText = "DGM erzeugen auf Basis Vermessungpunkte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_DGMCREATE01"
        '
        'TB_Drawing_SUB09_DgmBreaklineUpdate
        '
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.Image = My.Resources.Resources.HMap_DGMBreaklineUpdate_32x32_TORTERIO
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.Name = "TB_Drawing_SUB09_DgmBreaklineUpdate"
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.Tag = "MEN09;AG_DgmBreaklineUpdate"
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.Text = "DGM Bruchkanten einrechnen/aktualisieren"
        Me.TB_Drawing_SUB09_DgmBreaklineUpdate.ToolTipText = "DGM Bruchkanten einrechnen/aktualisieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_DGMBREAKLINEUPDATE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB09_ProfileCreate
        '
        Me.TB_Drawing_SUB09_ProfileCreate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB09_ProfileCreate.Image = My.Resources.Resources.HMap_PROFILECreate_32x32_TORTERIO
        Me.TB_Drawing_SUB09_ProfileCreate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB09_ProfileCreate.Name = "TB_Drawing_SUB09_ProfileCreate"
        Me.TB_Drawing_SUB09_ProfileCreate.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB09_ProfileCreate.Tag = "MEN09;AG_ProfileCreate"
        Me.TB_Drawing_SUB09_ProfileCreate.Text = "Profil/Längenschnitt erzeugen"
        Me.TB_Drawing_SUB09_ProfileCreate.ToolTipText = "Profil/Längenschnitt erzeugen auf Basis Vermessungpunkte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_PROFILECREATE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB09_ProfileMove
        '
        Me.TB_Drawing_SUB09_ProfileMove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB09_ProfileMove.Image = My.Resources.Resources.HMap_PROFILEMove_32x32_TORTERIO
        Me.TB_Drawing_SUB09_ProfileMove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB09_ProfileMove.Name = "TB_Drawing_SUB09_ProfileMove"
        Me.TB_Drawing_SUB09_ProfileMove.Size = New System.Drawing.Size(34, 36)
        Me.TB_Drawing_SUB09_ProfileMove.Tag = "MEN09;AG_ProfileMove"
        Me.TB_Drawing_SUB09_ProfileMove.Text = "Längenschnitt schieben"
        Me.TB_Drawing_SUB09_ProfileMove.ToolTipText = "Profil/Längenschnitt verschieben" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_PROFILEMOVE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TB_Drawing_SUB09_ProfileUpdate
        '
        Me.TB_Drawing_SUB09_ProfileUpdate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing_SUB09_ProfileUpdate.Image = My.Resources.Resources.HMap_PROFILEUpdate_32x32_TORTERIO
        Me.TB_Drawing_SUB09_ProfileUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing_SUB09_ProfileUpdate.Name = "TB_Drawing_SUB09_ProfileUpdate"
        Me.TB_Drawing_SUB09_ProfileUpdate.Size = New System.Drawing.Size(36, 36)
        Me.TB_Drawing_SUB09_ProfileUpdate.Tag = "MEN09;AG_ProfileUpdate"
        Me.TB_Drawing_SUB09_ProfileUpdate.Text = "Längenschnitt aktualisieren"
        Me.TB_Drawing_SUB09_ProfileUpdate.ToolTipText = "Profil/Längenschnitt aktualisieren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Befehl: AG_PROFILEUPDATE" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'PAN_MenDist1
        '
        Me.PAN_MenDist1.Dock = System.Windows.Forms.DockStyle.Left
        Me.PAN_MenDist1.Location = New System.Drawing.Point(36, 0)
        Me.PAN_MenDist1.Name = "PAN_MenDist1"
        Me.PAN_MenDist1.Size = New System.Drawing.Size(3, 1780)
        Me.PAN_MenDist1.TabIndex = 3
        '
        'TS_Main
        '
        Me.TS_Main.AutoSize = False
        Me.TS_Main.Dock = System.Windows.Forms.DockStyle.Left
        Me.TS_Main.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.TS_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TB_Drawing, Me.TB_Points, Me.TB_Attributes, Me.TB_Blocks, Me.TB_Signature, Me.TB_Transform, Me.TB_Tools, Me.TB_Gsrt, Me.TB_Dgm})
        Me.TS_Main.Location = New System.Drawing.Point(0, 0)
        Me.TS_Main.Name = "TS_Main"
        Me.TS_Main.Size = New System.Drawing.Size(36, 1780)
        Me.TS_Main.TabIndex = 2
        Me.TS_Main.Text = "MEN_Main"
        '
        'TB_Drawing
        '
        Me.TB_Drawing.AutoSize = False
        Me.TB_Drawing.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Drawing.Image = My.Resources.Resources.AG_INITDWG_32x32_TORTERIO
        Me.TB_Drawing.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Drawing.Name = "TB_Drawing"
        Me.TB_Drawing.Size = New System.Drawing.Size(32, 32)
        Me.TB_Drawing.Tag = "MEN01;AG_DrawingSetup"
        Me.TB_Drawing.Text = "ZE"
        Me.TB_Drawing.ToolTipText = "Zeichnungseinstellungen"
        '
        'TB_Points
        '
        Me.TB_Points.AutoSize = False
        Me.TB_Points.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Points.Image = CType(resources.GetObject("TB_Points.Image"), System.Drawing.Image)
        Me.TB_Points.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Points.Name = "TB_Points"
        Me.TB_Points.Size = New System.Drawing.Size(32, 32)
        Me.TB_Points.Tag = "MEN02;AG_Points"
        Me.TB_Points.Text = "PKT"
        Me.TB_Points.ToolTipText = "Punktfunktionen"
        '
        'TB_Attributes
        '
        Me.TB_Attributes.AutoSize = False
        Me.TB_Attributes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Attributes.Enabled = False
        Me.TB_Attributes.Image = My.Resources.Resources.AG_ANSMACH_32x32_TORTERIO
        Me.TB_Attributes.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Attributes.Name = "TB_Attributes"
        Me.TB_Attributes.Size = New System.Drawing.Size(32, 32)
        Me.TB_Attributes.Tag = "MEN03;AG_Labels"
        Me.TB_Attributes.Text = "ATT"
        Me.TB_Attributes.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.TB_Attributes.ToolTipText = "Anschriebe"
        '
        'TB_Blocks
        '
        Me.TB_Blocks.AutoSize = False
        Me.TB_Blocks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Blocks.Image = My.Resources.Resources.AG_BLKEINF_32x32_TORTERIO
        Me.TB_Blocks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Blocks.Name = "TB_Blocks"
        Me.TB_Blocks.Size = New System.Drawing.Size(32, 32)
        Me.TB_Blocks.Tag = "MEN04;AG_Punkt"
        Me.TB_Blocks.Text = "BLK"
        Me.TB_Blocks.ToolTipText = "Blockfunktionen"
        '
        'TB_Signature
        '
        Me.TB_Signature.AutoSize = False
        Me.TB_Signature.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Signature.Image = My.Resources.Resources.AG_MAUER_32x32_TORTERIO
        Me.TB_Signature.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Signature.Name = "TB_Signature"
        Me.TB_Signature.Size = New System.Drawing.Size(32, 32)
        Me.TB_Signature.Tag = "MEN05;AG_Signatures"
        Me.TB_Signature.Text = "SIG"
        Me.TB_Signature.ToolTipText = "Signaturen"
        '
        'TB_Transform
        '
        Me.TB_Transform.AutoSize = False
        Me.TB_Transform.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Transform.Image = My.Resources.Resources.AG_TRANS_32x32_TORTERIO
        Me.TB_Transform.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Transform.Name = "TB_Transform"
        Me.TB_Transform.Size = New System.Drawing.Size(32, 32)
        Me.TB_Transform.Tag = "MEN06;AG_Transformation"
        Me.TB_Transform.Text = "CALC"
        Me.TB_Transform.ToolTipText = "Rechnen"
        '
        'TB_Tools
        '
        Me.TB_Tools.AutoSize = False
        Me.TB_Tools.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Tools.Image = My.Resources.Resources.AG_TXTSKAL_32x32_TORTERIO
        Me.TB_Tools.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Tools.Name = "TB_Tools"
        Me.TB_Tools.Size = New System.Drawing.Size(32, 32)
        Me.TB_Tools.Tag = "MEN07;AG_Tools"
        Me.TB_Tools.Text = "TEXT"
        Me.TB_Tools.ToolTipText = "Textfunktionen"
        '
        'TB_Gsrt
        '
        Me.TB_Gsrt.AutoSize = False
        Me.TB_Gsrt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Gsrt.Enabled = False
        Me.TB_Gsrt.Image = My.Resources.Resources.AG_GSRTEIN_32x32_TORTERIO
        Me.TB_Gsrt.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Gsrt.Name = "TB_Gsrt"
        Me.TB_Gsrt.Size = New System.Drawing.Size(32, 32)
        Me.TB_Gsrt.Tag = "MEN08;AG_GSRT"
        Me.TB_Gsrt.Text = "GSRT"
        '
        'TB_Dgm
        '
        Me.TB_Dgm.AutoSize = False
        Me.TB_Dgm.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TB_Dgm.Image = My.Resources.Resources.HMap_DGMCreate01_32x32_TORTERIO
        Me.TB_Dgm.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TB_Dgm.Name = "TB_Dgm"
        Me.TB_Dgm.Size = New System.Drawing.Size(34, 36)
        Me.TB_Dgm.Tag = "MEN09;AG_DGM"
        Me.TB_Dgm.Text = "DGM"
        Me.TB_Dgm.ToolTipText = "DGM Funktionen"
        '
        'L_Main
        '
        Me.L_Main.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_Main.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_Main.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_Main.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_Main.Location = New System.Drawing.Point(0, 0)
        Me.L_Main.Margin = New System.Windows.Forms.Padding(0)
        Me.L_Main.Name = "L_Main"
        Me.L_Main.Size = New System.Drawing.Size(335, 18)
        Me.L_Main.TabIndex = 1
        Me.L_Main.Text = "Autograf"
        '
        'UC_HMapAG01
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PAN_OuterBorder)
        Me.Name = "UC_HMapAG01"
        Me.Size = New System.Drawing.Size(337, 1800)
        Me.PAN_OuterBorder.ResumeLayout(False)
        Me.PAN_Menu.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.PAN_CommandProperties.ResumeLayout(False)
        Me.PAN_CommandProperties.PerformLayout()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.TS_Sub.ResumeLayout(False)
        Me.TS_Sub.PerformLayout()
        Me.TS_Main.ResumeLayout(False)
        Me.TS_Main.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PAN_OuterBorder As System.Windows.Forms.Panel
    Friend WithEvents PAN_Menu As System.Windows.Forms.Panel
    Friend WithEvents TS_Main As System.Windows.Forms.ToolStrip
    Friend WithEvents TB_Drawing As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Points As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Attributes As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Blocks As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Signature As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Transform As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Tools As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Gsrt As System.Windows.Forms.ToolStripButton
    Friend WithEvents L_Main As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PAN_MenDist2 As System.Windows.Forms.Panel
    Friend WithEvents TS_Sub As System.Windows.Forms.ToolStrip
    Friend WithEvents TB_Drawing_SUB01_DrawingInitialize As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB01_ControlfileEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB01_Info As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointInsert As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointCreateOnObjects As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointManipulate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointExport As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointList As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointZoom As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointUseForCoordinateInput As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointElevCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB02_PointCompareSollIst As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB03_Attrib_DUMMY As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockInsert As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockRotate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockScale As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockTransform As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockInsertOnVP As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockReplace As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockScaleToPlanscale As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockFlurstueck As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawMauer As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawZaun As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawBoeschung As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawTreppe As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawDimOrtho As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_Draw3DPolyFrom2D As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawSpiral As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB06_CalcHelmertTrafo As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB06_CalcKleinpunkt As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB06_CalcZwangspunktDiag As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB07_ToolsTextScale As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB07_ToolsTextUnderline As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB08_GsrtEinlesen As System.Windows.Forms.ToolStripButton
    Friend WithEvents PAN_MenDist1 As System.Windows.Forms.Panel
    Friend WithEvents PAN_CommandProperties As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents CMD_CommandStartBottom As System.Windows.Forms.Button
    Friend WithEvents TT_Main As System.Windows.Forms.ToolTip
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents CMD_CommandStartTop As System.Windows.Forms.Button
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents CHK_MenuSideLeft As System.Windows.Forms.CheckBox
    Friend WithEvents PG_CommandSettings As System.Windows.Forms.PropertyGrid
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TXT_CommandName As System.Windows.Forms.TextBox
    Friend WithEvents CHK_MenuMainAsLetter As System.Windows.Forms.CheckBox
    Friend WithEvents CHK_MenuUseWithClick As System.Windows.Forms.CheckBox
    Friend WithEvents TB_Drawing_SUB04_DrawOrder As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB07_ToolsTextLesbar As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockZtoH As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockInterpolate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Dgm As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB09_DgmCreate01 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB09_ProfileCreate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB09_ProfileMove As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB09_ProfileUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB09_DgmBreaklineUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB04_BlockInsertOnPolyline As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawDimensionByPoint As System.Windows.Forms.ToolStripButton
    Friend WithEvents TB_Drawing_SUB05_DrawDimensionByPolyline As System.Windows.Forms.ToolStripButton

End Class
