<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_GmlToDXF
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_GmlToDXF))
        Me.TXT_SourceFilesFolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CMD_SourceFilesFolder_Select = New System.Windows.Forms.Button()
        Me.CMD_DestDxfFilename_Select = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_DestDxfFilename = New System.Windows.Forms.TextBox()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.CMD_Execute = New System.Windows.Forms.Button()
        Me.PROG_EraseExistingTriangles = New System.Windows.Forms.ProgressBar()
        Me.PROG_ImportNewTriangles = New System.Windows.Forms.ProgressBar()
        Me.L_CurrentFileName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TXT_SourceFilesFolder
        '
        Me.TXT_SourceFilesFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_SourceFilesFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_SourceFilesFolder.Location = New System.Drawing.Point(125, 6)
        Me.TXT_SourceFilesFolder.Name = "TXT_SourceFilesFolder"
        Me.TXT_SourceFilesFolder.Size = New System.Drawing.Size(435, 20)
        Me.TXT_SourceFilesFolder.TabIndex = 0
        Me.TTMain.SetToolTip(Me.TXT_SourceFilesFolder, "Verzeichnis der zu importierenden GML-Dateien")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "GML - Quellverzeichnis:"
        '
        'CMD_SourceFilesFolder_Select
        '
        Me.CMD_SourceFilesFolder_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_SourceFilesFolder_Select.Image = My.Resources.Resources.DirSelect_16x16
        Me.CMD_SourceFilesFolder_Select.Location = New System.Drawing.Point(561, 5)
        Me.CMD_SourceFilesFolder_Select.Name = "CMD_SourceFilesFolder_Select"
        Me.CMD_SourceFilesFolder_Select.Size = New System.Drawing.Size(25, 22)
        Me.CMD_SourceFilesFolder_Select.TabIndex = 2
        Me.TTMain.SetToolTip(Me.CMD_SourceFilesFolder_Select, "Verzeichnis der zu importierenden GML-Dateien auswählen")
        Me.CMD_SourceFilesFolder_Select.UseVisualStyleBackColor = True
        '
        'CMD_DestDxfFilename_Select
        '
        Me.CMD_DestDxfFilename_Select.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_DestDxfFilename_Select.Image = My.Resources.Resources.DirSelect_16x16
        Me.CMD_DestDxfFilename_Select.Location = New System.Drawing.Point(561, 27)
        Me.CMD_DestDxfFilename_Select.Name = "CMD_DestDxfFilename_Select"
        Me.CMD_DestDxfFilename_Select.Size = New System.Drawing.Size(25, 22)
        Me.CMD_DestDxfFilename_Select.TabIndex = 5
        Me.CMD_DestDxfFilename_Select.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(0, 31)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "DXF - Zieldateiname:"
        '
        'TXT_DestDxfFilename
        '
        Me.TXT_DestDxfFilename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_DestDxfFilename.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DestDxfFilename.Location = New System.Drawing.Point(125, 28)
        Me.TXT_DestDxfFilename.Name = "TXT_DestDxfFilename"
        Me.TXT_DestDxfFilename.Size = New System.Drawing.Size(435, 20)
        Me.TXT_DestDxfFilename.TabIndex = 3
        Me.TTMain.SetToolTip(Me.TXT_DestDxfFilename, resources.GetString("TXT_DestDxfFilename.ToolTip"))
        '
        'CMD_Execute
        '
        Me.CMD_Execute.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_Execute.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CMD_Execute.Location = New System.Drawing.Point(425, 54)
        Me.CMD_Execute.Name = "CMD_Execute"
        Me.CMD_Execute.Size = New System.Drawing.Size(161, 20)
        Me.CMD_Execute.TabIndex = 6
        Me.CMD_Execute.Text = "S T A R T"
        Me.CMD_Execute.UseVisualStyleBackColor = True
        '
        'PROG_EraseExistingTriangles
        '
        Me.PROG_EraseExistingTriangles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PROG_EraseExistingTriangles.Location = New System.Drawing.Point(3, 85)
        Me.PROG_EraseExistingTriangles.Name = "PROG_EraseExistingTriangles"
        Me.PROG_EraseExistingTriangles.Size = New System.Drawing.Size(583, 15)
        Me.PROG_EraseExistingTriangles.TabIndex = 7
        '
        'PROG_ImportNewTriangles
        '
        Me.PROG_ImportNewTriangles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PROG_ImportNewTriangles.Location = New System.Drawing.Point(3, 121)
        Me.PROG_ImportNewTriangles.Name = "PROG_ImportNewTriangles"
        Me.PROG_ImportNewTriangles.Size = New System.Drawing.Size(583, 15)
        Me.PROG_ImportNewTriangles.TabIndex = 8
        '
        'L_CurrentFileName
        '
        Me.L_CurrentFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.L_CurrentFileName.Location = New System.Drawing.Point(3, 107)
        Me.L_CurrentFileName.Name = "L_CurrentFileName"
        Me.L_CurrentFileName.Size = New System.Drawing.Size(583, 14)
        Me.L_CurrentFileName.TabIndex = 9
        Me.L_CurrentFileName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'F_GmlToDXF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(588, 138)
        Me.Controls.Add(Me.PROG_ImportNewTriangles)
        Me.Controls.Add(Me.PROG_EraseExistingTriangles)
        Me.Controls.Add(Me.CMD_Execute)
        Me.Controls.Add(Me.CMD_DestDxfFilename_Select)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TXT_DestDxfFilename)
        Me.Controls.Add(Me.CMD_SourceFilesFolder_Select)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TXT_SourceFilesFolder)
        Me.Controls.Add(Me.L_CurrentFileName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimumSize = New System.Drawing.Size(400, 177)
        Me.Name = "F_GmlToDXF"
        Me.Text = "TORTERIO GeomToTriangles FromGML"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_SourceFilesFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CMD_SourceFilesFolder_Select As System.Windows.Forms.Button
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents CMD_DestDxfFilename_Select As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_DestDxfFilename As System.Windows.Forms.TextBox
    Friend WithEvents CMD_Execute As System.Windows.Forms.Button
    Friend WithEvents PROG_EraseExistingTriangles As System.Windows.Forms.ProgressBar
    Friend WithEvents PROG_ImportNewTriangles As System.Windows.Forms.ProgressBar
    Friend WithEvents L_CurrentFileName As System.Windows.Forms.Label
End Class
