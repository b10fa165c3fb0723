Option Explicit On

Partial Class UC_HMapAsciiInOut
    Inherits System.Windows.Forms.UserControl

    'Hinweis: Die folgende Prozedur ist für den Windows Form Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapAsciiInOut))
        Me.PAN_DistTop = New System.Windows.Forms.Panel()
        Me.PAN_Main = New System.Windows.Forms.Panel()
        Me.PAN_AsciiInOut_Format = New System.Windows.Forms.Panel()
        Me.TXT_AsciiPntDatumTo = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TXT_AsciiPntDatumFrom = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiPntImport_CsvSeparator = New System.Windows.Forms.TextBox()
        Me.CHK_AsciiPntImport_IsCSV = New System.Windows.Forms.CheckBox()
        Me.TXT_AsciiPntLayerNameTo = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TXT_AsciiInOut_RemovableLeadingChars = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_MultiplikatorZ = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_MultiplikatorY = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_MultiplikatorX = New System.Windows.Forms.TextBox()
        Me.CMD_AsciiInOut_FormatSave = New System.Windows.Forms.Button()
        Me.TXT_AsciiInOut_FormatName = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TXT_AsciiInOut_DecSepZ = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_DecSepY = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_DecSepX = New System.Windows.Forms.TextBox()
        Me.TXT_LCodeTo = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TXT_LCodeFrom = New System.Windows.Forms.TextBox()
        Me.TXT_IndTo = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TXT_IndFrom = New System.Windows.Forms.TextBox()
        Me.TXT_VHWTo = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TXT_VHWFrom = New System.Windows.Forms.TextBox()
        Me.TXT_KGNrTo = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TXT_KGNrFrom = New System.Windows.Forms.TextBox()
        Me.TXT_CodeTo = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TXT_CodeFrom = New System.Windows.Forms.TextBox()
        Me.TXT_DescTo = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TXT_DescFrom = New System.Windows.Forms.TextBox()
        Me.TXT_ZTo = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TXT_ZFrom = New System.Windows.Forms.TextBox()
        Me.TXT_YTo = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TXT_YFrom = New System.Windows.Forms.TextBox()
        Me.TXT_XTo = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TXT_XFrom = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TXT_PNrTo = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TXT_PNrFrom = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.COMB_AsciiInOut_FileFormat = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TXT_AsciiPntLayerNameFrom = New System.Windows.Forms.TextBox()
        Me.PAN_Dist01 = New System.Windows.Forms.Panel()
        Me.PAN_AsciiInOut_File = New System.Windows.Forms.Panel()
        Me.CMD_AcadPnts_to_HMapSymb = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.COMB_LayerSourceToUseForImport = New System.Windows.Forms.ComboBox()
        Me.CMD_Filter = New System.Windows.Forms.Button()
        Me.PAN_AsciiImport_UseBlockNameFromList = New System.Windows.Forms.Panel()
        Me.COMB_AsciiImport_UseBlockNameFromList = New System.Windows.Forms.ComboBox()
        Me.CHK_AsciiImport_UseBlockNameFromList = New System.Windows.Forms.CheckBox()
        Me.CHK_AsciiIn_ExcludeNoPNR = New System.Windows.Forms.CheckBox()
        Me.CHK_AsciiOut_ExcludeNoPNR = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.COMB_AsciiImport_LayerFieldName = New System.Windows.Forms.ComboBox()
        Me.CMD_AsciiFile_Import = New System.Windows.Forms.Button()
        Me.CMD_AsciiFile_Export = New System.Windows.Forms.Button()
        Me.CHK_AsciiImport_ToCombinedLayer = New System.Windows.Forms.CheckBox()
        Me.TXT_AsciiImport_DefaultLayerName = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TXT_AsciiImport_DefaultSymbolName = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.TXT_AsciiInOut_DecPlacesHeight = New System.Windows.Forms.TextBox()
        Me.TXT_AsciiInOut_DecPlacesCoordiantes = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.CMD_AsciiFile_Select = New System.Windows.Forms.Button()
        Me.TXT_AsciiFile_Name = New System.Windows.Forms.TextBox()
        Me.L_AsciiInOut_File = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CHK_AsciiOut_WriteZ0as0 = New System.Windows.Forms.CheckBox()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.FDLG_AsciiFile_Select = New System.Windows.Forms.OpenFileDialog()
        Me.PAN_Main.SuspendLayout()
        Me.PAN_AsciiInOut_Format.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PAN_AsciiInOut_File.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.PAN_AsciiImport_UseBlockNameFromList.SuspendLayout()
        Me.Panel2.SuspendLayout()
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
        Me.PAN_Main.Controls.Add(Me.PAN_AsciiInOut_Format)
        Me.PAN_Main.Controls.Add(Me.PAN_Dist01)
        Me.PAN_Main.Controls.Add(Me.PAN_AsciiInOut_File)
        Me.PAN_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_Main.Location = New System.Drawing.Point(0, 5)
        Me.PAN_Main.Name = "PAN_Main"
        Me.PAN_Main.Size = New System.Drawing.Size(459, 666)
        Me.PAN_Main.TabIndex = 5
        '
        'PAN_AsciiInOut_Format
        '
        Me.PAN_AsciiInOut_Format.AutoScroll = True
        Me.PAN_AsciiInOut_Format.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntDatumTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label21)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntDatumFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntImport_CsvSeparator)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.CHK_AsciiPntImport_IsCSV)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntLayerNameTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label20)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_RemovableLeadingChars)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_MultiplikatorZ)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_MultiplikatorY)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_MultiplikatorX)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.CMD_AsciiInOut_FormatSave)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_FormatName)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label15)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecSepZ)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecSepY)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiInOut_DecSepX)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_LCodeTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label14)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_LCodeFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_IndTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label13)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_IndFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_VHWTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label12)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_VHWFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_KGNrTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label11)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_KGNrFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_CodeTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label10)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_CodeFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_DescTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label9)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_DescFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_ZTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label8)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_ZFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_YTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label7)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_YFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_XTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label6)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_XFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label4)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_PNrTo)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label3)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_PNrFrom)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Panel1)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label2)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.Label1)
        Me.PAN_AsciiInOut_Format.Controls.Add(Me.TXT_AsciiPntLayerNameFrom)
        Me.PAN_AsciiInOut_Format.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_AsciiInOut_Format.Location = New System.Drawing.Point(0, 309)
        Me.PAN_AsciiInOut_Format.Name = "PAN_AsciiInOut_Format"
        Me.PAN_AsciiInOut_Format.Size = New System.Drawing.Size(459, 357)
        Me.PAN_AsciiInOut_Format.TabIndex = 24
        '
        'TXT_AsciiPntDatumTo
        '
        Me.TXT_AsciiPntDatumTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiPntDatumTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiPntDatumTo.Location = New System.Drawing.Point(149, 286)
        Me.TXT_AsciiPntDatumTo.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_AsciiPntDatumTo.Name = "TXT_AsciiPntDatumTo"
        Me.TXT_AsciiPntDatumTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiPntDatumTo.TabIndex = 74
        Me.TXT_AsciiPntDatumTo.Text = "0"
        Me.TXT_AsciiPntDatumTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(1, 288)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(86, 18)
        Me.Label21.TabIndex = 73
        Me.Label21.Text = "Datum:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_AsciiPntDatumFrom
        '
        Me.TXT_AsciiPntDatumFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiPntDatumFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiPntDatumFrom.Location = New System.Drawing.Point(92, 286)
        Me.TXT_AsciiPntDatumFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_AsciiPntDatumFrom.Name = "TXT_AsciiPntDatumFrom"
        Me.TXT_AsciiPntDatumFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiPntDatumFrom.TabIndex = 72
        Me.TXT_AsciiPntDatumFrom.Text = "0"
        Me.TXT_AsciiPntDatumFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_AsciiPntImport_CsvSeparator
        '
        Me.TXT_AsciiPntImport_CsvSeparator.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiPntImport_CsvSeparator.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiPntImport_CsvSeparator.Location = New System.Drawing.Point(149, 309)
        Me.TXT_AsciiPntImport_CsvSeparator.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiPntImport_CsvSeparator.Name = "TXT_AsciiPntImport_CsvSeparator"
        Me.TXT_AsciiPntImport_CsvSeparator.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiPntImport_CsvSeparator.TabIndex = 71
        Me.TXT_AsciiPntImport_CsvSeparator.Text = ";"
        Me.TXT_AsciiPntImport_CsvSeparator.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TTMain.SetToolTip(Me.TXT_AsciiPntImport_CsvSeparator, "Für CSV-Format der Separator, muss angegeben sein, wenn CSV zu importieren ist." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(in der Regel Komma oder S" & _
                        "trichpunkt)")
        '
        'CHK_AsciiPntImport_IsCSV
        '
        Me.CHK_AsciiPntImport_IsCSV.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_AsciiPntImport_IsCSV.Checked = True
        Me.CHK_AsciiPntImport_IsCSV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_AsciiPntImport_IsCSV.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_AsciiPntImport_IsCSV.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AsciiPntImport_IsCSV.Location = New System.Drawing.Point(-2, 311)
        Me.CHK_AsciiPntImport_IsCSV.Name = "CHK_AsciiPntImport_IsCSV"
        Me.CHK_AsciiPntImport_IsCSV.Size = New System.Drawing.Size(145, 18)
        Me.CHK_AsciiPntImport_IsCSV.TabIndex = 70
        Me.CHK_AsciiPntImport_IsCSV.Text = "Importformat CSV:"
        Me.TTMain.SetToolTip(Me.CHK_AsciiPntImport_IsCSV, resources.GetString("CHK_AsciiPntImport_IsCSV.ToolTip"))
        Me.CHK_AsciiPntImport_IsCSV.UseVisualStyleBackColor = True
        '
        'TXT_AsciiPntLayerNameTo
        '
        Me.TXT_AsciiPntLayerNameTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiPntLayerNameTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiPntLayerNameTo.Location = New System.Drawing.Point(149, 266)
        Me.TXT_AsciiPntLayerNameTo.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_AsciiPntLayerNameTo.Name = "TXT_AsciiPntLayerNameTo"
        Me.TXT_AsciiPntLayerNameTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiPntLayerNameTo.TabIndex = 69
        Me.TXT_AsciiPntLayerNameTo.Text = "0"
        Me.TXT_AsciiPntLayerNameTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(1, 268)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(86, 18)
        Me.Label20.TabIndex = 68
        Me.Label20.Text = "Layername:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_AsciiInOut_RemovableLeadingChars
        '
        Me.TXT_AsciiInOut_RemovableLeadingChars.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_RemovableLeadingChars.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_RemovableLeadingChars.Location = New System.Drawing.Point(206, 66)
        Me.TXT_AsciiInOut_RemovableLeadingChars.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_RemovableLeadingChars.Name = "TXT_AsciiInOut_RemovableLeadingChars"
        Me.TXT_AsciiInOut_RemovableLeadingChars.Size = New System.Drawing.Size(81, 21)
        Me.TXT_AsciiInOut_RemovableLeadingChars.TabIndex = 66
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_RemovableLeadingChars, resources.GetString("TXT_AsciiInOut_RemovableLeadingChars.ToolTip"))
        '
        'TXT_AsciiInOut_MultiplikatorZ
        '
        Me.TXT_AsciiInOut_MultiplikatorZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_MultiplikatorZ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_MultiplikatorZ.Location = New System.Drawing.Point(236, 126)
        Me.TXT_AsciiInOut_MultiplikatorZ.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_MultiplikatorZ.Name = "TXT_AsciiInOut_MultiplikatorZ"
        Me.TXT_AsciiInOut_MultiplikatorZ.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiInOut_MultiplikatorZ.TabIndex = 65
        Me.TXT_AsciiInOut_MultiplikatorZ.Text = "1.0"
        Me.TXT_AsciiInOut_MultiplikatorZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_MultiplikatorZ, resources.GetString("TXT_AsciiInOut_MultiplikatorZ.ToolTip"))
        '
        'TXT_AsciiInOut_MultiplikatorY
        '
        Me.TXT_AsciiInOut_MultiplikatorY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_MultiplikatorY.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_MultiplikatorY.Location = New System.Drawing.Point(236, 106)
        Me.TXT_AsciiInOut_MultiplikatorY.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_MultiplikatorY.Name = "TXT_AsciiInOut_MultiplikatorY"
        Me.TXT_AsciiInOut_MultiplikatorY.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiInOut_MultiplikatorY.TabIndex = 64
        Me.TXT_AsciiInOut_MultiplikatorY.Text = "1.0"
        Me.TXT_AsciiInOut_MultiplikatorY.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_MultiplikatorY, resources.GetString("TXT_AsciiInOut_MultiplikatorY.ToolTip"))
        '
        'TXT_AsciiInOut_MultiplikatorX
        '
        Me.TXT_AsciiInOut_MultiplikatorX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_MultiplikatorX.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_MultiplikatorX.Location = New System.Drawing.Point(236, 86)
        Me.TXT_AsciiInOut_MultiplikatorX.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_MultiplikatorX.Name = "TXT_AsciiInOut_MultiplikatorX"
        Me.TXT_AsciiInOut_MultiplikatorX.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiInOut_MultiplikatorX.TabIndex = 63
        Me.TXT_AsciiInOut_MultiplikatorX.Text = "1.0"
        Me.TXT_AsciiInOut_MultiplikatorX.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_MultiplikatorX, resources.GetString("TXT_AsciiInOut_MultiplikatorX.ToolTip"))
        '
        'CMD_AsciiInOut_FormatSave
        '
        Me.CMD_AsciiInOut_FormatSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiInOut_FormatSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AsciiInOut_FormatSave.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AsciiInOut_FormatSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AsciiInOut_FormatSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiInOut_FormatSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AsciiInOut_FormatSave.Image = CType(resources.GetObject("CMD_AsciiInOut_FormatSave.Image"), System.Drawing.Image)
        Me.CMD_AsciiInOut_FormatSave.Location = New System.Drawing.Point(432, 333)
        Me.CMD_AsciiInOut_FormatSave.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AsciiInOut_FormatSave.Name = "CMD_AsciiInOut_FormatSave"
        Me.CMD_AsciiInOut_FormatSave.Size = New System.Drawing.Size(24, 21)
        Me.CMD_AsciiInOut_FormatSave.TabIndex = 62
        Me.TTMain.SetToolTip(Me.CMD_AsciiInOut_FormatSave, "Erstellen von AutoCAD-Punkten an Positionen der geodätischen Punkte und an entspre" & _
                        "chender Höhe für Übergabe an LDT-Gelände (es gelten nur Höhen <> 0.0)")
        Me.CMD_AsciiInOut_FormatSave.UseVisualStyleBackColor = False
        '
        'TXT_AsciiInOut_FormatName
        '
        Me.TXT_AsciiInOut_FormatName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiInOut_FormatName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_FormatName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_FormatName.Location = New System.Drawing.Point(92, 333)
        Me.TXT_AsciiInOut_FormatName.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_AsciiInOut_FormatName.Name = "TXT_AsciiInOut_FormatName"
        Me.TXT_AsciiInOut_FormatName.Size = New System.Drawing.Size(338, 21)
        Me.TXT_AsciiInOut_FormatName.TabIndex = 61
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_FormatName, "Für neue Konfiguration der neue Name")
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(1, 332)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(199, 18)
        Me.Label15.TabIndex = 60
        Me.Label15.Text = "Speichern unter:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_AsciiInOut_DecSepZ
        '
        Me.TXT_AsciiInOut_DecSepZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_DecSepZ.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_DecSepZ.Location = New System.Drawing.Point(206, 126)
        Me.TXT_AsciiInOut_DecSepZ.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_DecSepZ.Name = "TXT_AsciiInOut_DecSepZ"
        Me.TXT_AsciiInOut_DecSepZ.Size = New System.Drawing.Size(24, 21)
        Me.TXT_AsciiInOut_DecSepZ.TabIndex = 59
        Me.TXT_AsciiInOut_DecSepZ.Text = "."
        Me.TXT_AsciiInOut_DecSepZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXT_AsciiInOut_DecSepY
        '
        Me.TXT_AsciiInOut_DecSepY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_DecSepY.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_DecSepY.Location = New System.Drawing.Point(206, 106)
        Me.TXT_AsciiInOut_DecSepY.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_DecSepY.Name = "TXT_AsciiInOut_DecSepY"
        Me.TXT_AsciiInOut_DecSepY.Size = New System.Drawing.Size(24, 21)
        Me.TXT_AsciiInOut_DecSepY.TabIndex = 58
        Me.TXT_AsciiInOut_DecSepY.Text = "."
        Me.TXT_AsciiInOut_DecSepY.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXT_AsciiInOut_DecSepX
        '
        Me.TXT_AsciiInOut_DecSepX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_DecSepX.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_DecSepX.Location = New System.Drawing.Point(206, 86)
        Me.TXT_AsciiInOut_DecSepX.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_DecSepX.Name = "TXT_AsciiInOut_DecSepX"
        Me.TXT_AsciiInOut_DecSepX.Size = New System.Drawing.Size(24, 21)
        Me.TXT_AsciiInOut_DecSepX.TabIndex = 57
        Me.TXT_AsciiInOut_DecSepX.Text = "."
        Me.TXT_AsciiInOut_DecSepX.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TXT_LCodeTo
        '
        Me.TXT_LCodeTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_LCodeTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_LCodeTo.Location = New System.Drawing.Point(149, 246)
        Me.TXT_LCodeTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_LCodeTo.Name = "TXT_LCodeTo"
        Me.TXT_LCodeTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_LCodeTo.TabIndex = 56
        Me.TXT_LCodeTo.Text = "0"
        Me.TXT_LCodeTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(1, 248)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(86, 18)
        Me.Label14.TabIndex = 55
        Me.Label14.Text = "LineCode:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_LCodeFrom
        '
        Me.TXT_LCodeFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_LCodeFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_LCodeFrom.Location = New System.Drawing.Point(92, 246)
        Me.TXT_LCodeFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_LCodeFrom.Name = "TXT_LCodeFrom"
        Me.TXT_LCodeFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_LCodeFrom.TabIndex = 54
        Me.TXT_LCodeFrom.Text = "0"
        Me.TXT_LCodeFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_IndTo
        '
        Me.TXT_IndTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_IndTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_IndTo.Location = New System.Drawing.Point(149, 226)
        Me.TXT_IndTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_IndTo.Name = "TXT_IndTo"
        Me.TXT_IndTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_IndTo.TabIndex = 53
        Me.TXT_IndTo.Text = "0"
        Me.TXT_IndTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label13
        '
        Me.Label13.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(1, 228)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(86, 18)
        Me.Label13.TabIndex = 52
        Me.Label13.Text = "Indikator:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_IndFrom
        '
        Me.TXT_IndFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_IndFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_IndFrom.Location = New System.Drawing.Point(92, 226)
        Me.TXT_IndFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_IndFrom.Name = "TXT_IndFrom"
        Me.TXT_IndFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_IndFrom.TabIndex = 51
        Me.TXT_IndFrom.Text = "0"
        Me.TXT_IndFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_VHWTo
        '
        Me.TXT_VHWTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_VHWTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_VHWTo.Location = New System.Drawing.Point(149, 206)
        Me.TXT_VHWTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_VHWTo.Name = "TXT_VHWTo"
        Me.TXT_VHWTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_VHWTo.TabIndex = 50
        Me.TXT_VHWTo.Text = "0"
        Me.TXT_VHWTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(1, 208)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(86, 18)
        Me.Label12.TabIndex = 49
        Me.Label12.Text = "VHW:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_VHWFrom
        '
        Me.TXT_VHWFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_VHWFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_VHWFrom.Location = New System.Drawing.Point(92, 206)
        Me.TXT_VHWFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_VHWFrom.Name = "TXT_VHWFrom"
        Me.TXT_VHWFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_VHWFrom.TabIndex = 48
        Me.TXT_VHWFrom.Text = "0"
        Me.TXT_VHWFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_KGNrTo
        '
        Me.TXT_KGNrTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_KGNrTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_KGNrTo.Location = New System.Drawing.Point(149, 186)
        Me.TXT_KGNrTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_KGNrTo.Name = "TXT_KGNrTo"
        Me.TXT_KGNrTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_KGNrTo.TabIndex = 47
        Me.TXT_KGNrTo.Text = "0"
        Me.TXT_KGNrTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(1, 188)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(86, 18)
        Me.Label11.TabIndex = 46
        Me.Label11.Text = "KGNr:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_KGNrFrom
        '
        Me.TXT_KGNrFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_KGNrFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_KGNrFrom.Location = New System.Drawing.Point(92, 186)
        Me.TXT_KGNrFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_KGNrFrom.Name = "TXT_KGNrFrom"
        Me.TXT_KGNrFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_KGNrFrom.TabIndex = 45
        Me.TXT_KGNrFrom.Text = "0"
        Me.TXT_KGNrFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_CodeTo
        '
        Me.TXT_CodeTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CodeTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_CodeTo.Location = New System.Drawing.Point(149, 166)
        Me.TXT_CodeTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_CodeTo.Name = "TXT_CodeTo"
        Me.TXT_CodeTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_CodeTo.TabIndex = 44
        Me.TXT_CodeTo.Text = "0"
        Me.TXT_CodeTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(1, 168)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(86, 18)
        Me.Label10.TabIndex = 43
        Me.Label10.Text = "Code:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_CodeFrom
        '
        Me.TXT_CodeFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_CodeFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_CodeFrom.Location = New System.Drawing.Point(92, 166)
        Me.TXT_CodeFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_CodeFrom.Name = "TXT_CodeFrom"
        Me.TXT_CodeFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_CodeFrom.TabIndex = 42
        Me.TXT_CodeFrom.Text = "0"
        Me.TXT_CodeFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_DescTo
        '
        Me.TXT_DescTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DescTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_DescTo.Location = New System.Drawing.Point(149, 146)
        Me.TXT_DescTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_DescTo.Name = "TXT_DescTo"
        Me.TXT_DescTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_DescTo.TabIndex = 41
        Me.TXT_DescTo.Text = "0"
        Me.TXT_DescTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(1, 148)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(86, 18)
        Me.Label9.TabIndex = 40
        Me.Label9.Text = "Beschreibung:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_DescFrom
        '
        Me.TXT_DescFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DescFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_DescFrom.Location = New System.Drawing.Point(92, 146)
        Me.TXT_DescFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_DescFrom.Name = "TXT_DescFrom"
        Me.TXT_DescFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_DescFrom.TabIndex = 39
        Me.TXT_DescFrom.Text = "0"
        Me.TXT_DescFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_ZTo
        '
        Me.TXT_ZTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_ZTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_ZTo.Location = New System.Drawing.Point(149, 126)
        Me.TXT_ZTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_ZTo.Name = "TXT_ZTo"
        Me.TXT_ZTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_ZTo.TabIndex = 38
        Me.TXT_ZTo.Text = "0"
        Me.TXT_ZTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(1, 128)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(86, 18)
        Me.Label8.TabIndex = 37
        Me.Label8.Text = "Höhe:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_ZFrom
        '
        Me.TXT_ZFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_ZFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_ZFrom.Location = New System.Drawing.Point(92, 126)
        Me.TXT_ZFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_ZFrom.Name = "TXT_ZFrom"
        Me.TXT_ZFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_ZFrom.TabIndex = 36
        Me.TXT_ZFrom.Text = "0"
        Me.TXT_ZFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_YTo
        '
        Me.TXT_YTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_YTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_YTo.Location = New System.Drawing.Point(149, 106)
        Me.TXT_YTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_YTo.Name = "TXT_YTo"
        Me.TXT_YTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_YTo.TabIndex = 35
        Me.TXT_YTo.Text = "0"
        Me.TXT_YTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(1, 108)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 18)
        Me.Label7.TabIndex = 34
        Me.Label7.Text = "Hochwert:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_YFrom
        '
        Me.TXT_YFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_YFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_YFrom.Location = New System.Drawing.Point(92, 106)
        Me.TXT_YFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_YFrom.Name = "TXT_YFrom"
        Me.TXT_YFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_YFrom.TabIndex = 33
        Me.TXT_YFrom.Text = "0"
        Me.TXT_YFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TXT_XTo
        '
        Me.TXT_XTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_XTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_XTo.Location = New System.Drawing.Point(149, 86)
        Me.TXT_XTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_XTo.Name = "TXT_XTo"
        Me.TXT_XTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_XTo.TabIndex = 32
        Me.TXT_XTo.Text = "0"
        Me.TXT_XTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(1, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 18)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "Rechtswert:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_XFrom
        '
        Me.TXT_XFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_XFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_XFrom.Location = New System.Drawing.Point(92, 86)
        Me.TXT_XFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_XFrom.Name = "TXT_XFrom"
        Me.TXT_XFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_XFrom.TabIndex = 30
        Me.TXT_XFrom.Text = "0"
        Me.TXT_XFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(95, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(229, 18)
        Me.Label4.TabIndex = 29
        Me.Label4.Text = "von              bis"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_PNrTo
        '
        Me.TXT_PNrTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_PNrTo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_PNrTo.Location = New System.Drawing.Point(149, 66)
        Me.TXT_PNrTo.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_PNrTo.Name = "TXT_PNrTo"
        Me.TXT_PNrTo.Size = New System.Drawing.Size(51, 21)
        Me.TXT_PNrTo.TabIndex = 28
        Me.TXT_PNrTo.Text = "0"
        Me.TXT_PNrTo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(1, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 18)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Punktnummer:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_PNrFrom
        '
        Me.TXT_PNrFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_PNrFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_PNrFrom.Location = New System.Drawing.Point(92, 66)
        Me.TXT_PNrFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_PNrFrom.Name = "TXT_PNrFrom"
        Me.TXT_PNrFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_PNrFrom.TabIndex = 26
        Me.TXT_PNrFrom.Text = "0"
        Me.TXT_PNrFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.COMB_AsciiInOut_FileFormat)
        Me.Panel1.Location = New System.Drawing.Point(92, 23)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(1)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(364, 20)
        Me.Panel1.TabIndex = 24
        '
        'COMB_AsciiInOut_FileFormat
        '
        Me.COMB_AsciiInOut_FileFormat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_AsciiInOut_FileFormat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_AsciiInOut_FileFormat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_AsciiInOut_FileFormat.FormattingEnabled = True
        Me.COMB_AsciiInOut_FileFormat.Location = New System.Drawing.Point(0, 0)
        Me.COMB_AsciiInOut_FileFormat.Margin = New System.Windows.Forms.Padding(0)
        Me.COMB_AsciiInOut_FileFormat.Name = "COMB_AsciiInOut_FileFormat"
        Me.COMB_AsciiInOut_FileFormat.Size = New System.Drawing.Size(362, 21)
        Me.COMB_AsciiInOut_FileFormat.Sorted = True
        Me.COMB_AsciiInOut_FileFormat.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.Label2.Location = New System.Drawing.Point(0, 0)
        Me.Label2.Margin = New System.Windows.Forms.Padding(0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(457, 18)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Ascii - DateiFormat"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(1, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 18)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Dateiformat:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_AsciiPntLayerNameFrom
        '
        Me.TXT_AsciiPntLayerNameFrom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiPntLayerNameFrom.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiPntLayerNameFrom.Location = New System.Drawing.Point(92, 266)
        Me.TXT_AsciiPntLayerNameFrom.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_AsciiPntLayerNameFrom.Name = "TXT_AsciiPntLayerNameFrom"
        Me.TXT_AsciiPntLayerNameFrom.Size = New System.Drawing.Size(51, 21)
        Me.TXT_AsciiPntLayerNameFrom.TabIndex = 67
        Me.TXT_AsciiPntLayerNameFrom.Text = "0"
        Me.TXT_AsciiPntLayerNameFrom.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PAN_Dist01
        '
        Me.PAN_Dist01.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_Dist01.Location = New System.Drawing.Point(0, 305)
        Me.PAN_Dist01.Name = "PAN_Dist01"
        Me.PAN_Dist01.Size = New System.Drawing.Size(459, 4)
        Me.PAN_Dist01.TabIndex = 25
        '
        'PAN_AsciiInOut_File
        '
        Me.PAN_AsciiInOut_File.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CMD_AcadPnts_to_HMapSymb)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Panel3)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CMD_Filter)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.PAN_AsciiImport_UseBlockNameFromList)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CHK_AsciiImport_UseBlockNameFromList)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CHK_AsciiIn_ExcludeNoPNR)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CHK_AsciiOut_ExcludeNoPNR)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Panel2)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CMD_AsciiFile_Import)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CMD_AsciiFile_Export)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CHK_AsciiImport_ToCombinedLayer)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.TXT_AsciiImport_DefaultLayerName)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Label19)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.TXT_AsciiImport_DefaultSymbolName)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Label16)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Panel6)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.TXT_AsciiInOut_DecPlacesHeight)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.TXT_AsciiInOut_DecPlacesCoordiantes)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Label18)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Label17)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CMD_AsciiFile_Select)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.TXT_AsciiFile_Name)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.L_AsciiInOut_File)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.Label5)
        Me.PAN_AsciiInOut_File.Controls.Add(Me.CHK_AsciiOut_WriteZ0as0)
        Me.PAN_AsciiInOut_File.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AppForm_AsciiExport_DecPlacesCoordinates", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.PAN_AsciiInOut_File.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_AsciiInOut_File.Location = New System.Drawing.Point(0, 0)
        Me.PAN_AsciiInOut_File.Name = "PAN_AsciiInOut_File"
        Me.PAN_AsciiInOut_File.Size = New System.Drawing.Size(459, 305)
        Me.PAN_AsciiInOut_File.TabIndex = 23
        Me.PAN_AsciiInOut_File.Text = My.MySettings.Default.AppForm_AsciiExport_DecPlacesCoordinates
        '
        'CMD_AcadPnts_to_HMapSymb
        '
        Me.CMD_AcadPnts_to_HMapSymb.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AcadPnts_to_HMapSymb.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AcadPnts_to_HMapSymb.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AcadPnts_to_HMapSymb.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AcadPnts_to_HMapSymb.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AcadPnts_to_HMapSymb.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AcadPnts_to_HMapSymb.Location = New System.Drawing.Point(290, 181)
        Me.CMD_AcadPnts_to_HMapSymb.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AcadPnts_to_HMapSymb.Name = "CMD_AcadPnts_to_HMapSymb"
        Me.CMD_AcadPnts_to_HMapSymb.Size = New System.Drawing.Size(45, 22)
        Me.CMD_AcadPnts_to_HMapSymb.TabIndex = 52
        Me.CMD_AcadPnts_to_HMapSymb.Text = "Konv."
        Me.CMD_AcadPnts_to_HMapSymb.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_AcadPnts_to_HMapSymb, "Konvertiert AutoCAD Punkte zu HMap-Vermessungssymbol")
        Me.CMD_AcadPnts_to_HMapSymb.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.Control
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.COMB_LayerSourceToUseForImport)
        Me.Panel3.Location = New System.Drawing.Point(92, 91)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(1)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(138, 21)
        Me.Panel3.TabIndex = 51
        '
        'COMB_LayerSourceToUseForImport
        '
        Me.COMB_LayerSourceToUseForImport.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COMB_LayerSourceToUseForImport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_LayerSourceToUseForImport.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_LayerSourceToUseForImport.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_LayerSourceToUseForImport.FormattingEnabled = True
        Me.COMB_LayerSourceToUseForImport.Items.AddRange(New Object() {"auf aktuellen Layer", "auf Layer lt.  ===>>", "aus Feld in ASCII-Datei"})
        Me.COMB_LayerSourceToUseForImport.Location = New System.Drawing.Point(0, 0)
        Me.COMB_LayerSourceToUseForImport.Margin = New System.Windows.Forms.Padding(0)
        Me.COMB_LayerSourceToUseForImport.Name = "COMB_LayerSourceToUseForImport"
        Me.COMB_LayerSourceToUseForImport.Size = New System.Drawing.Size(137, 21)
        Me.COMB_LayerSourceToUseForImport.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_LayerSourceToUseForImport, "legt fest, welcher Layer zu verwenden ist.")
        '
        'CMD_Filter
        '
        Me.CMD_Filter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Filter.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_Filter.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_Filter.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_Filter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_Filter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_Filter.Location = New System.Drawing.Point(337, 156)
        Me.CMD_Filter.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_Filter.Name = "CMD_Filter"
        Me.CMD_Filter.Size = New System.Drawing.Size(119, 22)
        Me.CMD_Filter.TabIndex = 49
        Me.CMD_Filter.Text = "Filter"
        Me.CMD_Filter.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_Filter, "Punkte aus Datei auswählen, die zu importieren sind.")
        Me.CMD_Filter.UseVisualStyleBackColor = False
        '
        'PAN_AsciiImport_UseBlockNameFromList
        '
        Me.PAN_AsciiImport_UseBlockNameFromList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PAN_AsciiImport_UseBlockNameFromList.BackColor = System.Drawing.Color.Red
        Me.PAN_AsciiImport_UseBlockNameFromList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PAN_AsciiImport_UseBlockNameFromList.Controls.Add(Me.COMB_AsciiImport_UseBlockNameFromList)
        Me.PAN_AsciiImport_UseBlockNameFromList.Enabled = False
        Me.PAN_AsciiImport_UseBlockNameFromList.Location = New System.Drawing.Point(4, 154)
        Me.PAN_AsciiImport_UseBlockNameFromList.Margin = New System.Windows.Forms.Padding(1)
        Me.PAN_AsciiImport_UseBlockNameFromList.Name = "PAN_AsciiImport_UseBlockNameFromList"
        Me.PAN_AsciiImport_UseBlockNameFromList.Size = New System.Drawing.Size(89, 20)
        Me.PAN_AsciiImport_UseBlockNameFromList.TabIndex = 48
        Me.PAN_AsciiImport_UseBlockNameFromList.Visible = False
        '
        'COMB_AsciiImport_UseBlockNameFromList
        '
        Me.COMB_AsciiImport_UseBlockNameFromList.Dock = System.Windows.Forms.DockStyle.Left
        Me.COMB_AsciiImport_UseBlockNameFromList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.COMB_AsciiImport_UseBlockNameFromList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_AsciiImport_UseBlockNameFromList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_AsciiImport_UseBlockNameFromList.FormattingEnabled = True
        Me.COMB_AsciiImport_UseBlockNameFromList.Location = New System.Drawing.Point(0, 0)
        Me.COMB_AsciiImport_UseBlockNameFromList.Margin = New System.Windows.Forms.Padding(0)
        Me.COMB_AsciiImport_UseBlockNameFromList.Name = "COMB_AsciiImport_UseBlockNameFromList"
        Me.COMB_AsciiImport_UseBlockNameFromList.Size = New System.Drawing.Size(71, 21)
        Me.COMB_AsciiImport_UseBlockNameFromList.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_AsciiImport_UseBlockNameFromList, "Konfigurationsdatei für Auswertung Code ==> Blockname")
        '
        'CHK_AsciiImport_UseBlockNameFromList
        '
        Me.CHK_AsciiImport_UseBlockNameFromList.BackColor = System.Drawing.Color.Red
        Me.CHK_AsciiImport_UseBlockNameFromList.Enabled = False
        Me.CHK_AsciiImport_UseBlockNameFromList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_AsciiImport_UseBlockNameFromList.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AsciiImport_UseBlockNameFromList.Location = New System.Drawing.Point(3, 133)
        Me.CHK_AsciiImport_UseBlockNameFromList.Margin = New System.Windows.Forms.Padding(1)
        Me.CHK_AsciiImport_UseBlockNameFromList.Name = "CHK_AsciiImport_UseBlockNameFromList"
        Me.CHK_AsciiImport_UseBlockNameFromList.Size = New System.Drawing.Size(89, 19)
        Me.CHK_AsciiImport_UseBlockNameFromList.TabIndex = 47
        Me.CHK_AsciiImport_UseBlockNameFromList.Text = "Codeauswertung für Blockname/LineCode"
        Me.TTMain.SetToolTip(Me.CHK_AsciiImport_UseBlockNameFromList, resources.GetString("CHK_AsciiImport_UseBlockNameFromList.ToolTip"))
        Me.CHK_AsciiImport_UseBlockNameFromList.UseVisualStyleBackColor = False
        Me.CHK_AsciiImport_UseBlockNameFromList.Visible = False
        '
        'CHK_AsciiIn_ExcludeNoPNR
        '
        Me.CHK_AsciiIn_ExcludeNoPNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_AsciiIn_ExcludeNoPNR.Checked = My.MySettings.Default.HMapAsciiInOut_ImportIncludeNoPNR
        Me.CHK_AsciiIn_ExcludeNoPNR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_AsciiIn_ExcludeNoPNR.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "HMapAsciiInOut_ImportIncludeNoPNR", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_AsciiIn_ExcludeNoPNR.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_AsciiIn_ExcludeNoPNR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AsciiIn_ExcludeNoPNR.Location = New System.Drawing.Point(3, 184)
        Me.CHK_AsciiIn_ExcludeNoPNR.Name = "CHK_AsciiIn_ExcludeNoPNR"
        Me.CHK_AsciiIn_ExcludeNoPNR.Size = New System.Drawing.Size(216, 18)
        Me.CHK_AsciiIn_ExcludeNoPNR.TabIndex = 46
        Me.CHK_AsciiIn_ExcludeNoPNR.Text = "Punkte ohne Punknummer importieren"
        Me.TTMain.SetToolTip(Me.CHK_AsciiIn_ExcludeNoPNR, "Punkte ohne Punktnummer werden, wenn dieses aktiviert, mit eingelesen")
        Me.CHK_AsciiIn_ExcludeNoPNR.UseVisualStyleBackColor = True
        '
        'CHK_AsciiOut_ExcludeNoPNR
        '
        Me.CHK_AsciiOut_ExcludeNoPNR.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_AsciiOut_ExcludeNoPNR.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_AsciiOut_ExcludeNoPNR.Checked = My.MySettings.Default.HMapAsciiInOut_ExportIncludeNoPNR
        Me.CHK_AsciiOut_ExcludeNoPNR.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_AsciiOut_ExcludeNoPNR.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "HMapAsciiInOut_ExportIncludeNoPNR", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_AsciiOut_ExcludeNoPNR.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_AsciiOut_ExcludeNoPNR.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AsciiOut_ExcludeNoPNR.Location = New System.Drawing.Point(-1, 282)
        Me.CHK_AsciiOut_ExcludeNoPNR.Name = "CHK_AsciiOut_ExcludeNoPNR"
        Me.CHK_AsciiOut_ExcludeNoPNR.Size = New System.Drawing.Size(216, 18)
        Me.CHK_AsciiOut_ExcludeNoPNR.TabIndex = 45
        Me.CHK_AsciiOut_ExcludeNoPNR.Text = "Punkte ohne Punknummer exportieren"
        Me.TTMain.SetToolTip(Me.CHK_AsciiOut_ExcludeNoPNR, "Punkte ohne Punktnummer werden, wenn dieses aktiviert, mit ausgegeben")
        Me.CHK_AsciiOut_ExcludeNoPNR.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.COMB_AsciiImport_LayerFieldName)
        Me.Panel2.Location = New System.Drawing.Point(109, 130)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(1)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(321, 20)
        Me.Panel2.TabIndex = 44
        '
        'COMB_AsciiImport_LayerFieldName
        '
        Me.COMB_AsciiImport_LayerFieldName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.COMB_AsciiImport_LayerFieldName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.COMB_AsciiImport_LayerFieldName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.COMB_AsciiImport_LayerFieldName.FormattingEnabled = True
        Me.COMB_AsciiImport_LayerFieldName.Location = New System.Drawing.Point(0, 0)
        Me.COMB_AsciiImport_LayerFieldName.Margin = New System.Windows.Forms.Padding(0)
        Me.COMB_AsciiImport_LayerFieldName.Name = "COMB_AsciiImport_LayerFieldName"
        Me.COMB_AsciiImport_LayerFieldName.Size = New System.Drawing.Size(319, 21)
        Me.COMB_AsciiImport_LayerFieldName.TabIndex = 0
        Me.TTMain.SetToolTip(Me.COMB_AsciiImport_LayerFieldName, "Feldname, dessen Wert zur Layernamensbildung heranzuziehen ist")
        '
        'CMD_AsciiFile_Import
        '
        Me.CMD_AsciiFile_Import.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiFile_Import.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AsciiFile_Import.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AsciiFile_Import.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AsciiFile_Import.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiFile_Import.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AsciiFile_Import.Location = New System.Drawing.Point(337, 181)
        Me.CMD_AsciiFile_Import.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AsciiFile_Import.Name = "CMD_AsciiFile_Import"
        Me.CMD_AsciiFile_Import.Size = New System.Drawing.Size(119, 22)
        Me.CMD_AsciiFile_Import.TabIndex = 24
        Me.CMD_AsciiFile_Import.Text = "Import"
        Me.CMD_AsciiFile_Import.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_AsciiFile_Import, "Importieren der Ascii-Datei in die aktuelle Zeichnung")
        Me.CMD_AsciiFile_Import.UseVisualStyleBackColor = False
        '
        'CMD_AsciiFile_Export
        '
        Me.CMD_AsciiFile_Export.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiFile_Export.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AsciiFile_Export.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AsciiFile_Export.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AsciiFile_Export.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiFile_Export.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AsciiFile_Export.Location = New System.Drawing.Point(337, 279)
        Me.CMD_AsciiFile_Export.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AsciiFile_Export.Name = "CMD_AsciiFile_Export"
        Me.CMD_AsciiFile_Export.Size = New System.Drawing.Size(119, 22)
        Me.CMD_AsciiFile_Export.TabIndex = 35
        Me.CMD_AsciiFile_Export.Text = "Export"
        Me.CMD_AsciiFile_Export.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_AsciiFile_Export, "Exportieren der Punkte in Datei")
        Me.CMD_AsciiFile_Export.UseVisualStyleBackColor = False
        '
        'CHK_AsciiImport_ToCombinedLayer
        '
        Me.CHK_AsciiImport_ToCombinedLayer.Checked = My.MySettings.Default.AppForm_AsciiInOut_ToCombinedLayer
        Me.CHK_AsciiImport_ToCombinedLayer.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "AppForm_AsciiInOut_ToCombinedLayer", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_AsciiImport_ToCombinedLayer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_AsciiImport_ToCombinedLayer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AsciiImport_ToCombinedLayer.Location = New System.Drawing.Point(92, 112)
        Me.CHK_AsciiImport_ToCombinedLayer.Margin = New System.Windows.Forms.Padding(1)
        Me.CHK_AsciiImport_ToCombinedLayer.Name = "CHK_AsciiImport_ToCombinedLayer"
        Me.CHK_AsciiImport_ToCombinedLayer.Size = New System.Drawing.Size(243, 19)
        Me.CHK_AsciiImport_ToCombinedLayer.TabIndex = 42
        Me.CHK_AsciiImport_ToCombinedLayer.Text = "Layer = Layername + Feldinhalt:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.TTMain.SetToolTip(Me.CHK_AsciiImport_ToCombinedLayer, "wenn aktiviert, jeweils ein Layer erstellt," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "welcher aus obigem Layernamen plus" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Feldwert besteht.")
        Me.CHK_AsciiImport_ToCombinedLayer.UseVisualStyleBackColor = True
        '
        'TXT_AsciiImport_DefaultLayerName
        '
        Me.TXT_AsciiImport_DefaultLayerName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiImport_DefaultLayerName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiImport_DefaultLayerName.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AppForm_AsciiInOut_DefaultLayerName", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_AsciiImport_DefaultLayerName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiImport_DefaultLayerName.Location = New System.Drawing.Point(231, 91)
        Me.TXT_AsciiImport_DefaultLayerName.Name = "TXT_AsciiImport_DefaultLayerName"
        Me.TXT_AsciiImport_DefaultLayerName.Size = New System.Drawing.Size(199, 21)
        Me.TXT_AsciiImport_DefaultLayerName.TabIndex = 40
        Me.TXT_AsciiImport_DefaultLayerName.Text = My.MySettings.Default.AppForm_AsciiInOut_DefaultLayerName
        Me.TTMain.SetToolTip(Me.TXT_AsciiImport_DefaultLayerName, "Name des Symbols, welches vorgabegemäß" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eingesetzt wird (ausser wenn dieses über <Code>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "anders definiert ist und als Block vorhanden ist)." & _
                        "")
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(1, 90)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(277, 18)
        Me.Label19.TabIndex = 39
        Me.Label19.Text = "Layername:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TXT_AsciiImport_DefaultSymbolName
        '
        Me.TXT_AsciiImport_DefaultSymbolName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiImport_DefaultSymbolName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiImport_DefaultSymbolName.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AppForm_AsciiInOut_DefaultSymbolName", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_AsciiImport_DefaultSymbolName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiImport_DefaultSymbolName.Location = New System.Drawing.Point(92, 67)
        Me.TXT_AsciiImport_DefaultSymbolName.Name = "TXT_AsciiImport_DefaultSymbolName"
        Me.TXT_AsciiImport_DefaultSymbolName.Size = New System.Drawing.Size(338, 21)
        Me.TXT_AsciiImport_DefaultSymbolName.TabIndex = 38
        Me.TXT_AsciiImport_DefaultSymbolName.Text = My.MySettings.Default.AppForm_AsciiInOut_DefaultSymbolName
        Me.TTMain.SetToolTip(Me.TXT_AsciiImport_DefaultSymbolName, "Name des Symbols, welches vorgabegemäß" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "eingesetzt wird (ausser wenn dieses über <Code>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "anders definiert ist und als Block vorhanden ist)." & _
                        "")
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(1, 66)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(277, 18)
        Me.Label16.TabIndex = 37
        Me.Label16.Text = "Vorgabesymbol:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.Panel6.Location = New System.Drawing.Point(3, 205)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(453, 10)
        Me.Panel6.TabIndex = 36
        '
        'TXT_AsciiInOut_DecPlacesHeight
        '
        Me.TXT_AsciiInOut_DecPlacesHeight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiInOut_DecPlacesHeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_DecPlacesHeight.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AppForm_AsciiExport_DecPlacesHeight", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_AsciiInOut_DecPlacesHeight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_DecPlacesHeight.Location = New System.Drawing.Point(185, 242)
        Me.TXT_AsciiInOut_DecPlacesHeight.Margin = New System.Windows.Forms.Padding(3, 1, 3, 1)
        Me.TXT_AsciiInOut_DecPlacesHeight.Name = "TXT_AsciiInOut_DecPlacesHeight"
        Me.TXT_AsciiInOut_DecPlacesHeight.Size = New System.Drawing.Size(30, 21)
        Me.TXT_AsciiInOut_DecPlacesHeight.TabIndex = 32
        Me.TXT_AsciiInOut_DecPlacesHeight.Text = My.MySettings.Default.AppForm_AsciiExport_DecPlacesHeight
        Me.TXT_AsciiInOut_DecPlacesHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecPlacesHeight, "Anzahl der Dezimalstellen für Rechts-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Hochwert, wenn -1, dann keine" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dezimalstellenbeschränkung.")
        '
        'TXT_AsciiInOut_DecPlacesCoordiantes
        '
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AppForm_AsciiExport_DecPlacesCoordinates", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Location = New System.Drawing.Point(185, 222)
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Margin = New System.Windows.Forms.Padding(1, 1, 3, 1)
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Name = "TXT_AsciiInOut_DecPlacesCoordiantes"
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Size = New System.Drawing.Size(30, 21)
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.TabIndex = 30
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.Text = My.MySettings.Default.AppForm_AsciiExport_DecPlacesCoordinates
        Me.TXT_AsciiInOut_DecPlacesCoordiantes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TTMain.SetToolTip(Me.TXT_AsciiInOut_DecPlacesCoordiantes, "Anzahl der Dezimalstellen für Rechts-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Hochwert, wenn -1, dann keine" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dezimalstellenbeschränkung.")
        '
        'Label18
        '
        Me.Label18.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label18.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(109, 241)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(72, 18)
        Me.Label18.TabIndex = 34
        Me.Label18.Text = "Höhen:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label17
        '
        Me.Label17.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label17.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(0, 221)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(214, 18)
        Me.Label17.TabIndex = 31
        Me.Label17.Text = "Export Dezimalstellen - Koordinaten:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CMD_AsciiFile_Select
        '
        Me.CMD_AsciiFile_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_AsciiFile_Select.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CMD_AsciiFile_Select.FlatAppearance.BorderColor = System.Drawing.Color.Gray
        Me.CMD_AsciiFile_Select.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SkyBlue
        Me.CMD_AsciiFile_Select.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_AsciiFile_Select.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_AsciiFile_Select.Image = CType(resources.GetObject("CMD_AsciiFile_Select.Image"), System.Drawing.Image)
        Me.CMD_AsciiFile_Select.Location = New System.Drawing.Point(432, 34)
        Me.CMD_AsciiFile_Select.Margin = New System.Windows.Forms.Padding(1)
        Me.CMD_AsciiFile_Select.Name = "CMD_AsciiFile_Select"
        Me.CMD_AsciiFile_Select.Size = New System.Drawing.Size(24, 21)
        Me.CMD_AsciiFile_Select.TabIndex = 23
        Me.TTMain.SetToolTip(Me.CMD_AsciiFile_Select, "Selektieren der Datei für Import/Export")
        Me.CMD_AsciiFile_Select.UseVisualStyleBackColor = False
        '
        'TXT_AsciiFile_Name
        '
        Me.TXT_AsciiFile_Name.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_AsciiFile_Name.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_AsciiFile_Name.DataBindings.Add(New System.Windows.Forms.Binding("Text", My.MySettings.Default, "AppForm_AsciiFile", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.TXT_AsciiFile_Name.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TXT_AsciiFile_Name.Location = New System.Drawing.Point(3, 34)
        Me.TXT_AsciiFile_Name.Name = "TXT_AsciiFile_Name"
        Me.TXT_AsciiFile_Name.Size = New System.Drawing.Size(427, 21)
        Me.TXT_AsciiFile_Name.TabIndex = 19
        Me.TXT_AsciiFile_Name.Text = My.MySettings.Default.AppForm_AsciiFile
        Me.TTMain.SetToolTip(Me.TXT_AsciiFile_Name, "Pfad und Dateiname der zu importierenden/exportierenden Punktdatei")
        '
        'L_AsciiInOut_File
        '
        Me.L_AsciiInOut_File.BackColor = System.Drawing.SystemColors.ControlDark
        Me.L_AsciiInOut_File.Dock = System.Windows.Forms.DockStyle.Top
        Me.L_AsciiInOut_File.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L_AsciiInOut_File.ForeColor = System.Drawing.SystemColors.InactiveBorder
        Me.L_AsciiInOut_File.Location = New System.Drawing.Point(0, 0)
        Me.L_AsciiInOut_File.Margin = New System.Windows.Forms.Padding(0)
        Me.L_AsciiInOut_File.Name = "L_AsciiInOut_File"
        Me.L_AsciiInOut_File.Size = New System.Drawing.Size(457, 18)
        Me.L_AsciiInOut_File.TabIndex = 22
        Me.L_AsciiInOut_File.Text = "Ascii - In/Out"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(1, 18)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(195, 18)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Dateiname für Import/Export:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CHK_AsciiOut_WriteZ0as0
        '
        Me.CHK_AsciiOut_WriteZ0as0.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHK_AsciiOut_WriteZ0as0.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CHK_AsciiOut_WriteZ0as0.Checked = My.MySettings.Default.HMapAsciiInOut_ExportH0as0
        Me.CHK_AsciiOut_WriteZ0as0.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CHK_AsciiOut_WriteZ0as0.DataBindings.Add(New System.Windows.Forms.Binding("Checked", My.MySettings.Default, "HMapAsciiInOut_ExportH0as0", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.CHK_AsciiOut_WriteZ0as0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_AsciiOut_WriteZ0as0.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_AsciiOut_WriteZ0as0.Location = New System.Drawing.Point(-1, 266)
        Me.CHK_AsciiOut_WriteZ0as0.Name = "CHK_AsciiOut_WriteZ0as0"
        Me.CHK_AsciiOut_WriteZ0as0.Size = New System.Drawing.Size(216, 18)
        Me.CHK_AsciiOut_WriteZ0as0.TabIndex = 50
        Me.CHK_AsciiOut_WriteZ0as0.Text = "0-Höhen als 0.00 ausgeben"
        Me.TTMain.SetToolTip(Me.CHK_AsciiOut_WriteZ0as0, "Höhenwerte 0.00 werden als '0.00' in der Datei ausgegeben." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Wenn nicht aktiviert," & _
                        " werden Höhenwerte leer gelassen.")
        Me.CHK_AsciiOut_WriteZ0as0.UseVisualStyleBackColor = True
        '
        'TTMain
        '
        Me.TTMain.ToolTipTitle = "HMap-QuickInfo"
        '
        'FDLG_AsciiFile_Select
        '
        Me.FDLG_AsciiFile_Select.CheckFileExists = False
        Me.FDLG_AsciiFile_Select.DefaultExt = "asc"
        Me.FDLG_AsciiFile_Select.FileName = "OpenFileDialog1"
        Me.FDLG_AsciiFile_Select.Filter = "ASC-Dateien|*.asc|TXT-Dateien|*.txt|Alle Dateien|*.*"
        Me.FDLG_AsciiFile_Select.SupportMultiDottedExtensions = True
        Me.FDLG_AsciiFile_Select.Title = "HMap - Datei auswählen"
        '
        'UC_HMapAsciiInOut
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.PAN_Main)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UC_HMapAsciiInOut"
        Me.Size = New System.Drawing.Size(459, 671)
        Me.PAN_Main.ResumeLayout(False)
        Me.PAN_AsciiInOut_Format.ResumeLayout(False)
        Me.PAN_AsciiInOut_Format.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.PAN_AsciiInOut_File.ResumeLayout(False)
        Me.PAN_AsciiInOut_File.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.PAN_AsciiImport_UseBlockNameFromList.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
