Partial Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapMainUI))
        Me.CHK_PanVisible_DGM.Size = New System.Drawing.Size(28, 20)
        Me.CHK_PanVisible_DGM.TabIndex = 14
        Me.CHK_PanVisible_DGM.UseVisualStyleBackColor = False
        '
        'L_HMapMain_DGM
        '
        Me.L_HMapMain_DGM.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_HMapMain_DGM.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_HMapMain_DGM.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_HMapMain_DGM.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_HMapMain_DGM.Location = New System.Drawing.Point(0, 0)
        Me.L_HMapMain_DGM.Margin = New System.Windows.Forms.Padding(0)
        Me.L_HMapMain_DGM.Name = "L_HMapMain_DGM"
        Me.L_HMapMain_DGM.Size = New System.Drawing.Size(395, 18)
        Me.L_HMapMain_DGM.TabIndex = 1
        Me.L_HMapMain_DGM.Text = "Geländemodell / Profile / Schnitte"
        '
        'PAN_Dist01
        '
        Me.PAN_Dist01.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist01.Location = New System.Drawing.Point(0, 300)
        Me.PAN_Dist01.Name = "PAN_Dist01"
        Me.PAN_Dist01.Size = New System.Drawing.Size(397, 4)
        Me.PAN_Dist01.TabIndex = 2
        '
        'PAN_HMapMain_DrawEdit
        '
        Me.PAN_HMapMain_DrawEdit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.L_SurveyCoding))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.PAN_SurveyCoding))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.CHK_PanVisible_DrawEdit))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Panel7))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Panel6))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Label8))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Panel5))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Label7))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Panel4))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Label6))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.PAN_HMapSignaturen))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Label4))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.PAN_HMapPoints))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.Label1))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.PAN_DwgProperties))
        Me.PAN_HMapMain_DrawEdit.Controls.Add((Me.L_HMapMain_DrawEdit))
        Me.PAN_HMapMain_DrawEdit.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HMapMain_DrawEdit.Location = New System.Drawing.Point(0, 0)
        Me.PAN_HMapMain_DrawEdit.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_HMapMain_DrawEdit.Name = "PAN_HMapMain_DrawEdit"
        Me.PAN_HMapMain_DrawEdit.Size = New System.Drawing.Size(397, 300)
        Me.PAN_HMapMain_DrawEdit.TabIndex = 0
        '
        'L_SurveyCoding
        '
        Me.L_SurveyCoding.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_SurveyCoding.Location = New System.Drawing.Point(6, 256)
        Me.L_SurveyCoding.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.L_SurveyCoding.Name = "L_SurveyCoding"
        Me.L_SurveyCoding.Size = New System.Drawing.Size(164, 13)
        Me.L_SurveyCoding.TabIndex = 15
        Me.L_SurveyCoding.Text = "kodierte Aufnahme - Zeichnen"
        '
        'PAN_SurveyCoding
        '
        Me.PAN_SurveyCoding.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_SurveyCoding.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_SurveyCoding.Controls.Add((Me.Panel25))
        Me.PAN_SurveyCoding.Controls.Add((Me.CMD_SurveyCodingDraw_PointAndLine))
        Me.PAN_SurveyCoding.Controls.Add((Me.CMD_SurveyCodingDraw_Line))
        Me.PAN_SurveyCoding.Controls.Add((Me.CMD_SurveyCodingDraw_Point))
        Me.PAN_SurveyCoding.Location = New System.Drawing.Point(3, 263)
        Me.PAN_SurveyCoding.Name = "PAN_SurveyCoding"
        Me.PAN_SurveyCoding.Size = New System.Drawing.Size(288, 33)
        Me.PAN_SurveyCoding.TabIndex = 14
        '
        'Panel25
        '
        Me.Panel25.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel25.Controls.Add((Me.COMB_SurveyCodingFileName))
        Me.Panel25.Location = New System.Drawing.Point(6, 9)
        Me.Panel25.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel25.Name = "Panel25"
        Me.Panel25.Size = New System.Drawing.Size(207, 20)
        Me.Panel25.TabIndex = 6
        Me.TTMain.SetToolTip(Me.Panel25, "Auswahl der Kodierungs-Definitionsdatei, nach deren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Regeln di" & _
                "e Zeichnungselemente erstellt werden sollen")
        '
        'COMB_SurveyCodingFileName
        '
        Me.COMB_SurveyCodingFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_SurveyCodingFileName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_SurveyCodingFileName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_SurveyCodingFileName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_SurveyCodingFileName.IntegralHeight = False
        Me.COMB_SurveyCodingFileName.ItemHeight = 13
        Me.COMB_SurveyCodingFileName.Location = New System.Drawing.Point(0, 0)
        Me.COMB_SurveyCodingFileName.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_SurveyCodingFileName.Name = "COMB_SurveyCodingFileName"
        Me.COMB_SurveyCodingFileName.Size = New System.Drawing.Size(205, 21)
        Me.COMB_SurveyCodingFileName.Sorted = True
        Me.COMB_SurveyCodingFileName.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_SurveyCodingFileName, "Liste der verfügbaren SymbolGruppen")
        '
        'CMD_SurveyCodingDraw_PointAndLine
        '
        Me.CMD_SurveyCodingDraw_PointAndLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SurveyCodingDraw_PointAndLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SurveyCodingDraw_PointAndLine.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SurveyCodingDraw_PointAndLine.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SurveyCodingDraw_PointAndLine.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SurveyCodingDraw_PointAndLine.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SurveyCodingDraw_PointAndLine.Image = Global.TORTERIO.HMap.My.Resources.Resources.HMapCoding_PointsAndLines_16x16
        Me.CMD_SurveyCodingDraw_PointAndLine.Location = New System.Drawing.Point(258, 9)
        Me.CMD_SurveyCodingDraw_PointAndLine.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SurveyCodingDraw_PointAndLine.Name = "CMD_SurveyCodingDraw_PointAndLine"
        Me.CMD_SurveyCodingDraw_PointAndLine.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SurveyCodingDraw_PointAndLine.TabIndex = 14
        Me.TTMain.SetToolTip(Me.CMD_SurveyCodingDraw_PointAndLine, "Erstellen von Punkten UND Linienzügen auf Basis der Meßcodes")
        Me.CMD_SurveyCodingDraw_PointAndLine.UseVisualStyleBackColor = False
        '
        'CMD_SurveyCodingDraw_Line
        '
        Me.CMD_SurveyCodingDraw_Line.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SurveyCodingDraw_Line.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SurveyCodingDraw_Line.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SurveyCodingDraw_Line.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SurveyCodingDraw_Line.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SurveyCodingDraw_Line.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SurveyCodingDraw_Line.Image = Global.TORTERIO.HMap.My.Resources.Resources.HMapCoding_Lines_16x16
        Me.CMD_SurveyCodingDraw_Line.Location = New System.Drawing.Point(237, 9)
        Me.CMD_SurveyCodingDraw_Line.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SurveyCodingDraw_Line.Name = "CMD_SurveyCodingDraw_Line"
        Me.CMD_SurveyCodingDraw_Line.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SurveyCodingDraw_Line.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_SurveyCodingDraw_Line, "Erstellen von Linienzügen auf Basis der Meßcodes")
        Me.CMD_SurveyCodingDraw_Line.UseVisualStyleBackColor = False
        '
        'CMD_SurveyCodingDraw_Point
        '
        Me.CMD_SurveyCodingDraw_Point.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SurveyCodingDraw_Point.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_SurveyCodingDraw_Point.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_SurveyCodingDraw_Point.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_SurveyCodingDraw_Point.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_SurveyCodingDraw_Point.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_SurveyCodingDraw_Point.Image = Global.TORTERIO.HMap.My.Resources.Resources.HMapCoding_Points_16x161
        Me.CMD_SurveyCodingDraw_Point.Location = New System.Drawing.Point(214, 9)
        Me.CMD_SurveyCodingDraw_Point.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_SurveyCodingDraw_Point.Name = "CMD_SurveyCodingDraw_Point"
        Me.CMD_SurveyCodingDraw_Point.Size = New System.Drawing.Size(24, 20)
        Me.CMD_SurveyCodingDraw_Point.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_SurveyCodingDraw_Point, "Erstellen von Punktelementen auf Basis der Meßcodes")
        Me.CMD_SurveyCodingDraw_Point.UseVisualStyleBackColor = False
        '
        'CHK_PanVisible_DrawEdit
        '
        Me.CHK_PanVisible_DrawEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_PanVisible_DrawEdit.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_PanVisible_DrawEdit.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_DrawEdit.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CHK_PanVisible_DrawEdit.FlatAppearance.BorderSize = 0
        Me.CHK_PanVisible_DrawEdit.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_DrawEdit.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_PanVisible_DrawEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_PanVisible_DrawEdit.Image = Global.TORTERIO.HMap.My.Resources.Resources.PANVisible
        Me.CHK_PanVisible_DrawEdit.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_PanVisible_DrawEdit.Location = New System.Drawing.Point(372, -4)
        Me.CHK_PanVisible_DrawEdit.Name = "CHK_PanVisible_DrawEdit"
        Me.CHK_PanVisible_DrawEdit.Size = New System.Drawing.Size(28, 20)
        Me.CHK_PanVisible_DrawEdit.TabIndex = 13
        Me.CHK_PanVisible_DrawEdit.UseVisualStyleBackColor = False
        '
        'Panel7
        '
        Me.Panel7.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel7.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.Panel7.Location = New System.Drawing.Point(3, 204)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(389, 6)
        Me.Panel7.TabIndex = 12
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.Panel6.Location = New System.Drawing.Point(3, 70)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(389, 6)
        Me.Panel6.TabIndex = 11
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(298, 212)
        Me.Label8.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(57, 13)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Bemaßung"
        '
        'Panel5
        '
        Me.Panel5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel5.Controls.Add((Me.Panel24))
        Me.Panel5.Controls.Add((Me.CMD_AcadBem_RechtWinkelMass))
        Me.Panel5.Controls.Add((Me.CMD_AcadBem_Laufmass))
        Me.Panel5.Controls.Add((Me.CMD_AcadBem_Polylinie))
        Me.Panel5.Controls.Add((Me.CMD_AcadBem_Sperrmass))
        Me.Panel5.Controls.Add((Me.Label23))
        Me.Panel5.Location = New System.Drawing.Point(293, 217)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(99, 79)
        Me.Panel5.TabIndex = 9
        '
        'Panel24
        '
        Me.Panel24.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel24.Controls.Add((Me.COMB_AcadBemStil))
        Me.Panel24.Location = New System.Drawing.Point(2, 55)
        Me.Panel24.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel24.Name = "Panel24"
        Me.Panel24.Size = New System.Drawing.Size(91, 20)
        Me.Panel24.TabIndex = 15
        Me.TTMain.SetToolTip(Me.Panel24, "Auswahl der Kodierungs-Definitionsdatei, nach deren" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Regeln di" & _
                "e Zeichnungselemente erstellt werden sollen")
        '
        'COMB_AcadBemStil
        '
        Me.COMB_AcadBemStil.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_AcadBemStil.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AcadBemStil.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_AcadBemStil.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_AcadBemStil.IntegralHeight = False
        Me.COMB_AcadBemStil.ItemHeight = 13
        Me.COMB_AcadBemStil.Items.AddRange(New Object() {"- xx.xx -  .... HMap_Sperr_01B", "( xx.xx )   .... HMap_Sperr_01K", "/ xx.xx /  .... HMap_Sperr_01S", "r xx.xx     .... HMap_Sperr_01R"})
        Me.COMB_AcadBemStil.Location = New System.Drawing.Point(0, 0)
        Me.COMB_AcadBemStil.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_AcadBemStil.Name = "COMB_AcadBemStil"
        Me.COMB_AcadBemStil.Size = New System.Drawing.Size(89, 21)
        Me.COMB_AcadBemStil.Sorted = True
        Me.COMB_AcadBemStil.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_AcadBemStil, "Liste der verfügbaren SymbolGruppen")
        '
        'CMD_AcadBem_RechtWinkelMass
        '
        Me.CMD_AcadBem_RechtWinkelMass.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadBem_RechtWinkelMass.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadBem_RechtWinkelMass.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadBem_RechtWinkelMass.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadBem_RechtWinkelMass.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadBem_RechtWinkelMass.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_bem_rechtwinkelmass16x16
        Me.CMD_AcadBem_RechtWinkelMass.Location = New System.Drawing.Point(69, 12)
        Me.CMD_AcadBem_RechtWinkelMass.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadBem_RechtWinkelMass.Name = "CMD_AcadBem_RechtWinkelMass"
        Me.CMD_AcadBem_RechtWinkelMass.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadBem_RechtWinkelMass.TabIndex = 14
        Me.TTMain.SetToolTip(Me.CMD_AcadBem_RechtWinkelMass, "Bemassung: Rechtwinkel-Bemassung erzeugen")
        Me.CMD_AcadBem_RechtWinkelMass.UseVisualStyleBackColor = False
        '
        'CMD_AcadBem_Laufmass
        '
        Me.CMD_AcadBem_Laufmass.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadBem_Laufmass.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadBem_Laufmass.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadBem_Laufmass.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadBem_Laufmass.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadBem_Laufmass.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_bem_laufmass16x16
        Me.CMD_AcadBem_Laufmass.Location = New System.Drawing.Point(48, 12)
        Me.CMD_AcadBem_Laufmass.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadBem_Laufmass.Name = "CMD_AcadBem_Laufmass"
        Me.CMD_AcadBem_Laufmass.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadBem_Laufmass.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_AcadBem_Laufmass, "Bemassung: Laufmass erzeugen")
        Me.CMD_AcadBem_Laufmass.UseVisualStyleBackColor = False
        '
        'CMD_AcadBem_Polylinie
        '
        Me.CMD_AcadBem_Polylinie.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadBem_Polylinie.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadBem_Polylinie.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadBem_Polylinie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadBem_Polylinie.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadBem_Polylinie.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_bem_polylinie16x16
        Me.CMD_AcadBem_Polylinie.Location = New System.Drawing.Point(25, 12)
        Me.CMD_AcadBem_Polylinie.Margin = New System.Windows.Forms.Padding(0, 1, 1, 1)
        Me.CMD_AcadBem_Polylinie.Name = "CMD_AcadBem_Polylinie"
        Me.CMD_AcadBem_Polylinie.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadBem_Polylinie.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_AcadBem_Polylinie, "Bemassung: Polylinienbemassung erzeugen")
        Me.CMD_AcadBem_Polylinie.UseVisualStyleBackColor = False
        '
        'CMD_AcadBem_Sperrmass
        '
        Me.CMD_AcadBem_Sperrmass.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadBem_Sperrmass.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadBem_Sperrmass.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadBem_Sperrmass.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadBem_Sperrmass.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadBem_Sperrmass.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_bem_sperrmass16x16
        Me.CMD_AcadBem_Sperrmass.Location = New System.Drawing.Point(2, 12)
        Me.CMD_AcadBem_Sperrmass.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadBem_Sperrmass.Name = "CMD_AcadBem_Sperrmass"
        Me.CMD_AcadBem_Sperrmass.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadBem_Sperrmass.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_AcadBem_Sperrmass, "Bemassung: Sperrmass erzeugen")
        Me.CMD_AcadBem_Sperrmass.UseVisualStyleBackColor = False
        '
        'Label23
        '
        Me.Label23.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(4, 38)
        Me.Label23.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(78, 13)
        Me.Label23.TabIndex = 16
        Me.Label23.Text = "Stil (Sperrmaß)"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 212)
        Me.Label7.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(34, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Linien"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add((Me.CMD_AcadDraw_PlinePointToPoint1))
        Me.Panel4.Controls.Add((Me.CMD_AcadDraw_PlinePointToPoint0))
        Me.Panel4.Location = New System.Drawing.Point(3, 217)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(53, 36)
        Me.Panel4.TabIndex = 7
        '
        'CMD_AcadDraw_PlinePointToPoint1
        '
        Me.CMD_AcadDraw_PlinePointToPoint1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadDraw_PlinePointToPoint1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadDraw_PlinePointToPoint1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadDraw_PlinePointToPoint1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadDraw_PlinePointToPoint1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadDraw_PlinePointToPoint1.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_draw_pline3d16x16
        Me.CMD_AcadDraw_PlinePointToPoint1.Location = New System.Drawing.Point(25, 12)
        Me.CMD_AcadDraw_PlinePointToPoint1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadDraw_PlinePointToPoint1.Name = "CMD_AcadDraw_PlinePointToPoint1"
        Me.CMD_AcadDraw_PlinePointToPoint1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadDraw_PlinePointToPoint1.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_AcadDraw_PlinePointToPoint1, "Polylinie mit Punktnummernangabe erzeugen (3D)")
        Me.CMD_AcadDraw_PlinePointToPoint1.UseVisualStyleBackColor = False
        '
        'CMD_AcadDraw_PlinePointToPoint0
        '
        Me.CMD_AcadDraw_PlinePointToPoint0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadDraw_PlinePointToPoint0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadDraw_PlinePointToPoint0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadDraw_PlinePointToPoint0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadDraw_PlinePointToPoint0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadDraw_PlinePointToPoint0.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_draw_pline2d16x16
        Me.CMD_AcadDraw_PlinePointToPoint0.Location = New System.Drawing.Point(2, 12)
        Me.CMD_AcadDraw_PlinePointToPoint0.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadDraw_PlinePointToPoint0.Name = "CMD_AcadDraw_PlinePointToPoint0"
        Me.CMD_AcadDraw_PlinePointToPoint0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadDraw_PlinePointToPoint0.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_AcadDraw_PlinePointToPoint0, "Polylinie mit Punktnummernangabe erzeugen (2D)")
        Me.CMD_AcadDraw_PlinePointToPoint0.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(62, 212)
        Me.Label6.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Signaturen"
        '
        'PAN_HMapSignaturen
        '
        Me.PAN_HMapSignaturen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Treppe))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Explode1))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Explode0))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Update))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Zaun1))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Zaun0))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Mauer1))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Mauer0))
        Me.PAN_HMapSignaturen.Controls.Add((Me.CMD_AcadSig_Boeschung))
        Me.PAN_HMapSignaturen.Location = New System.Drawing.Point(58, 217)
        Me.PAN_HMapSignaturen.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.PAN_HMapSignaturen.Name = "PAN_HMapSignaturen"
        Me.PAN_HMapSignaturen.Size = New System.Drawing.Size(231, 36)
        Me.PAN_HMapSignaturen.TabIndex = 5
        '
        'CMD_AcadSig_Treppe
        '
        Me.CMD_AcadSig_Treppe.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Treppe.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Treppe.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Treppe.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Treppe.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Treppe.Image = CType(resources.GetObject("CMD_AcadSig_Treppe.Image"), System.Drawing.Image)
        Me.CMD_AcadSig_Treppe.Location = New System.Drawing.Point(129, 12)
        Me.CMD_AcadSig_Treppe.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadSig_Treppe.Name = "CMD_AcadSig_Treppe"
        Me.CMD_AcadSig_Treppe.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Treppe.TabIndex = 19
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Treppe, "Treppe erzeugen")
        Me.CMD_AcadSig_Treppe.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Explode1
        '
        Me.CMD_AcadSig_Explode1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Explode1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Explode1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Explode1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Explode1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Explode1.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_sig_explode16x16
        Me.CMD_AcadSig_Explode1.Location = New System.Drawing.Point(202, 12)
        Me.CMD_AcadSig_Explode1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadSig_Explode1.Name = "CMD_AcadSig_Explode1"
        Me.CMD_AcadSig_Explode1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Explode1.TabIndex = 18
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Explode1, "Signatur-Urspung, Einzelelemente  (Sig-Linien) werden gelöscht)")
        Me.CMD_AcadSig_Explode1.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Explode0
        '
        Me.CMD_AcadSig_Explode0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Explode0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Explode0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Explode0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Explode0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Explode0.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_sig_explode1_16x16
        Me.CMD_AcadSig_Explode0.Location = New System.Drawing.Point(179, 12)
        Me.CMD_AcadSig_Explode0.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadSig_Explode0.Name = "CMD_AcadSig_Explode0"
        Me.CMD_AcadSig_Explode0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Explode0.TabIndex = 17
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Explode0, "Signatur-Urspung, Einzelelemente bleiben bestehen, Signatur ist aber nicht mehr u" & _
                "pdatebar")
        Me.CMD_AcadSig_Explode0.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Update
        '
        Me.CMD_AcadSig_Update.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Update.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Update.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Update.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Update.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Update.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_sig_update16x16
        Me.CMD_AcadSig_Update.Location = New System.Drawing.Point(156, 12)
        Me.CMD_AcadSig_Update.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadSig_Update.Name = "CMD_AcadSig_Update"
        Me.CMD_AcadSig_Update.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Update.TabIndex = 16
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Update, "Signatur-Update, manuelle Selektion (nach Massstabswechsel)")
        Me.CMD_AcadSig_Update.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Zaun1
        '
        Me.CMD_AcadSig_Zaun1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Zaun1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Zaun1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Zaun1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Zaun1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Zaun1.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_zaun1_create16x16
        Me.CMD_AcadSig_Zaun1.Location = New System.Drawing.Point(102, 12)
        Me.CMD_AcadSig_Zaun1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadSig_Zaun1.Name = "CMD_AcadSig_Zaun1"
        Me.CMD_AcadSig_Zaun1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Zaun1.TabIndex = 15
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Zaun1, "Zaun erzeugen (einseitig)")
        Me.CMD_AcadSig_Zaun1.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Zaun0
        '
        Me.CMD_AcadSig_Zaun0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Zaun0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Zaun0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Zaun0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Zaun0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Zaun0.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_zaun0_create16x16
        Me.CMD_AcadSig_Zaun0.Location = New System.Drawing.Point(79, 12)
        Me.CMD_AcadSig_Zaun0.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadSig_Zaun0.Name = "CMD_AcadSig_Zaun0"
        Me.CMD_AcadSig_Zaun0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Zaun0.TabIndex = 14
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Zaun0, "Zaun erzeugen (zweiseitig)")
        Me.CMD_AcadSig_Zaun0.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Mauer1
        '
        Me.CMD_AcadSig_Mauer1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Mauer1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Mauer1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Mauer1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Mauer1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Mauer1.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_mauer_offsetcreate16x16
        Me.CMD_AcadSig_Mauer1.Location = New System.Drawing.Point(52, 12)
        Me.CMD_AcadSig_Mauer1.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadSig_Mauer1.Name = "CMD_AcadSig_Mauer1"
        Me.CMD_AcadSig_Mauer1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Mauer1.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Mauer1, "Mauersignatur erzeugen durch Angabe Mauerstaerke")
        Me.CMD_AcadSig_Mauer1.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Mauer0
        '
        Me.CMD_AcadSig_Mauer0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Mauer0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Mauer0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Mauer0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Mauer0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Mauer0.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_mauer_create16x16
        Me.CMD_AcadSig_Mauer0.Location = New System.Drawing.Point(29, 12)
        Me.CMD_AcadSig_Mauer0.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_AcadSig_Mauer0.Name = "CMD_AcadSig_Mauer0"
        Me.CMD_AcadSig_Mauer0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Mauer0.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Mauer0, "Mauersignatur erzeugen")
        Me.CMD_AcadSig_Mauer0.UseVisualStyleBackColor = False
        '
        'CMD_AcadSig_Boeschung
        '
        Me.CMD_AcadSig_Boeschung.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadSig_Boeschung.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadSig_Boeschung.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadSig_Boeschung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadSig_Boeschung.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadSig_Boeschung.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_boesch1_create16x16
        Me.CMD_AcadSig_Boeschung.Location = New System.Drawing.Point(2, 12)
        Me.CMD_AcadSig_Boeschung.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadSig_Boeschung.Name = "CMD_AcadSig_Boeschung"
        Me.CMD_AcadSig_Boeschung.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadSig_Boeschung.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_AcadSig_Boeschung, "Boeschung erzeugen (gedrehte SigLinien)")
        Me.CMD_AcadSig_Boeschung.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 79)
        Me.Label4.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Punkte"
        '
        'PAN_HMapPoints
        '
        Me.PAN_HMapPoints.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_HMapPoints.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_PointSearch))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_AcadCreatePoints))
        Me.PAN_HMapPoints.Controls.Add((Me.TXT_Point_VorgabePNr))
        Me.PAN_HMapPoints.Controls.Add((Me.Label5))
        Me.PAN_HMapPoints.Controls.Add((Me.CHK_BlockInsert_DrawBlockOnZ0))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_DKMAttsVisible))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_Point_HeightZeroOn))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_Point_HeightZeroOff))
        Me.PAN_HMapPoints.Controls.Add((Me.CHK_Point_KGNrUsed))
        Me.PAN_HMapPoints.Controls.Add((Me.CHK_BlockInsert_RotAngleToDisplay))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_AcadRenumberPoints))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_AcadPointsZtoHeight))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_Point_InterpolateHeight))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_AcadDrawOrder))
        Me.PAN_HMapPoints.Controls.Add((Me.CMD_Point_Textlesbar))
        Me.PAN_HMapPoints.Controls.Add((Me.PIC_DWGThumbNail_FileName))
        Me.PAN_HMapPoints.Controls.Add((Me.Panel2))
        Me.PAN_HMapPoints.Controls.Add((Me.Panel3))
        Me.PAN_HMapPoints.Location = New System.Drawing.Point(3, 84)
        Me.PAN_HMapPoints.Name = "PAN_HMapPoints"
        Me.PAN_HMapPoints.Size = New System.Drawing.Size(389, 116)
        Me.PAN_HMapPoints.TabIndex = 3
        '
        'CMD_PointSearch
        '
        Me.CMD_PointSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_PointSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.CMD_PointSearch.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_PointSearch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_PointSearch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_PointSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_PointSearch.Image = CType(resources.GetObject("CMD_PointSearch.Image"), System.Drawing.Image)
        Me.CMD_PointSearch.Location = New System.Drawing.Point(359, 77)
        Me.CMD_PointSearch.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_PointSearch.Name = "CMD_PointSearch"
        Me.CMD_PointSearch.Size = New System.Drawing.Size(24, 21)
        Me.CMD_PointSearch.TabIndex = 21
        Me.TTMain.SetToolTip(Me.CMD_PointSearch, "Sucht einen Punkt lt. angegebener PNR und zoomt an diese Position." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Di" & _
                "e Suchfunktion kann transparent durchgeführt werden, d.h." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "auch wenn ein anderer AutoCA" & _
                "D-Befehl aktiv ist.")
        Me.CMD_PointSearch.UseVisualStyleBackColor = False
        '
        'CMD_AcadCreatePoints
        '
        Me.CMD_AcadCreatePoints.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadCreatePoints.BackColor = System.Drawing.Color.Red
        Me.CMD_AcadCreatePoints.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadCreatePoints.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadCreatePoints.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadCreatePoints.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadCreatePoints.Image = CType(resources.GetObject("CMD_AcadCreatePoints.Image"), System.Drawing.Image)
        Me.CMD_AcadCreatePoints.Location = New System.Drawing.Point(199, 55)
        Me.CMD_AcadCreatePoints.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadCreatePoints.Name = "CMD_AcadCreatePoints"
        Me.CMD_AcadCreatePoints.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadCreatePoints.TabIndex = 10
        Me.TTMain.SetToolTip(Me.CMD_AcadCreatePoints, "Erstellen von AutoCAD-Punkten an Positionen der geodätischen Punkte und an entspr" & _
                "echender Höhe für Übergabe an LDT-Gelände (es gelten nur Höhen <> 0.0)")
        Me.CMD_AcadCreatePoints.UseVisualStyleBackColor = False
        Me.CMD_AcadCreatePoints.Visible = False
        '
        'TXT_Point_VorgabePNr
        '
        Me.TXT_Point_VorgabePNr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_Point_VorgabePNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_Point_VorgabePNr.DataBindings.Add(New System.Windows.Forms.Binding("Text", Global.TORTERIO.HMap.My.MySettings.Default, "AppForm_Point_VorgabePNR", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_Point_VorgabePNr.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_Point_VorgabePNr.Location = New System.Drawing.Point(226, 77)
        Me.TXT_Point_VorgabePNr.Name = "TXT_Point_VorgabePNr"
        Me.TXT_Point_VorgabePNr.Size = New System.Drawing.Size(134, 21)
        Me.TXT_Point_VorgabePNr.TabIndex = 17
        Me.TXT_Point_VorgabePNr.Text = Global.TORTERIO.HMap.My.MySettings.Default.AppForm_Point_VorgabePNR
        Me.TTMain.SetToolTip(Me.TXT_Point_VorgabePNr, "Bei Einfügen eines Blocks oder neunumerieren wird diese Punktnummer vergeben und " & _
                "automatisch hochgezählt, Format: <PNr> oder <PNr>@<KGNr>")
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(226, 62)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(161, 18)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "PNr (Einfüg/Renum/Suche)"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_BlockInsert_DrawBlockOnZ0
        '
        Me.CHK_BlockInsert_DrawBlockOnZ0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_BlockInsert_DrawBlockOnZ0.Checked = Global.TORTERIO.HMap.My.MySettings.Default.AppForm_Point_Zto0
        Me.CHK_BlockInsert_DrawBlockOnZ0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_BlockInsert_DrawBlockOnZ0.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Global.TORTERIO.HMap.My.MySettings.Default, "AppForm_Point_Zto0", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_BlockInsert_DrawBlockOnZ0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_BlockInsert_DrawBlockOnZ0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_BlockInsert_DrawBlockOnZ0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_BlockInsert_DrawBlockOnZ0.Location = New System.Drawing.Point(6, 62)
        Me.CHK_BlockInsert_DrawBlockOnZ0.Name = "CHK_BlockInsert_DrawBlockOnZ0"
        Me.CHK_BlockInsert_DrawBlockOnZ0.Size = New System.Drawing.Size(247, 18)
        Me.CHK_BlockInsert_DrawBlockOnZ0.TabIndex = 14
        Me.CHK_BlockInsert_DrawBlockOnZ0.Text = "Blöcke auf H=0 einsetzen"
        Me.TTMain.SetToolTip(Me.CHK_BlockInsert_DrawBlockOnZ0, "Ob bei Block-Einfuegen durch Drag-Drop die Rotation an Bildschirmdarstellung ausge" & _
                "richtet werden soll")
        Me.CHK_BlockInsert_DrawBlockOnZ0.UseVisualStyleBackColor = True
        '
        'CMD_DKMAttsVisible
        '
        Me.CMD_DKMAttsVisible.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DKMAttsVisible.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DKMAttsVisible.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DKMAttsVisible.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DKMAttsVisible.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DKMAttsVisible.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DKMAttsVisible.Image = CType(resources.GetObject("CMD_DKMAttsVisible.Image"), System.Drawing.Image)
        Me.CMD_DKMAttsVisible.Location = New System.Drawing.Point(359, 36)
        Me.CMD_DKMAttsVisible.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DKMAttsVisible.Name = "CMD_DKMAttsVisible"
        Me.CMD_DKMAttsVisible.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DKMAttsVisible.TabIndex = 22
        Me.TTMain.SetToolTip(Me.CMD_DKMAttsVisible, "Schaltet Attribute von DKM-Blöcken sichtbar, auch wenn diese per Definition" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "unsichtbar sein" & _
                " sollte." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "VORSICHT: der Vorgang ist n" & _
                "icht reversibel")
        Me.CMD_DKMAttsVisible.UseVisualStyleBackColor = False
        '
        'CMD_Point_HeightZeroOn
        '
        Me.CMD_Point_HeightZeroOn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Point_HeightZeroOn.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Point_HeightZeroOn.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Point_HeightZeroOn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Point_HeightZeroOn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Point_HeightZeroOn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Point_HeightZeroOn.Image = Global.TORTERIO.HMap.My.Resources.Resources.HMapPnt_HeightZeroOn_16x16
        Me.CMD_Point_HeightZeroOn.Location = New System.Drawing.Point(359, 14)
        Me.CMD_Point_HeightZeroOn.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Point_HeightZeroOn.Name = "CMD_Point_HeightZeroOn"
        Me.CMD_Point_HeightZeroOn.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Point_HeightZeroOn.TabIndex = 20
        Me.TTMain.SetToolTip(Me.CMD_Point_HeightZeroOn, "Punkte mit Höhenangaben:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "0-Werte werden sichtbar geschaltet")
        Me.CMD_Point_HeightZeroOn.UseVisualStyleBackColor = False
        '
        'CMD_Point_HeightZeroOff
        '
        Me.CMD_Point_HeightZeroOff.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Point_HeightZeroOff.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Point_HeightZeroOff.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Point_HeightZeroOff.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Point_HeightZeroOff.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Point_HeightZeroOff.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Point_HeightZeroOff.Image = Global.TORTERIO.HMap.My.Resources.Resources.HMapPnt_HeightZeroOff_16x16
        Me.CMD_Point_HeightZeroOff.Location = New System.Drawing.Point(336, 14)
        Me.CMD_Point_HeightZeroOff.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Point_HeightZeroOff.Name = "CMD_Point_HeightZeroOff"
        Me.CMD_Point_HeightZeroOff.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Point_HeightZeroOff.TabIndex = 19
        Me.TTMain.SetToolTip(Me.CMD_Point_HeightZeroOff, "Punkte mit Höhenangaben:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "0-Werte werden unsichtbar geschaltet")
        Me.CMD_Point_HeightZeroOff.UseVisualStyleBackColor = False
        '
        'CHK_Point_KGNrUsed
        '
        Me.CHK_Point_KGNrUsed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_Point_KGNrUsed.Checked = Global.TORTERIO.HMap.My.MySettings.Default.AppForm_Point_KGNrUsed
        Me.CHK_Point_KGNrUsed.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Global.TORTERIO.HMap.My.MySettings.Default, "AppForm_Point_KGNrUsed", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_Point_KGNrUsed.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_Point_KGNrUsed.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_Point_KGNrUsed.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_Point_KGNrUsed.Location = New System.Drawing.Point(6, 96)
        Me.CHK_Point_KGNrUsed.Name = "CHK_Point_KGNrUsed"
        Me.CHK_Point_KGNrUsed.Size = New System.Drawing.Size(377, 18)
        Me.CHK_Point_KGNrUsed.TabIndex = 16
        Me.CHK_Point_KGNrUsed.Text = "KGNr-Angabe für Punktnummern (<PNr>@<KGNr>)"
        Me.TTMain.SetToolTip(Me.CHK_Point_KGNrUsed, "wenn aktiviert, dann ist bei Punkteingaben KGNr erforderlich <PNr>@<KGNr> (z.B. 1" & _
                "22@53122), anderenfalls reicht <PNr>")
        Me.CHK_Point_KGNrUsed.UseVisualStyleBackColor = True
        '
        'CHK_BlockInsert_RotAngleToDisplay
        '
        Me.CHK_BlockInsert_RotAngleToDisplay.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_BlockInsert_RotAngleToDisplay.Checked = Global.TORTERIO.HMap.My.MySettings.Default.AppForm_Point_RotateToView
        Me.CHK_BlockInsert_RotAngleToDisplay.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_BlockInsert_RotAngleToDisplay.DataBindings.Add(New System.Windows.Forms.Binding("Checked", Global.TORTERIO.HMap.My.MySettings.Default, "AppForm_Point_RotateToView", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_BlockInsert_RotAngleToDisplay.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_BlockInsert_RotAngleToDisplay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_BlockInsert_RotAngleToDisplay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_BlockInsert_RotAngleToDisplay.Location = New System.Drawing.Point(6, 79)
        Me.CHK_BlockInsert_RotAngleToDisplay.Name = "CHK_BlockInsert_RotAngleToDisplay"
        Me.CHK_BlockInsert_RotAngleToDisplay.Size = New System.Drawing.Size(247, 18)
        Me.CHK_BlockInsert_RotAngleToDisplay.TabIndex = 15
        Me.CHK_BlockInsert_RotAngleToDisplay.Text = "Winkel ausgerichtet an Display"
        Me.TTMain.SetToolTip(Me.CHK_BlockInsert_RotAngleToDisplay, "Ob bei Block-Einfuegen durch Drag-Drop die Rotation an Bildschirmdarstellung ausge" & _
                "richtet werden soll")
        Me.CHK_BlockInsert_RotAngleToDisplay.UseVisualStyleBackColor = True
        '
        'CMD_AcadRenumberPoints
        '
        Me.CMD_AcadRenumberPoints.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadRenumberPoints.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadRenumberPoints.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadRenumberPoints.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadRenumberPoints.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadRenumberPoints.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadRenumberPoints.Image = Global.TORTERIO.HMap.My.Resources.Resources.hmap_point_renumber16x16
        Me.CMD_AcadRenumberPoints.Location = New System.Drawing.Point(290, 36)
        Me.CMD_AcadRenumberPoints.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadRenumberPoints.Name = "CMD_AcadRenumberPoints"
        Me.CMD_AcadRenumberPoints.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadRenumberPoints.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_AcadRenumberPoints, "Neu numerieren von Punkten")
        Me.CMD_AcadRenumberPoints.UseVisualStyleBackColor = False
        '
        'CMD_AcadPointsZtoHeight
        '
        Me.CMD_AcadPointsZtoHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadPointsZtoHeight.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadPointsZtoHeight.FlatAppearance.BorderColor = System.Drawing.Color.Gray
    End Sub

End Class
