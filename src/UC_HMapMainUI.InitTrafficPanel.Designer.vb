Partial Public Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapMainUI))
        Me.Panel8.Controls.Add(Me.Label15)
        Me.Panel8.Controls.Add(Me.CMD_Verkehr_LinienTest)
        Me.Panel8.Controls.Add(Me.Panel11)
        Me.Panel8.Controls.Add(Me.Label16)
        Me.Panel8.Location = New System.Drawing.Point(3, 74)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(389, 61)
        Me.Panel8.TabIndex = 18
        '
        'CMD_AcadBM_Explode1
        '
        Me.CMD_AcadBM_Explode1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadBM_Explode1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadBM_Explode1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadBM_Explode1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadBM_Explode1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadBM_Explode1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadBM_Explode1.Image = My.Resources.Resources.hmap_schnitt_explode
        Me.CMD_AcadBM_Explode1.Location = New System.Drawing.Point(359, 14)
        Me.CMD_AcadBM_Explode1.Margin = New System.Windows.Forms.Padding(0, 1, 1, 4)
        Me.CMD_AcadBM_Explode1.Name = "CMD_AcadBM_Explode1"
        Me.CMD_AcadBM_Explode1.Size = New System.Drawing.Size(24, 42)
        Me.CMD_AcadBM_Explode1.TabIndex = 27
        Me.TTMain.SetToolTip(Me.CMD_AcadBM_Explode1, "Bodenmarkierunf-Darstellung auflösen")
        Me.CMD_AcadBM_Explode1.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_FlaechenTest0
        '
        Me.CMD_Verkehr_FlaechenTest0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Verkehr_FlaechenTest0.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_FlaechenTest0.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_FlaechenTest0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_FlaechenTest0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_FlaechenTest0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_FlaechenTest0.Image = My.Resources.Resources.hmap_verkehr_BMFlaechenCreate2_16x16
        Me.CMD_Verkehr_FlaechenTest0.Location = New System.Drawing.Point(309, 36)
        Me.CMD_Verkehr_FlaechenTest0.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_Verkehr_FlaechenTest0.Name = "CMD_Verkehr_FlaechenTest0"
        Me.CMD_Verkehr_FlaechenTest0.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_FlaechenTest0.TabIndex = 26
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_FlaechenTest0, "Setzen des Richtungssymbols für Bodenmarkierungsfläche")
        Me.CMD_Verkehr_FlaechenTest0.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_FlaechenTest1
        '
        Me.CMD_Verkehr_FlaechenTest1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Verkehr_FlaechenTest1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_FlaechenTest1.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_FlaechenTest1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_FlaechenTest1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_FlaechenTest1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_FlaechenTest1.Image = My.Resources.Resources.hmap_verkehr_BMFlaechenCreate16x16
        Me.CMD_Verkehr_FlaechenTest1.Location = New System.Drawing.Point(332, 36)
        Me.CMD_Verkehr_FlaechenTest1.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_Verkehr_FlaechenTest1.Name = "CMD_Verkehr_FlaechenTest1"
        Me.CMD_Verkehr_FlaechenTest1.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_FlaechenTest1.TabIndex = 24
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_FlaechenTest1, "Erstellen einer Bodenmarkierungsfläche")
        Me.CMD_Verkehr_FlaechenTest1.UseVisualStyleBackColor = False
        '
        'Panel12
        '
        Me.Panel12.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel12.Controls.Add(Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ)
        Me.Panel12.Location = New System.Drawing.Point(48, 36)
        Me.Panel12.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel12.Name = "Panel12"
        Me.Panel12.Size = New System.Drawing.Size(259, 20)
        Me.Panel12.TabIndex = 23
        '
        'COMB_Verkehr_BodenMarkierungen_Flaechen_Typ
        '
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.FormattingEnabled = True
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.IntegralHeight = False
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.ItemHeight = 13
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Location = New System.Drawing.Point(0, 0)
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Name = "COMB_Verkehr_BodenMarkierungen_Flaechen_Typ"
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.Size = New System.Drawing.Size(257, 21)
        Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_Verkehr_BodenMarkierungen_Flaechen_Typ, "Linientyp fuer Bodenmarkierungslinie")
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(2, 20)
        Me.Label15.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(38, 13)
        Me.Label15.TabIndex = 22
        Me.Label15.Text = "Linien:"
        '
        'CMD_Verkehr_LinienTest
        '
        Me.CMD_Verkehr_LinienTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Verkehr_LinienTest.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_LinienTest.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_LinienTest.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_LinienTest.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_LinienTest.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_LinienTest.Image = My.Resources.Resources.hmap_verkehr_BMLinienCreate16x16
        Me.CMD_Verkehr_LinienTest.Location = New System.Drawing.Point(332, 14)
        Me.CMD_Verkehr_LinienTest.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_Verkehr_LinienTest.Name = "CMD_Verkehr_LinienTest"
        Me.CMD_Verkehr_LinienTest.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_LinienTest.TabIndex = 21
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_LinienTest, "Polylinien selektieren und die Zuweisung als Bodenmarkierung erstellen")
        Me.CMD_Verkehr_LinienTest.UseVisualStyleBackColor = False
        '
        'Panel11
        '
        Me.Panel11.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel11.Controls.Add(Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ)
        Me.Panel11.Location = New System.Drawing.Point(48, 14)
        Me.Panel11.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel11.Name = "Panel11"
        Me.Panel11.Size = New System.Drawing.Size(259, 20)
        Me.Panel11.TabIndex = 6
        '
        'COMB_Verkehr_BodenMarkierungen_Linien_Typ
        '
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.FormattingEnabled = True
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.IntegralHeight = False
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.ItemHeight = 13
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Location = New System.Drawing.Point(0, 0)
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Name = "COMB_Verkehr_BodenMarkierungen_Linien_Typ"
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.Size = New System.Drawing.Size(257, 21)
        Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_Verkehr_BodenMarkierungen_Linien_Typ, "Linientyp fuer Bodenmarkierungslinie")
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(2, 40)
        Me.Label16.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(48, 13)
        Me.Label16.TabIndex = 25
        Me.Label16.Text = "Flächen:"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(6, 23)
        Me.Label14.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(251, 13)
        Me.Label14.TabIndex = 17
        Me.Label14.Text = "Verkehrszeichen / -symbole / -zusammenstellungen"
        '
        'Panel10
        '
        Me.Panel10.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel10.Controls.Add(Me.CMD_Verkehr_ConvertBMtoBLOCK)
        Me.Panel10.Controls.Add(Me.CMD_convertToGrey)
        Me.Panel10.Controls.Add(Me.CMD_DrawVzGroupEndBlock)
        Me.Panel10.Controls.Add(Me.CMD_convertToColor)
        Me.Panel10.Controls.Add(Me.CMD_DrawVzGroupBlock)
        Me.Panel10.Controls.Add(Me.CMD_DrawVzBackgroundBlock)
        Me.Panel10.Controls.Add(Me.CMD_Verkehr_VerweisLinieDraw)
        Me.Panel10.Controls.Add(Me.CMD_Verkehr_InsertBodenText)
        Me.Panel10.Controls.Add(Me.CMD_Verkehr_BasisPunkt_Zuweisungen)
        Me.Panel10.Controls.Add(Me.CMD_Verkehr_InsertBetrachtung)
        Me.Panel10.Controls.Add(Me.CMD_Verkehr_InsertBefestigung)
        Me.Panel10.Controls.Add(Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ)
        Me.Panel10.Location = New System.Drawing.Point(3, 28)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(389, 36)
        Me.Panel10.TabIndex = 16
        '
        'CMD_Verkehr_ConvertBMtoBLOCK
        '
        Me.CMD_Verkehr_ConvertBMtoBLOCK.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_ConvertBMtoBLOCK.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_ConvertBMtoBLOCK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_ConvertBMtoBLOCK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_ConvertBMtoBLOCK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_ConvertBMtoBLOCK.Image = CType(resources.GetObject("CMD_Verkehr_ConvertBMtoBLOCK.Image"), System.Drawing.Image)
        Me.CMD_Verkehr_ConvertBMtoBLOCK.Location = New System.Drawing.Point(88, 12)
        Me.CMD_Verkehr_ConvertBMtoBLOCK.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_Verkehr_ConvertBMtoBLOCK.Name = "CMD_Verkehr_ConvertBMtoBLOCK"
        Me.CMD_Verkehr_ConvertBMtoBLOCK.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_ConvertBMtoBLOCK.TabIndex = 27
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_ConvertBMtoBLOCK, "Bodenmarkierung zu Block konvertieren, damit stehen Attribute" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "wie z.B. GZ zur Verfügung und kann dann in die Date" & _
                "nbank ge-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "speichert werden.")
        Me.CMD_Verkehr_ConvertBMtoBLOCK.UseVisualStyleBackColor = False
        '
        'CMD_convertToGrey
        '
        Me.CMD_convertToGrey.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_convertToGrey.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_convertToGrey.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_convertToGrey.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_convertToGrey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_convertToGrey.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_convertToGrey.Image = CType(resources.GetObject("CMD_convertToGrey.Image"), System.Drawing.Image)
        Me.CMD_convertToGrey.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CMD_convertToGrey.Location = New System.Drawing.Point(223, 12)
        Me.CMD_convertToGrey.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_convertToGrey.Name = "CMD_convertToGrey"
        Me.CMD_convertToGrey.Size = New System.Drawing.Size(42, 20)
        Me.CMD_convertToGrey.TabIndex = 28
        Me.TTMain.SetToolTip(Me.CMD_convertToGrey, "Verkehrszeichen von Farbe auf Grau konvertieren, damit ist diesem Verkehrs-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "zeichen zugewiesen, dass es modifiziert wurde und neu zu" & _
                " speichern ist.")
        Me.CMD_convertToGrey.UseVisualStyleBackColor = False
        '
        'CMD_DrawVzGroupEndBlock
        '
        Me.CMD_DrawVzGroupEndBlock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawVzGroupEndBlock.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawVzGroupEndBlock.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawVzGroupEndBlock.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawVzGroupEndBlock.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawVzGroupEndBlock.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DrawVzGroupEndBlock.Image = CType(resources.GetObject("CMD_DrawVzGroupEndBlock.Image"), System.Drawing.Image)
        Me.CMD_DrawVzGroupEndBlock.Location = New System.Drawing.Point(290, 12)
        Me.CMD_DrawVzGroupEndBlock.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_DrawVzGroupEndBlock.Name = "CMD_DrawVzGroupEndBlock"
        Me.CMD_DrawVzGroupEndBlock.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DrawVzGroupEndBlock.TabIndex = 20
        Me.TTMain.SetToolTip(Me.CMD_DrawVzGroupEndBlock, "Block für Zonen-Ende auf Gruppierungsblock setzen")
        Me.CMD_DrawVzGroupEndBlock.UseVisualStyleBackColor = False
        '
        'CMD_convertToColor
        '
        Me.CMD_convertToColor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_convertToColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_convertToColor.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_convertToColor.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_convertToColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_convertToColor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_convertToColor.Image = CType(resources.GetObject("CMD_convertToColor.Image"), System.Drawing.Image)
        Me.CMD_convertToColor.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CMD_convertToColor.Location = New System.Drawing.Point(180, 12)
        Me.CMD_convertToColor.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_convertToColor.Name = "CMD_convertToColor"
        Me.CMD_convertToColor.Size = New System.Drawing.Size(42, 20)
        Me.CMD_convertToColor.TabIndex = 27
        Me.TTMain.SetToolTip(Me.CMD_convertToColor, "Verkehrszeichen von Grau auf Farbe konvertieren, damit ist diesem Verkehrs-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "zeichen zugewiesen, dass es modifiziert wurde und neu zu" & _
                " speichern ist.")
        Me.CMD_convertToColor.UseVisualStyleBackColor = False
        '
        'CMD_DrawVzGroupBlock
        '
        Me.CMD_DrawVzGroupBlock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawVzGroupBlock.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawVzGroupBlock.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawVzGroupBlock.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawVzGroupBlock.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawVzGroupBlock.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DrawVzGroupBlock.Image = CType(resources.GetObject("CMD_DrawVzGroupBlock.Image"), System.Drawing.Image)
        Me.CMD_DrawVzGroupBlock.Location = New System.Drawing.Point(267, 12)
        Me.CMD_DrawVzGroupBlock.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_DrawVzGroupBlock.Name = "CMD_DrawVzGroupBlock"
        Me.CMD_DrawVzGroupBlock.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DrawVzGroupBlock.TabIndex = 19
        Me.TTMain.SetToolTip(Me.CMD_DrawVzGroupBlock, "Block für Gruppierung erweitern oder neuen Block setzen")
        Me.CMD_DrawVzGroupBlock.UseVisualStyleBackColor = False
        '
        'CMD_DrawVzBackgroundBlock
        '
        Me.CMD_DrawVzBackgroundBlock.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DrawVzBackgroundBlock.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_DrawVzBackgroundBlock.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_DrawVzBackgroundBlock.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_DrawVzBackgroundBlock.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_DrawVzBackgroundBlock.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_DrawVzBackgroundBlock.Image = CType(resources.GetObject("CMD_DrawVzBackgroundBlock.Image"), System.Drawing.Image)
        Me.CMD_DrawVzBackgroundBlock.Location = New System.Drawing.Point(313, 12)
        Me.CMD_DrawVzBackgroundBlock.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_DrawVzBackgroundBlock.Name = "CMD_DrawVzBackgroundBlock"
        Me.CMD_DrawVzBackgroundBlock.Size = New System.Drawing.Size(24, 20)
        Me.CMD_DrawVzBackgroundBlock.TabIndex = 18
        Me.TTMain.SetToolTip(Me.CMD_DrawVzBackgroundBlock, "Hintergrundblock für Vz mit mehrzeiligen Attributen setzen")
        Me.CMD_DrawVzBackgroundBlock.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_VerweisLinieDraw
        '
        Me.CMD_Verkehr_VerweisLinieDraw.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Verkehr_VerweisLinieDraw.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_VerweisLinieDraw.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_VerweisLinieDraw.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_VerweisLinieDraw.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_VerweisLinieDraw.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_VerweisLinieDraw.Image = My.Resources.Resources.HMapVZ_VerweisLinien01_16x16
        Me.CMD_Verkehr_VerweisLinieDraw.Location = New System.Drawing.Point(336, 12)
        Me.CMD_Verkehr_VerweisLinieDraw.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_Verkehr_VerweisLinieDraw.Name = "CMD_Verkehr_VerweisLinieDraw"
        Me.CMD_Verkehr_VerweisLinieDraw.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_VerweisLinieDraw.TabIndex = 17
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_VerweisLinieDraw, "Zuordnungshilfslinien regenerieren (Befestigung==>Betrachtung, Betrachtung==>Verk" & _
                "ehrszeichen)")
        Me.CMD_Verkehr_VerweisLinieDraw.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_InsertBodenText
        '
        Me.CMD_Verkehr_InsertBodenText.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_InsertBodenText.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_InsertBodenText.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_InsertBodenText.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_InsertBodenText.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_InsertBodenText.Image = My.Resources.Resources.hmap_verkehr_InsertBodenText16x16
        Me.CMD_Verkehr_InsertBodenText.Location = New System.Drawing.Point(59, 12)
        Me.CMD_Verkehr_InsertBodenText.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Verkehr_InsertBodenText.Name = "CMD_Verkehr_InsertBodenText"
        Me.CMD_Verkehr_InsertBodenText.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_InsertBodenText.TabIndex = 16
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_InsertBodenText, "Einfügen einer Text-Bodenmarkierung")
        Me.CMD_Verkehr_InsertBodenText.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_BasisPunkt_Zuweisungen
        '
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Image = My.Resources.Resources.hmap_verkehr_ZuweisungBefBetrVz16x16
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Location = New System.Drawing.Point(359, 12)
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Margin = New System.Windows.Forms.Padding(4, 1, 1, 1)
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Name = "CMD_Verkehr_BasisPunkt_Zuweisungen"
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.TabIndex = 13
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_BasisPunkt_Zuweisungen, "Hier werden die Zuordnungen getroffen (Hierarchie von Mast bis Verkehrszeichen)")
        Me.CMD_Verkehr_BasisPunkt_Zuweisungen.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_InsertBetrachtung
        '
        Me.CMD_Verkehr_InsertBetrachtung.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_InsertBetrachtung.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_InsertBetrachtung.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_InsertBetrachtung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_InsertBetrachtung.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_InsertBetrachtung.Image = My.Resources.Resources.hmap_verkehr_InsertBetrachtung16x16
        Me.CMD_Verkehr_InsertBetrachtung.Location = New System.Drawing.Point(29, 12)
        Me.CMD_Verkehr_InsertBetrachtung.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Verkehr_InsertBetrachtung.Name = "CMD_Verkehr_InsertBetrachtung"
        Me.CMD_Verkehr_InsertBetrachtung.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_InsertBetrachtung.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_InsertBetrachtung, "Einfügen einer Betrachtung")
        Me.CMD_Verkehr_InsertBetrachtung.UseVisualStyleBackColor = False
        '
        'CMD_Verkehr_InsertBefestigung
        '
        Me.CMD_Verkehr_InsertBefestigung.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Verkehr_InsertBefestigung.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Verkehr_InsertBefestigung.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Verkehr_InsertBefestigung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Verkehr_InsertBefestigung.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Verkehr_InsertBefestigung.Image = My.Resources.Resources.hmap_verkehr_InsertBefestigung16x16
        Me.CMD_Verkehr_InsertBefestigung.Location = New System.Drawing.Point(6, 12)
        Me.CMD_Verkehr_InsertBefestigung.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Verkehr_InsertBefestigung.Name = "CMD_Verkehr_InsertBefestigung"
        Me.CMD_Verkehr_InsertBefestigung.Size = New System.Drawing.Size(24, 20)
        Me.CMD_Verkehr_InsertBefestigung.TabIndex = 11
        Me.TTMain.SetToolTip(Me.CMD_Verkehr_InsertBefestigung, "Befestigung einfügen")
        Me.CMD_Verkehr_InsertBefestigung.UseVisualStyleBackColor = False
        '
        'CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ
        '
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.BackColor = System.Drawing.Color.Red
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Checked = True
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Location = New System.Drawing.Point(87, 13)
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Name = "CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ"
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Size = New System.Drawing.Size(166, 18)
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.TabIndex = 15
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Text = "VZ zu MastSicht parallel drehen:"
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.TTMain.SetToolTip(Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ, "Wenn aktiviert, wird das (werden die) Verkehrszeichen parallel zu Ansichtslinie g" & _
                "edreht")
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.UseVisualStyleBackColor = False
        Me.CHK_Verkehr_BasisPunkt_Zuweisungen_RotateVZ.Visible = False
        '
        'CHK_PanVisible_Verkehr
        '
        Me.CHK_PanVisible_Verkehr.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_PanVisible_Verkehr.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_PanVisible_Verkehr.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_Verkehr.FlatAppearance.BorderSize = 0
        Me.CHK_PanVisible_Verkehr.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.ControlDark
        Me.CHK_PanVisible_Verkehr.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CHK_PanVisible_Verkehr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_PanVisible_Verkehr.Image = My.Resources.Resources.PANVisible
        Me.CHK_PanVisible_Verkehr.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.CHK_PanVisible_Verkehr.Location = New System.Drawing.Point(372, -4)
        Me.CHK_PanVisible_Verkehr.Name = "CHK_PanVisible_Verkehr"
        Me.CHK_PanVisible_Verkehr.Size = New System.Drawing.Size(28, 20)
        Me.CHK_PanVisible_Verkehr.TabIndex = 15
        Me.CHK_PanVisible_Verkehr.UseVisualStyleBackColor = False
        '
        'L_HMapMain_Verkehr
        '
        Me.L_HMapMain_Verkehr.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_HMapMain_Verkehr.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_HMapMain_Verkehr.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_HMapMain_Verkehr.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_HMapMain_Verkehr.Location = New System.Drawing.Point(0, 0)
        Me.L_HMapMain_Verkehr.Margin = New System.Windows.Forms.Padding(0)
        Me.L_HMapMain_Verkehr.Name = "L_HMapMain_Verkehr"
        Me.L_HMapMain_Verkehr.Size = New System.Drawing.Size(395, 18)
        Me.L_HMapMain_Verkehr.TabIndex = 1
        Me.L_HMapMain_Verkehr.Text = "Verkehr"
        '
        'PAN_Dist02
        '
        Me.PAN_Dist02.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist02.Location = New System.Drawing.Point(0, 551)
        Me.PAN_Dist02.Name = "PAN_Dist02"
        Me.PAN_Dist02.Size = New System.Drawing.Size(397, 4)
        Me.PAN_Dist02.TabIndex = 4
        '
        'PAN_HMapMain_DGM
        '
        Me.PAN_HMapMain_DGM.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapMain_DGM.Controls.Add(Me.Label10)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.PAN_HMapDGM2009)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.CMD_AcadProfil_CreationTools5)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.CMD_AcadProfil_CreationTools4)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.Label11)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.PAN_HMapDGM)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.CHK_PanVisible_DGM)
        Me.PAN_HMapMain_DGM.Controls.Add(Me.L_HMapMain_DGM)
        Me.PAN_HMapMain_DGM.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_HMapMain_DGM.Location = New System.Drawing.Point(0, 304)
        Me.PAN_HMapMain_DGM.Name = "PAN_HMapMain_DGM"
        Me.PAN_HMapMain_DGM.Size = New System.Drawing.Size(397, 247)
        Me.PAN_HMapMain_DGM.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 117)
        Me.Label10.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(122, 13)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Civil3D-Objekterstellung"
        '
        'PAN_HMapDGM2009
        '
        Me.PAN_HMapDGM2009.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_HMapDGM2009.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_HMapDGM2009.Controls.Add(Me.CMD_HMapCivilObj_UpdateStyles)
        Me.PAN_HMapDGM2009.Controls.Add(Me.Panel22)
        Me.PAN_HMapDGM2009.Controls.Add(Me.Panel20)
        Me.PAN_HMapDGM2009.Controls.Add(Me.Panel18)
        Me.PAN_HMapDGM2009.Controls.Add(Me.Panel16)
        Me.PAN_HMapDGM2009.Controls.Add(Me.PAN_HMapCivilObj_Alignment)
        Me.PAN_HMapDGM2009.Location = New System.Drawing.Point(3, 123)
        Me.PAN_HMapDGM2009.Name = "PAN_HMapDGM2009"
        Me.PAN_HMapDGM2009.Size = New System.Drawing.Size(389, 120)
        Me.PAN_HMapDGM2009.TabIndex = 17
        '
        'CMD_HMapCivilObj_UpdateStyles
        '
        Me.CMD_HMapCivilObj_UpdateStyles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_HMapCivilObj_UpdateStyles.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_UpdateStyles.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_UpdateStyles.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_UpdateStyles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_UpdateStyles.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_UpdateStyles.Image = CType(resources.GetObject("CMD_HMapCivilObj_UpdateStyles.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_UpdateStyles.Location = New System.Drawing.Point(362, 11)
        Me.CMD_HMapCivilObj_UpdateStyles.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_UpdateStyles.Name = "CMD_HMapCivilObj_UpdateStyles"
        Me.CMD_HMapCivilObj_UpdateStyles.Size = New System.Drawing.Size(24, 104)
        Me.CMD_HMapCivilObj_UpdateStyles.TabIndex = 25
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_UpdateStyles, "Selektieren einer Vorlagen-Datei (DWG) und eines Stils, der in die" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "aktuelle Zeichnung zu importieren ist.")
        Me.CMD_HMapCivilObj_UpdateStyles.UseVisualStyleBackColor = False
        '
        'Panel22
        '
        Me.Panel22.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel22.Controls.Add(Me.Label22)
        Me.Panel22.Controls.Add(Me.CMD_HMapCivilObj_SectionViewStyleImport)
        Me.Panel22.Controls.Add(Me.Panel23)
        Me.Panel22.Controls.Add(Me.CMD_HMapCivilObj_SectionViewCreate)
        Me.Panel22.Location = New System.Drawing.Point(2, 94)
        Me.Panel22.Name = "Panel22"
        Me.Panel22.Size = New System.Drawing.Size(359, 23)
        Me.Panel22.TabIndex = 4
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(0, 5)
        Me.Label22.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(77, 13)
        Me.Label22.TabIndex = 25
        Me.Label22.Text = "Querprofil:"
        '
        'CMD_HMapCivilObj_SectionViewStyleImport
        '
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_HMapCivilObj_SectionViewStyleImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_SectionViewStyleImport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_SectionViewStyleImport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_SectionViewStyleImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Image = CType(resources.GetObject("CMD_HMapCivilObj_SectionViewStyleImport.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Location = New System.Drawing.Point(334, 1)
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Name = "CMD_HMapCivilObj_SectionViewStyleImport"
        Me.CMD_HMapCivilObj_SectionViewStyleImport.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_SectionViewStyleImport.TabIndex = 24
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_SectionViewStyleImport, "Selektieren einer Vorlagen-Datei (DWG) und eines Stils, der in die" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "aktuelle Zeichnung zu importieren ist.")
        Me.CMD_HMapCivilObj_SectionViewStyleImport.UseVisualStyleBackColor = False
        '
        'Panel23
        '
        Me.Panel23.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel23.Controls.Add(Me.COMB_HMapCivilObj_SectionViewStyle)
        Me.Panel23.Location = New System.Drawing.Point(104, 2)
        Me.Panel23.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel23.Name = "Panel23"
        Me.Panel23.Size = New System.Drawing.Size(229, 19)
        Me.Panel23.TabIndex = 18
        Me.TTMain.SetToolTip(Me.Panel23, "Geländename für zu erstellende/zu modifizierende Gelände")
        '
        'COMB_HMapCivilObj_SectionViewStyle
        '
        Me.COMB_HMapCivilObj_SectionViewStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapCivilObj_SectionViewStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapCivilObj_SectionViewStyle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapCivilObj_SectionViewStyle.FormattingEnabled = True
        Me.COMB_HMapCivilObj_SectionViewStyle.IntegralHeight = False
        Me.COMB_HMapCivilObj_SectionViewStyle.ItemHeight = 13
        Me.COMB_HMapCivilObj_SectionViewStyle.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapCivilObj_SectionViewStyle.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapCivilObj_SectionViewStyle.Name = "COMB_HMapCivilObj_SectionViewStyle"
        Me.COMB_HMapCivilObj_SectionViewStyle.Size = New System.Drawing.Size(227, 21)
        Me.COMB_HMapCivilObj_SectionViewStyle.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapCivilObj_SectionViewStyle, "Auswahl des Stils, mit welchem die Achse zu erstellen ist (Darstellung- + Beschri" & _
                "ftungsstil)")
        '
        'CMD_HMapCivilObj_SectionViewCreate
        '
        Me.CMD_HMapCivilObj_SectionViewCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_SectionViewCreate.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_SectionViewCreate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_SectionViewCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_SectionViewCreate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_SectionViewCreate.Image = CType(resources.GetObject("CMD_HMapCivilObj_SectionViewCreate.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_SectionViewCreate.Location = New System.Drawing.Point(79, 1)
        Me.CMD_HMapCivilObj_SectionViewCreate.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_SectionViewCreate.Name = "CMD_HMapCivilObj_SectionViewCreate"
        Me.CMD_HMapCivilObj_SectionViewCreate.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_SectionViewCreate.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_SectionViewCreate, "Erstellen einer Civil3D-Achse (Alignment)")
        Me.CMD_HMapCivilObj_SectionViewCreate.UseVisualStyleBackColor = False
        '
        'Panel20
        '
        Me.Panel20.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel20.Controls.Add(Me.Label21)
        Me.Panel20.Controls.Add(Me.CMD_HMapCivilObj_SectionLineStyleImport)
        Me.Panel20.Controls.Add(Me.Panel21)
        Me.Panel20.Controls.Add(Me.CMD_HMapCivilObj_SampleLineCreate)
        Me.Panel20.Location = New System.Drawing.Point(2, 73)
        Me.Panel20.Name = "Panel20"
        Me.Panel20.Size = New System.Drawing.Size(359, 23)
        Me.Panel20.TabIndex = 3
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(0, 5)
        Me.Label21.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(77, 13)
        Me.Label21.TabIndex = 25
        Me.Label21.Text = "Querprofillinie:"
        '
        'CMD_HMapCivilObj_SectionLineStyleImport
        '
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_HMapCivilObj_SectionLineStyleImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_SectionLineStyleImport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_SectionLineStyleImport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_SectionLineStyleImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Image = CType(resources.GetObject("CMD_HMapCivilObj_SectionLineStyleImport.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Location = New System.Drawing.Point(334, 1)
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Name = "CMD_HMapCivilObj_SectionLineStyleImport"
        Me.CMD_HMapCivilObj_SectionLineStyleImport.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_SectionLineStyleImport.TabIndex = 24
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_SectionLineStyleImport, "Selektieren einer Vorlagen-Datei (DWG) und eines Stils, der in die" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "aktuelle Zeichnung zu importieren ist.")
        Me.CMD_HMapCivilObj_SectionLineStyleImport.UseVisualStyleBackColor = False
        '
        'Panel21
        '
        Me.Panel21.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel21.Controls.Add(Me.COMB_HMapCivilObj_SectionLineStyle)
        Me.Panel21.Location = New System.Drawing.Point(104, 2)
        Me.Panel21.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel21.Name = "Panel21"
        Me.Panel21.Size = New System.Drawing.Size(229, 19)
        Me.Panel21.TabIndex = 18
        Me.TTMain.SetToolTip(Me.Panel21, "Geländename für zu erstellende/zu modifizierende Gelände")
        '
        'COMB_HMapCivilObj_SectionLineStyle
        '
        Me.COMB_HMapCivilObj_SectionLineStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapCivilObj_SectionLineStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapCivilObj_SectionLineStyle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapCivilObj_SectionLineStyle.FormattingEnabled = True
        Me.COMB_HMapCivilObj_SectionLineStyle.IntegralHeight = False
        Me.COMB_HMapCivilObj_SectionLineStyle.ItemHeight = 13
        Me.COMB_HMapCivilObj_SectionLineStyle.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapCivilObj_SectionLineStyle.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapCivilObj_SectionLineStyle.Name = "COMB_HMapCivilObj_SectionLineStyle"
        Me.COMB_HMapCivilObj_SectionLineStyle.Size = New System.Drawing.Size(227, 21)
        Me.COMB_HMapCivilObj_SectionLineStyle.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapCivilObj_SectionLineStyle, "Auswahl des Stils, mit welchem die Achse zu erstellen ist (Darstellung- + Beschri" & _
                "ftungsstil)")
        '
        'CMD_HMapCivilObj_SampleLineCreate
        '
        Me.CMD_HMapCivilObj_SampleLineCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_SampleLineCreate.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_SampleLineCreate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_SampleLineCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_SampleLineCreate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_SampleLineCreate.Image = CType(resources.GetObject("CMD_HMapCivilObj_SampleLineCreate.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_SampleLineCreate.Location = New System.Drawing.Point(79, 1)
        Me.CMD_HMapCivilObj_SampleLineCreate.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_SampleLineCreate.Name = "CMD_HMapCivilObj_SampleLineCreate"
        Me.CMD_HMapCivilObj_SampleLineCreate.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_SampleLineCreate.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_SampleLineCreate, "Erstellen einer Civil3D-Achse (Alignment)")
        Me.CMD_HMapCivilObj_SampleLineCreate.UseVisualStyleBackColor = False
        '
        'Panel18
        '
        Me.Panel18.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel18.Controls.Add(Me.Label20)
        Me.Panel18.Controls.Add(Me.CMD_HMapCivilObj_HoehenplanStyleImport)
        Me.Panel18.Controls.Add(Me.Panel19)
        Me.Panel18.Controls.Add(Me.CMD_HMapCivilObj_ProfileViewCreate)
        Me.Panel18.Location = New System.Drawing.Point(2, 52)
        Me.Panel18.Name = "Panel18"
        Me.Panel18.Size = New System.Drawing.Size(359, 23)
        Me.Panel18.TabIndex = 2
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(0, 5)
        Me.Label20.Margin = New System.Windows.Forms.Padding(6, 6, 3, 0)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(77, 13)
        Me.Label20.TabIndex = 25
        Me.Label20.Text = "Höhenplan:"
        '
        'CMD_HMapCivilObj_HoehenplanStyleImport
        '
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Image = CType(resources.GetObject("CMD_HMapCivilObj_HoehenplanStyleImport.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Location = New System.Drawing.Point(334, 1)
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Name = "CMD_HMapCivilObj_HoehenplanStyleImport"
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.TabIndex = 24
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_HoehenplanStyleImport, "Selektieren einer Vorlagen-Datei (DWG) und eines Stils, der in die" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "aktuelle Zeichnung zu importieren ist.")
        Me.CMD_HMapCivilObj_HoehenplanStyleImport.UseVisualStyleBackColor = False
        '
        'Panel19
        '
        Me.Panel19.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel19.Controls.Add(Me.COMB_HMapCivilObj_ProfileViewStyle)
        Me.Panel19.Location = New System.Drawing.Point(104, 2)
        Me.Panel19.Margin = New System.Windows.Forms.Padding(1, 3, 3, 3)
        Me.Panel19.Name = "Panel19"
        Me.Panel19.Size = New System.Drawing.Size(229, 19)
        Me.Panel19.TabIndex = 18
        Me.TTMain.SetToolTip(Me.Panel19, "Geländename für zu erstellende/zu modifizierende Gelände")
        '
        'COMB_HMapCivilObj_ProfileViewStyle
        '
        Me.COMB_HMapCivilObj_ProfileViewStyle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_HMapCivilObj_ProfileViewStyle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_HMapCivilObj_ProfileViewStyle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_HMapCivilObj_ProfileViewStyle.FormattingEnabled = True
        Me.COMB_HMapCivilObj_ProfileViewStyle.IntegralHeight = False
        Me.COMB_HMapCivilObj_ProfileViewStyle.ItemHeight = 13
        Me.COMB_HMapCivilObj_ProfileViewStyle.Location = New System.Drawing.Point(0, 0)
        Me.COMB_HMapCivilObj_ProfileViewStyle.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.COMB_HMapCivilObj_ProfileViewStyle.Name = "COMB_HMapCivilObj_ProfileViewStyle"
        Me.COMB_HMapCivilObj_ProfileViewStyle.Size = New System.Drawing.Size(227, 21)
        Me.COMB_HMapCivilObj_ProfileViewStyle.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_HMapCivilObj_ProfileViewStyle, "Auswahl des Stils, mit welchem die Achse zu erstellen ist (Darstellung- + Beschri" & _
                "ftungsstil)")
        '
        'CMD_HMapCivilObj_ProfileViewCreate
        '
        Me.CMD_HMapCivilObj_ProfileViewCreate.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_HMapCivilObj_ProfileViewCreate.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_HMapCivilObj_ProfileViewCreate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_HMapCivilObj_ProfileViewCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_HMapCivilObj_ProfileViewCreate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_HMapCivilObj_ProfileViewCreate.Image = CType(resources.GetObject("CMD_HMapCivilObj_ProfileViewCreate.Image"), System.Drawing.Image)
        Me.CMD_HMapCivilObj_ProfileViewCreate.Location = New System.Drawing.Point(79, 1)
        Me.CMD_HMapCivilObj_ProfileViewCreate.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_HMapCivilObj_ProfileViewCreate.Name = "CMD_HMapCivilObj_ProfileViewCreate"
        Me.CMD_HMapCivilObj_ProfileViewCreate.Size = New System.Drawing.Size(24, 20)
        Me.CMD_HMapCivilObj_ProfileViewCreate.TabIndex = 12
        Me.TTMain.SetToolTip(Me.CMD_HMapCivilObj_ProfileViewCreate, "Erstellen einer Civil3D-Achse (Alignment)")
        Me.CMD_HMapCivilObj_ProfileViewCreate.UseVisualStyleBackColor = False
        '
        'Panel16
        '
        Me.Panel16.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel16.Controls.Add(Me.Label19)
        Me.Panel16.Controls.Add(Me.CMD_HMapCivilObj_LaengenschnittStyleImport)
        Me.Panel16.Controls.Add(Me.Panel17)
        Me.Panel16.Controls.Add(Me.CMD_HMapCivilObj_ProfileCreate)
        Me.Panel16.Location = New System.Drawing.Point(2, 31)
        Me.Panel16.Name = "Panel16"
    End Sub

End Class
