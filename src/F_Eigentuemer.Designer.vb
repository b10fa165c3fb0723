<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_Eigentuemer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_Eigentuemer))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CMD_Cancel = New System.Windows.Forms.Button()
        Me.CMD_OK = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.CHK_ReplaceOESTERREICH = New System.Windows.Forms.CheckBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.COMB_BANUVersion = New System.Windows.Forms.ComboBox()
        Me.TXT_BlockPositionRelative = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CHK_ReplaceToManualPosition = New System.Windows.Forms.CheckBox()
        Me.TXT_BlockName = New System.Windows.Forms.TextBox()
        Me.TXT_LayerName = New System.Windows.Forms.TextBox()
        Me.CMD_UncheckAll = New System.Windows.Forms.Button()
        Me.CMD_CheckAll = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TREE_GstEzEigentuemer = New System.Windows.Forms.TreeView()
        Me.CMD_FileSelect_EzToEigentuemer = New System.Windows.Forms.Button()
        Me.CMD_FileSelect_GstToEZ = New System.Windows.Forms.Button()
        Me.TXT_FileName_EzToEigentuemer = New System.Windows.Forms.TextBox()
        Me.TXT_FileName_GstToEZ = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TT_MAIN = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CMD_Cancel)
        Me.Panel1.Controls.Add(Me.CMD_OK)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 447)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(678, 25)
        Me.Panel1.TabIndex = 1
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
        Me.CMD_OK.Size = New System.Drawing.Size(535, 22)
        Me.CMD_OK.TabIndex = 2
        Me.CMD_OK.Text = "A U S F Ü H R E N"
        Me.TT_MAIN.SetToolTip(Me.CMD_OK, "Alle selektierten Grundstücke (die über Eigentümer verfügen)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "werden mit Eigentümerdaten be" & _
                "schriftet.")
        Me.CMD_OK.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.CHK_ReplaceOESTERREICH)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.TXT_BlockPositionRelative)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.CHK_ReplaceToManualPosition)
        Me.Panel2.Controls.Add(Me.TXT_BlockName)
        Me.Panel2.Controls.Add(Me.TXT_LayerName)
        Me.Panel2.Controls.Add(Me.CMD_UncheckAll)
        Me.Panel2.Controls.Add(Me.CMD_CheckAll)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.Label3)
        Me.Panel2.Controls.Add(Me.TREE_GstEzEigentuemer)
        Me.Panel2.Controls.Add(Me.CMD_FileSelect_EzToEigentuemer)
        Me.Panel2.Controls.Add(Me.CMD_FileSelect_GstToEZ)
        Me.Panel2.Controls.Add(Me.TXT_FileName_EzToEigentuemer)
        Me.Panel2.Controls.Add(Me.TXT_FileName_GstToEZ)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(678, 447)
        Me.Panel2.TabIndex = 2
        '
        'CHK_ReplaceOESTERREICH
        '
        Me.CHK_ReplaceOESTERREICH.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_ReplaceOESTERREICH.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_ReplaceOESTERREICH.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_ReplaceOESTERREICH.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_ReplaceOESTERREICH.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_ReplaceOESTERREICH.Location = New System.Drawing.Point(476, 404)
        Me.CHK_ReplaceOESTERREICH.Name = "CHK_ReplaceOESTERREICH"
        Me.CHK_ReplaceOESTERREICH.Size = New System.Drawing.Size(199, 17)
        Me.CHK_ReplaceOESTERREICH.TabIndex = 38
        Me.CHK_ReplaceOESTERREICH.Text = "Text 'Österreich' entfernen:"
        Me.TT_MAIN.SetToolTip(Me.CHK_ReplaceOESTERREICH, "Wird dieses aktiviert, werden aus den Adressangaben" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "der Wortlaut ""Österreich"" entfernt.")
        Me.CHK_ReplaceOESTERREICH.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.COMB_BANUVersion)
        Me.Panel3.Location = New System.Drawing.Point(569, 381)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(106, 20)
        Me.Panel3.TabIndex = 36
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
        Me.COMB_BANUVersion.Size = New System.Drawing.Size(107, 21)
        Me.COMB_BANUVersion.TabIndex = 0
        '
        'TXT_BlockPositionRelative
        '
        Me.TXT_BlockPositionRelative.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_BlockPositionRelative.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_BlockPositionRelative.Location = New System.Drawing.Point(217, 424)
        Me.TXT_BlockPositionRelative.Name = "TXT_BlockPositionRelative"
        Me.TXT_BlockPositionRelative.Size = New System.Drawing.Size(253, 20)
        Me.TXT_BlockPositionRelative.TabIndex = 34
        Me.TT_MAIN.SetToolTip(Me.TXT_BlockPositionRelative, "Blockposition relativ zur Grundstücksnummer" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "der DKM. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Es sind die beiden Werte" & _
                " für X und Y so einzugeben wie ein Punkt " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "in AutoCAD, also z.B: 1.0,-5.5")
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(3, 426)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(270, 17)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "Blockpositionierung (Verschiebung X,Y):"
        '
        'CHK_ReplaceToManualPosition
        '
        Me.CHK_ReplaceToManualPosition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_ReplaceToManualPosition.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_ReplaceToManualPosition.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CHK_ReplaceToManualPosition.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_ReplaceToManualPosition.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_ReplaceToManualPosition.Location = New System.Drawing.Point(476, 424)
        Me.CHK_ReplaceToManualPosition.Name = "CHK_ReplaceToManualPosition"
        Me.CHK_ReplaceToManualPosition.Size = New System.Drawing.Size(199, 17)
        Me.CHK_ReplaceToManualPosition.TabIndex = 33
        Me.CHK_ReplaceToManualPosition.Text = "Position manuell festlegen:"
        Me.TT_MAIN.SetToolTip(Me.CHK_ReplaceToManualPosition, "Wird dieses aktiviert, werden die Eigentümer vorerst" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "an der Vorgabeposition in bezug auf die G" & _
                "rundstücks-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nummer positioniert und nachfolgend kann jeder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Eigentümer-Block repositioniert werden.")
        Me.CHK_ReplaceToManualPosition.UseVisualStyleBackColor = True
        '
        'TXT_BlockName
        '
        Me.TXT_BlockName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_BlockName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_BlockName.Location = New System.Drawing.Point(217, 382)
        Me.TXT_BlockName.Name = "TXT_BlockName"
        Me.TXT_BlockName.Size = New System.Drawing.Size(253, 20)
        Me.TXT_BlockName.TabIndex = 9
        Me.TT_MAIN.SetToolTip(Me.TXT_BlockName, "Blockname, der für die Beschriftung zu verwenden ist." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Der Block muss im Symbolverzeichnis von HMap enth" & _
                "alten" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "sein, hier ist nur der Blockname anzugeben, kein Verzeichnis.")
        '
        'TXT_LayerName
        '
        Me.TXT_LayerName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_LayerName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_LayerName.Location = New System.Drawing.Point(217, 403)
        Me.TXT_LayerName.Name = "TXT_LayerName"
        Me.TXT_LayerName.Size = New System.Drawing.Size(253, 20)
        Me.TXT_LayerName.TabIndex = 8
        Me.TT_MAIN.SetToolTip(Me.TXT_LayerName, "Layer, auf welchem der Block einzusetzten ist." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Wenn dieser Wert leer ist, dann wird der Block" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "auf den aktuellen Layer" & _
                " gelegt.")
        '
        'CMD_UncheckAll
        '
        Me.CMD_UncheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_UncheckAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_UncheckAll.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_UncheckAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_UncheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_UncheckAll.Image = CType(resources.GetObject("CMD_UncheckAll.Image"), System.Drawing.Image)
        Me.CMD_UncheckAll.Location = New System.Drawing.Point(653, 72)
        Me.CMD_UncheckAll.Name = "CMD_UncheckAll"
        Me.CMD_UncheckAll.Size = New System.Drawing.Size(22, 20)
        Me.CMD_UncheckAll.TabIndex = 32
        Me.TT_MAIN.SetToolTip(Me.CMD_UncheckAll, "Alles deselektieren")
        '
        'CMD_CheckAll
        '
        Me.CMD_CheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_CheckAll.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CMD_CheckAll.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_CheckAll.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_CheckAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_CheckAll.Image = CType(resources.GetObject("CMD_CheckAll.Image"), System.Drawing.Image)
        Me.CMD_CheckAll.Location = New System.Drawing.Point(653, 50)
        Me.CMD_CheckAll.Name = "CMD_CheckAll"
        Me.CMD_CheckAll.Size = New System.Drawing.Size(22, 20)
        Me.CMD_CheckAll.TabIndex = 31
        Me.TT_MAIN.SetToolTip(Me.CMD_CheckAll, "Alles markieren/aktivieren")
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(3, 385)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(270, 17)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Blockname für Eigentümerbeschriftung:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(3, 406)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(270, 17)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Layername für Eigentümerbeschriftung:"
        '
        'TREE_GstEzEigentuemer
        '
        Me.TREE_GstEzEigentuemer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TREE_GstEzEigentuemer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TREE_GstEzEigentuemer.CheckBoxes = True
        Me.TREE_GstEzEigentuemer.Location = New System.Drawing.Point(6, 50)
        Me.TREE_GstEzEigentuemer.Name = "TREE_GstEzEigentuemer"
        Me.TREE_GstEzEigentuemer.Size = New System.Drawing.Size(646, 327)
        Me.TREE_GstEzEigentuemer.TabIndex = 6
        Me.TT_MAIN.SetToolTip(Me.TREE_GstEzEigentuemer, "Selektieren der Grundstücke, deren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Eigentümer am Grundstücksnummernblock" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "zu b" & _
                "eschriften sind")
        '
        'CMD_FileSelect_EzToEigentuemer
        '
        Me.CMD_FileSelect_EzToEigentuemer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_FileSelect_EzToEigentuemer.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_FileSelect_EzToEigentuemer.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSkyBlue
        Me.CMD_FileSelect_EzToEigentuemer.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSkyBlue
        Me.CMD_FileSelect_EzToEigentuemer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_FileSelect_EzToEigentuemer.Image = CType(resources.GetObject("CMD_FileSelect_EzToEigentuemer.Image"), System.Drawing.Image)
        Me.CMD_FileSelect_EzToEigentuemer.Location = New System.Drawing.Point(653, 26)
        Me.CMD_FileSelect_EzToEigentuemer.Name = "CMD_FileSelect_EzToEigentuemer"
        Me.CMD_FileSelect_EzToEigentuemer.Size = New System.Drawing.Size(22, 22)
        Me.CMD_FileSelect_EzToEigentuemer.TabIndex = 5
        Me.CMD_FileSelect_EzToEigentuemer.UseVisualStyleBackColor = True
        '
        'CMD_FileSelect_GstToEZ
        '
        Me.CMD_FileSelect_GstToEZ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_FileSelect_GstToEZ.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_FileSelect_GstToEZ.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LightSkyBlue
        Me.CMD_FileSelect_GstToEZ.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSkyBlue
        Me.CMD_FileSelect_GstToEZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_FileSelect_GstToEZ.Image = CType(resources.GetObject("CMD_FileSelect_GstToEZ.Image"), System.Drawing.Image)
        Me.CMD_FileSelect_GstToEZ.Location = New System.Drawing.Point(653, 6)
        Me.CMD_FileSelect_GstToEZ.Name = "CMD_FileSelect_GstToEZ"
        Me.CMD_FileSelect_GstToEZ.Size = New System.Drawing.Size(22, 22)
        Me.CMD_FileSelect_GstToEZ.TabIndex = 4
        Me.CMD_FileSelect_GstToEZ.UseVisualStyleBackColor = True
        '
        'TXT_FileName_EzToEigentuemer
        '
        Me.TXT_FileName_EzToEigentuemer.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_FileName_EzToEigentuemer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FileName_EzToEigentuemer.Location = New System.Drawing.Point(143, 27)
        Me.TXT_FileName_EzToEigentuemer.Name = "TXT_FileName_EzToEigentuemer"
        Me.TXT_FileName_EzToEigentuemer.Size = New System.Drawing.Size(509, 20)
        Me.TXT_FileName_EzToEigentuemer.TabIndex = 3
        Me.TT_MAIN.SetToolTip(Me.TXT_FileName_EzToEigentuemer, "Datei, in welcher Grundeigentümer und -anteile aufgelistet sind")
        '
        'TXT_FileName_GstToEZ
        '
        Me.TXT_FileName_GstToEZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_FileName_GstToEZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_FileName_GstToEZ.Location = New System.Drawing.Point(143, 6)
        Me.TXT_FileName_GstToEZ.Name = "TXT_FileName_GstToEZ"
        Me.TXT_FileName_GstToEZ.Size = New System.Drawing.Size(509, 20)
        Me.TXT_FileName_GstToEZ.TabIndex = 2
        Me.TT_MAIN.SetToolTip(Me.TXT_FileName_GstToEZ, "Name der Datei, in welcher Grundstücke aufgelistet sind")
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(3, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(166, 17)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Datei EZ ==> Eigentümer:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(166, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Datei EZ ==> Grundstück:"
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.Location = New System.Drawing.Point(478, 384)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(104, 17)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "BANU-Code Vers.:"
        '
        'F_Eigentuemer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 472)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "F_Eigentuemer"
        Me.Text = "F_Eigentuemer"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents CMD_Cancel As System.Windows.Forms.Button
    Friend WithEvents CMD_OK As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TXT_FileName_EzToEigentuemer As System.Windows.Forms.TextBox
    Friend WithEvents TXT_FileName_GstToEZ As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CMD_FileSelect_EzToEigentuemer As System.Windows.Forms.Button
    Friend WithEvents CMD_FileSelect_GstToEZ As System.Windows.Forms.Button
    Friend WithEvents TREE_GstEzEigentuemer As System.Windows.Forms.TreeView
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TXT_BlockName As System.Windows.Forms.TextBox
    Friend WithEvents TXT_LayerName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CMD_UncheckAll As System.Windows.Forms.Button
    Friend WithEvents CMD_CheckAll As System.Windows.Forms.Button
    Friend WithEvents TT_MAIN As System.Windows.Forms.ToolTip
    Friend WithEvents CHK_ReplaceToManualPosition As System.Windows.Forms.CheckBox
    Friend WithEvents TXT_BlockPositionRelative As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents COMB_BANUVersion As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CHK_ReplaceOESTERREICH As System.Windows.Forms.CheckBox
End Class
