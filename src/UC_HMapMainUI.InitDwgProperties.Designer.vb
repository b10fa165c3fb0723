Partial Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapMainUI))
        Me.CMD_AcadPointsZtoHeight.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadPointsZtoHeight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadPointsZtoHeight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadPointsZtoHeight.Image = My.Resources.Resources.hmap_point_ZtoHeight16x16
        Me.CMD_AcadPointsZtoHeight.Location = New System.Drawing.Point(313, 36)
        Me.CMD_AcadPointsZtoHeight.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadPointsZtoHeight.Name = "CMD_AcadPointsZtoHeight"
        Me.CMD_AcadPointsZtoHeight.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadPointsZtoHeight.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_AcadPointsZtoHeight, "Punkte mit Höhenangaben werden auf entsprechenden Z-Wert gesetzt." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Es werden automatisc" & _
        "h alle Punkte selektiert, die HMap als Höhenpunkte kennt.")
        Me.CMD_AcadPointsZtoHeight.UseVisualStyleBackColor = False
        '
        'CMD_Point_InterpolateHeight
        '
        Me.CMD_Point_InterpolateHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Point_InterpolateHeight.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Point_InterpolateHeight.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Point_InterpolateHeight.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Point_InterpolateHeight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Point_InterpolateHeight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Point_InterpolateHeight.Image = My.Resources.Resources.hmap_point_hoeheinterpolieren16x16
        Me.CMD_Point_InterpolateHeight.Location = New System.Drawing.Point(336, 36)
        Me.CMD_Point_InterpolateHeight.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Point_InterpolateHeight.Name = "CMD_Point_InterpolateHeight"
        Me.CMD_Point_InterpolateHeight.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Point_InterpolateHeight.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_Point_InterpolateHeight, "für einen angegebenen Punkt wird die Höhe durch" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Interpolation von gezeigten Nachbarpunk" & _
        "ten errechnet")
        Me.CMD_Point_InterpolateHeight.UseVisualStyleBackColor = False
        '
        'CMD_AcadDrawOrder
        '
        Me.CMD_AcadDrawOrder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadDrawOrder.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadDrawOrder.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadDrawOrder.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadDrawOrder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadDrawOrder.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadDrawOrder.Image = My.Resources.Resources.hmap_block_displayorder16x16
        Me.CMD_AcadDrawOrder.Location = New System.Drawing.Point(290, 14)
        Me.CMD_AcadDrawOrder.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadDrawOrder.Name = "CMD_AcadDrawOrder"
        Me.CMD_AcadDrawOrder.Size = New System.Drawing.Size(24, 20)
        Me.CMD_AcadDrawOrder.TabIndex = 9
        Me.TTMain.SetToolTip(Me.CMD_AcadDrawOrder, "Sichtbarkeit herstellen")
        Me.CMD_AcadDrawOrder.UseVisualStyleBackColor = False
        '
        'CMD_Point_Textlesbar
        '
        Me.CMD_Point_Textlesbar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Point_Textlesbar.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Point_Textlesbar.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Point_Textlesbar.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Point_Textlesbar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Point_Textlesbar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Point_Textlesbar.Image = My.Resources.Resources.hmap_block_textlesbar16x16
        Me.CMD_Point_Textlesbar.Location = New System.Drawing.Point(313, 14)
        Me.CMD_Point_Textlesbar.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Point_Textlesbar.Name = "CMD_Point_Textlesbar"
        Me.CMD_Point_Textlesbar.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Point_Textlesbar.TabIndex = 8
        Me.TTMain.SetToolTip(Me.CMD_Point_Textlesbar, "TextLesbar: Attribute und Texte werden in planlesbare Richtung gedreht, Verhalten " & _
                "bei Blockattributen in Konfigurationsdatei einstellbar")
        Me.CMD_Point_Textlesbar.UseVisualStyleBackColor = False
        '
        'PIC_DWGThumbNail_FileName
        '
        Me.PIC_DWGThumbNail_FileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PIC_DWGThumbNail_FileName.BackColor = System.Drawing.Color.White
        Me.PIC_DWGThumbNail_FileName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PIC_DWGThumbNail_FileName.Location = New System.Drawing.Point(226, 14)
        Me.PIC_DWGThumbNail_FileName.Margin = New System.Windows.Forms.Padding(0)
        Me.PIC_DWGThumbNail_FileName.Name = "PIC_DWGThumbNail_FileName"
        Me.PIC_DWGThumbNail_FileName.Size = New System.Drawing.Size(52, 42)
        Me.PIC_DWGThumbNail_FileName.TabIndex = 7
        Me.PIC_DWGThumbNail_FileName.TabStop = False
        Me.TTMain.SetToolTip(Me.PIC_DWGThumbNail_FileName, "Drag für Einfügen in die Zeichnung")
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.COMB_AcadBlockCodes)
        Me.Panel2.Location = New System.Drawing.Point(6, 36)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(217, 20)
        Me.Panel2.TabIndex = 6
        '
        'COMB_AcadBlockCodes
        '
        Me.COMB_AcadBlockCodes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_AcadBlockCodes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AcadBlockCodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_AcadBlockCodes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_AcadBlockCodes.FormattingEnabled = True
        Me.COMB_AcadBlockCodes.IntegralHeight = False
        Me.COMB_AcadBlockCodes.ItemHeight = 13
        Me.COMB_AcadBlockCodes.Location = New System.Drawing.Point(0, 0)
        Me.COMB_AcadBlockCodes.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_AcadBlockCodes.Name = "COMB_AcadBlockCodes"
        Me.COMB_AcadBlockCodes.Size = New System.Drawing.Size(215, 21)
        Me.COMB_AcadBlockCodes.Sorted = True
        Me.COMB_AcadBlockCodes.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_AcadBlockCodes, "Liste der verfügbaren Symbole zum Einfuegen in die Zeichnung")
        '
        'Panel3
        '
        Me.Panel3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.COMB_AcadBlockCodeGroups)
        Me.Panel3.Location = New System.Drawing.Point(6, 14)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(217, 20)
        Me.Panel3.TabIndex = 5
        '
        'COMB_AcadBlockCodeGroups
        '
        Me.COMB_AcadBlockCodeGroups.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_AcadBlockCodeGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AcadBlockCodeGroups.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_AcadBlockCodeGroups.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_AcadBlockCodeGroups.IntegralHeight = False
        Me.COMB_AcadBlockCodeGroups.ItemHeight = 13
        Me.COMB_AcadBlockCodeGroups.Location = New System.Drawing.Point(0, 0)
        Me.COMB_AcadBlockCodeGroups.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_AcadBlockCodeGroups.Name = "COMB_AcadBlockCodeGroups"
        Me.COMB_AcadBlockCodeGroups.Size = New System.Drawing.Size(215, 21)
        Me.COMB_AcadBlockCodeGroups.Sorted = True
        Me.COMB_AcadBlockCodeGroups.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_AcadBlockCodeGroups, "Liste der verfügbaren SymbolGruppen")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Zeichnungseinstellungen"
        '
        'PAN_DwgProperties
        '
        Me.PAN_DwgProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_DwgProperties.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_DwgProperties.Controls.Add(Me.CMD_DWGProperties_ScaleListEdit)
        Me.PAN_DwgProperties.Controls.Add(Me.CMD_DWGProperties_GeomRaster)
        Me.PAN_DwgProperties.Controls.Add(Me.CMD_DWGProperties_TemplateReimport)
        Me.PAN_DwgProperties.Controls.Add(Me.CMD_DWGProperties_UpdateSignaturen)
        Me.PAN_DwgProperties.Controls.Add(Me.CMD_DWGProperties_UpdateMassstab)
        Me.PAN_DwgProperties.Controls.Add(Me.Panel1)
        Me.PAN_DwgProperties.Controls.Add(Me.TXT_DWGProperties_LTScale)
        Me.PAN_DwgProperties.Controls.Add(Me.Label3)
        Me.PAN_DwgProperties.Controls.Add(Me.Label2)
        Me.PAN_DwgProperties.Location = New System.Drawing.Point(3, 28)
        Me.PAN_DwgProperties.Margin = New System.Windows.Forms.Padding(3, 10, 3, 3)
        Me.PAN_DwgProperties.Name = "PAN_DwgProperties"
        Me.PAN_DwgProperties.Size = New System.Drawing.Size(389, 39)
        Me.PAN_DwgProperties.TabIndex = 1
        '
        'CMD_DWGProperties_ScaleListEdit
        '
        Me.CMD_DWGProperties_ScaleListEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DWGProperties_ScaleListEdit.BackColor = System.Drawing.SystemColors.Control
        Me.CMD_DWGProperties_ScaleListEdit.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DWGProperties_ScaleListEdit.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DWGProperties_ScaleListEdit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DWGProperties_ScaleListEdit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DWGProperties_ScaleListEdit.Image = CType(resources.GetObject("CMD_DWGProperties_ScaleListEdit.Image"), System.Drawing.Image)
        Me.CMD_DWGProperties_ScaleListEdit.Location = New System.Drawing.Point(182, 14)
        Me.CMD_DWGProperties_ScaleListEdit.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DWGProperties_ScaleListEdit.Name = "CMD_DWGProperties_ScaleListEdit"
        Me.CMD_DWGProperties_ScaleListEdit.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DWGProperties_ScaleListEdit.TabIndex = 9
        Me.TTMain.SetToolTip(Me.CMD_DWGProperties_ScaleListEdit, "Maßstabseigenschften für Zeichnung einstellen." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Aktivieren " & _
        "von bestimmten Maßstäben, die in der Zeichnung zu führen sind, " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dies gilt dann für Punkte (Blöcke)," & _
        " Bemassungen und Signaturen.")
        Me.CMD_DWGProperties_ScaleListEdit.UseVisualStyleBackColor = False
        '
        'CMD_DWGProperties_GeomRaster
        '
        Me.CMD_DWGProperties_GeomRaster.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DWGProperties_GeomRaster.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DWGProperties_GeomRaster.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DWGProperties_GeomRaster.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DWGProperties_GeomRaster.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DWGProperties_GeomRaster.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DWGProperties_GeomRaster.Image = My.Resources.Resources.hmap_geomraster
        Me.CMD_DWGProperties_GeomRaster.Location = New System.Drawing.Point(359, 14)
        Me.CMD_DWGProperties_GeomRaster.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DWGProperties_GeomRaster.Name = "CMD_DWGProperties_GeomRaster"
        Me.CMD_DWGProperties_GeomRaster.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DWGProperties_GeomRaster.TabIndex = 8
        Me.TTMain.SetToolTip(Me.CMD_DWGProperties_GeomRaster, "Geometriegenauigkeit auf anzugebenden SNAP-Wert reduzieren")
        Me.CMD_DWGProperties_GeomRaster.UseVisualStyleBackColor = False
        '
        'CMD_DWGProperties_TemplateReimport
        '
        Me.CMD_DWGProperties_TemplateReimport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DWGProperties_TemplateReimport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DWGProperties_TemplateReimport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DWGProperties_TemplateReimport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DWGProperties_TemplateReimport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DWGProperties_TemplateReimport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DWGProperties_TemplateReimport.Image = My.Resources.Resources.hmap_template_import16x16
        Me.CMD_DWGProperties_TemplateReimport.Location = New System.Drawing.Point(336, 14)
        Me.CMD_DWGProperties_TemplateReimport.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DWGProperties_TemplateReimport.Name = "CMD_DWGProperties_TemplateReimport"
        Me.CMD_DWGProperties_TemplateReimport.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DWGProperties_TemplateReimport.TabIndex = 7
        Me.TTMain.SetToolTip(Me.CMD_DWGProperties_TemplateReimport, "Importiert Einstellungen aus der Vorlagendatei (bestehende Einstellungen bleiben " & _
                "erhalten)")
        Me.CMD_DWGProperties_TemplateReimport.UseVisualStyleBackColor = False
        '
        'CMD_DWGProperties_UpdateSignaturen
        '
        Me.CMD_DWGProperties_UpdateSignaturen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DWGProperties_UpdateSignaturen.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DWGProperties_UpdateSignaturen.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DWGProperties_UpdateSignaturen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DWGProperties_UpdateSignaturen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DWGProperties_UpdateSignaturen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DWGProperties_UpdateSignaturen.Image = My.Resources.Resources.hmap_sig_update16x16
        Me.CMD_DWGProperties_UpdateSignaturen.Location = New System.Drawing.Point(313, 14)
        Me.CMD_DWGProperties_UpdateSignaturen.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_DWGProperties_UpdateSignaturen.Name = "CMD_DWGProperties_UpdateSignaturen"
        Me.CMD_DWGProperties_UpdateSignaturen.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DWGProperties_UpdateSignaturen.TabIndex = 6
        Me.TTMain.SetToolTip(Me.CMD_DWGProperties_UpdateSignaturen, "Signatur-Update, automatische Selektion aller Signaturen (nach Massstabswechsel)")
        Me.CMD_DWGProperties_UpdateSignaturen.UseVisualStyleBackColor = False
        '
        'CMD_DWGProperties_UpdateMassstab
        '
        Me.CMD_DWGProperties_UpdateMassstab.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DWGProperties_UpdateMassstab.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DWGProperties_UpdateMassstab.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DWGProperties_UpdateMassstab.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DWGProperties_UpdateMassstab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DWGProperties_UpdateMassstab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DWGProperties_UpdateMassstab.Image = My.Resources.Resources.hmap_massstab_update16x16
        Me.CMD_DWGProperties_UpdateMassstab.Location = New System.Drawing.Point(290, 14)
        Me.CMD_DWGProperties_UpdateMassstab.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_DWGProperties_UpdateMassstab.Name = "CMD_DWGProperties_UpdateMassstab"
        Me.CMD_DWGProperties_UpdateMassstab.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DWGProperties_UpdateMassstab.TabIndex = 5
        Me.TTMain.SetToolTip(Me.CMD_DWGProperties_UpdateMassstab, "Punkte, Bemassungen und LTSCALE an aktuellen Massstab anpassen")
        Me.CMD_DWGProperties_UpdateMassstab.UseVisualStyleBackColor = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.COMB_DWGProperties_MassStab)
        Me.Panel1.Location = New System.Drawing.Point(62, 14)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(122, 20)
        Me.Panel1.TabIndex = 4
        '
        'COMB_DWGProperties_MassStab
        '
        Me.COMB_DWGProperties_MassStab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_DWGProperties_MassStab.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_DWGProperties_MassStab.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_DWGProperties_MassStab.FormattingEnabled = True
        Me.COMB_DWGProperties_MassStab.IntegralHeight = False
        Me.COMB_DWGProperties_MassStab.ItemHeight = 13
        Me.COMB_DWGProperties_MassStab.Items.AddRange(New Object() {"10", "20", "25", "50", "100", "200", "250", "500", "1000", "2000", "2500", "5000", "10000"})
        Me.COMB_DWGProperties_MassStab.Location = New System.Drawing.Point(0, 0)
        Me.COMB_DWGProperties_MassStab.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_DWGProperties_MassStab.Name = "COMB_DWGProperties_MassStab"
        Me.COMB_DWGProperties_MassStab.Size = New System.Drawing.Size(120, 21)
        Me.COMB_DWGProperties_MassStab.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_DWGProperties_MassStab, "Massstab in der Zeichnung, davon abhängige" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Elemente (PunktSkalierungen, Signaturabstände," & _
        " ...)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "erhalten die entsprechende Grösse.")
        '
        'TXT_DWGProperties_LTScale
        '
        Me.TXT_DWGProperties_LTScale.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_DWGProperties_LTScale.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DWGProperties_LTScale.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_DWGProperties_LTScale.Location = New System.Drawing.Point(255, 14)
        Me.TXT_DWGProperties_LTScale.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.TXT_DWGProperties_LTScale.Name = "TXT_DWGProperties_LTScale"
        Me.TXT_DWGProperties_LTScale.Size = New System.Drawing.Size(28, 21)
        Me.TXT_DWGProperties_LTScale.TabIndex = 3
        Me.TXT_DWGProperties_LTScale.Text = "1,0"
        Me.TXT_DWGProperties_LTScale.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_DWGProperties_LTScale, "LinienTypSkalierung")
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(210, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(43, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "LTScale"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Maßstab 1:"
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
        Me.L_HMapMain_DrawEdit.Size = New System.Drawing.Size(395, 18)
        Me.L_HMapMain_DrawEdit.TabIndex = 0
        Me.L_HMapMain_DrawEdit.Text = "Zeichnen / Bearbeiten"
        '
        'TTMain
        '
        Me.TTMain.ToolTipTitle = "HMap-QuickInfo"
        '
        'L_HMapMain_VerkehrX
        '
        Me.L_HMapMain_VerkehrX.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_HMapMain_VerkehrX.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_HMapMain_VerkehrX.Enabled = False
        Me.L_HMapMain_VerkehrX.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_HMapMain_VerkehrX.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.L_HMapMain_VerkehrX.Location = New System.Drawing.Point(0, 0)
        Me.L_HMapMain_VerkehrX.Margin = New System.Windows.Forms.Padding(0)
        Me.L_HMapMain_VerkehrX.Name = "L_HMapMain_VerkehrX"
        Me.L_HMapMain_VerkehrX.Size = New System.Drawing.Size(378, 18)
        Me.L_HMapMain_VerkehrX.TabIndex = 1
        Me.L_HMapMain_VerkehrX.Text = "Verkehr"
        '
        'FDLG_ProfileExport_Select
        '
        Me.FDLG_ProfileExport_Select.DefaultExt = "txt"
        Me.FDLG_ProfileExport_Select.FileName = "HMapProfileAscii.txt"
        Me.FDLG_ProfileExport_Select.Filter = "ASC-Dateien|*.asc|TXT-Dateien|*.txt|Alle Dateien|*.*"
        Me.FDLG_ProfileExport_Select.OverwritePrompt = False
        Me.FDLG_ProfileExport_Select.SupportMultiDottedExtensions = True
        Me.FDLG_ProfileExport_Select.Title = "Exportdatei"
        '
        'Panel29
        '
        Me.Panel29.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel29.Location = New System.Drawing.Point(0, 124)
        Me.Panel29.Name = "Panel29"
        Me.Panel29.Size = New System.Drawing.Size(395, 50)
        Me.Panel29.TabIndex = 22
        '
        'UC_HMapMainUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.AutoScrollMinSize = New System.Drawing.Size(366, 0)
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.PAN_Main)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UC_HMapMainUI"
        Me.Size = New System.Drawing.Size(397, 993)
        Me.PAN_DistTop.ResumeLayout(False)
        Me.PAN_Main.ResumeLayout(False)
        Me.PAN_HMapMain_Properties.ResumeLayout(False)
        Me.Panel14.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.PAN_HMapMain_VerkehrDB.ResumeLayout(False)
        Me.PAN_HMapMain_VerkehrDB.PerformLayout()
        Me.PAN_HMapSkatDB.ResumeLayout(False)
        Me.PAN_HMapSkatDB.PerformLayout()
        Me.PAN_HMapMain_Verkehr.ResumeLayout(False)
        Me.PAN_HMapMain_Verkehr.PerformLayout()
        Me.Panel26.ResumeLayout(False)
        Me.Panel26.PerformLayout()
        Me.Panel27.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.Panel8.PerformLayout()
        Me.Panel12.ResumeLayout(False)
        Me.Panel11.ResumeLayout(False)
        Me.Panel10.ResumeLayout(False)
        Me.PAN_HMapMain_DGM.ResumeLayout(False)
        Me.PAN_HMapMain_DGM.PerformLayout()
        Me.PAN_HMapDGM2009.ResumeLayout(False)
        Me.Panel22.ResumeLayout(False)
        Me.Panel23.ResumeLayout(False)
        Me.Panel20.ResumeLayout(False)
        Me.Panel21.ResumeLayout(False)
        Me.Panel18.ResumeLayout(False)
        Me.Panel19.ResumeLayout(False)
        Me.Panel16.ResumeLayout(False)
        Me.Panel17.ResumeLayout(False)
        Me.PAN_HMapCivilObj_Alignment.ResumeLayout(False)
        Me.Panel13.ResumeLayout(False)
        Me.PAN_HMapDGM.ResumeLayout(False)
        Me.PAN_HMapDGM.PerformLayout()
        Me.Panel28.ResumeLayout(False)
        Me.Panel_ProjectPoly.ResumeLayout(False)
        Me.PAN_Profile.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.PAN_DGMFunctions.ResumeLayout(False)
        Me.PAN_HMapMain_DrawEdit.ResumeLayout(False)
        Me.PAN_HMapMain_DrawEdit.PerformLayout()
        Me.PAN_SurveyCoding.ResumeLayout(False)
        Me.Panel25.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.Panel24.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.PAN_HMapSignaturen.ResumeLayout(False)
        Me.PAN_HMapPoints.ResumeLayout(False)
        Me.PAN_HMapPoints.PerformLayout()
        CType(Me.PIC_DWGThumbNail_FileName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.PAN_DwgProperties.ResumeLayout(False)
        Me.PAN_DwgProperties.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
