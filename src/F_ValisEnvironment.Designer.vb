<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_ValisEnvironment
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(F_ValisEnvironment))
        Me.TXT_EnvFilePath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TREE_Environment = New System.Windows.Forms.TreeView()
        Me.TXT_LogTemp = New System.Windows.Forms.TextBox()
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.CMD_EnvFileSelect = New System.Windows.Forms.Button()
        Me.PG_EnvSettingDetails = New System.Windows.Forms.PropertyGrid()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CMD_PlotViewGeomDetails_SqlStatement = New System.Windows.Forms.Button()
        Me.TXT_TreeSearch = New System.Windows.Forms.TextBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.CMD_PLAFolderSelect = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TXT_PLAFolderPath = New System.Windows.Forms.TextBox()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TXT_EnvFilePath
        '
        Me.TXT_EnvFilePath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_EnvFilePath.Location = New System.Drawing.Point(74, 22)
        Me.TXT_EnvFilePath.Name = "TXT_EnvFilePath"
        Me.TXT_EnvFilePath.Size = New System.Drawing.Size(670, 20)
        Me.TXT_EnvFilePath.TabIndex = 0
        Me.TXT_EnvFilePath.Text = "<<<Bitte Pfad zu Env-Datei angeben>>>"
        Me.TTMain.SetToolTip(Me.TXT_EnvFilePath, "Vollständiger Pfad zu Environment-Datei")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(-1, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Environment:"
        '
        'TREE_Environment
        '
        Me.TREE_Environment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_Environment.Location = New System.Drawing.Point(0, 0)
        Me.TREE_Environment.Name = "TREE_Environment"
        Me.TREE_Environment.Size = New System.Drawing.Size(356, 453)
        Me.TREE_Environment.TabIndex = 2
        '
        'TXT_LogTemp
        '
        Me.TXT_LogTemp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TXT_LogTemp.Location = New System.Drawing.Point(0, 342)
        Me.TXT_LogTemp.Multiline = True
        Me.TXT_LogTemp.Name = "TXT_LogTemp"
        Me.TXT_LogTemp.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_LogTemp.Size = New System.Drawing.Size(412, 135)
        Me.TXT_LogTemp.TabIndex = 3
        '
        'CMD_EnvFileSelect
        '
        Me.CMD_EnvFileSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_EnvFileSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_EnvFileSelect.Image = CType(resources.GetObject("CMD_EnvFileSelect.Image"), System.Drawing.Image)
        Me.CMD_EnvFileSelect.Location = New System.Drawing.Point(745, 22)
        Me.CMD_EnvFileSelect.Name = "CMD_EnvFileSelect"
        Me.CMD_EnvFileSelect.Size = New System.Drawing.Size(26, 20)
        Me.CMD_EnvFileSelect.TabIndex = 4
        Me.TTMain.SetToolTip(Me.CMD_EnvFileSelect, "Environment-Datei auswählen")
        Me.CMD_EnvFileSelect.UseVisualStyleBackColor = True
        '
        'PG_EnvSettingDetails
        '
        Me.PG_EnvSettingDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PG_EnvSettingDetails.Location = New System.Drawing.Point(0, 0)
        Me.PG_EnvSettingDetails.Name = "PG_EnvSettingDetails"
        Me.PG_EnvSettingDetails.PropertySort = System.Windows.Forms.PropertySort.Categorized
        Me.PG_EnvSettingDetails.Size = New System.Drawing.Size(412, 339)
        Me.PG_EnvSettingDetails.TabIndex = 5
        Me.PG_EnvSettingDetails.ToolbarVisible = False
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(1, 43)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TREE_Environment)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Panel1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.PG_EnvSettingDetails)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Splitter1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TXT_LogTemp)
        Me.SplitContainer1.Size = New System.Drawing.Size(770, 477)
        Me.SplitContainer1.SplitterDistance = 356
        Me.SplitContainer1.SplitterWidth = 2
        Me.SplitContainer1.TabIndex = 6
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.CMD_PlotViewGeomDetails_SqlStatement)
        Me.Panel1.Controls.Add(Me.TXT_TreeSearch)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 453)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(356, 24)
        Me.Panel1.TabIndex = 4
        '
        'CMD_PlotViewGeomDetails_SqlStatement
        '
        Me.CMD_PlotViewGeomDetails_SqlStatement.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_PlotViewGeomDetails_SqlStatement.BackgroundImage = My.Resources.Resources.Search_16x16
        Me.CMD_PlotViewGeomDetails_SqlStatement.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CMD_PlotViewGeomDetails_SqlStatement.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_PlotViewGeomDetails_SqlStatement.Location = New System.Drawing.Point(328, 2)
        Me.CMD_PlotViewGeomDetails_SqlStatement.Name = "CMD_PlotViewGeomDetails_SqlStatement"
        Me.CMD_PlotViewGeomDetails_SqlStatement.Size = New System.Drawing.Size(28, 20)
        Me.CMD_PlotViewGeomDetails_SqlStatement.TabIndex = 32
        Me.CMD_PlotViewGeomDetails_SqlStatement.UseVisualStyleBackColor = True
        '
        'TXT_TreeSearch
        '
        Me.TXT_TreeSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_TreeSearch.Location = New System.Drawing.Point(0, 2)
        Me.TXT_TreeSearch.Name = "TXT_TreeSearch"
        Me.TXT_TreeSearch.Size = New System.Drawing.Size(327, 20)
        Me.TXT_TreeSearch.TabIndex = 3
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 339)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(412, 3)
        Me.Splitter1.TabIndex = 6
        Me.Splitter1.TabStop = False
        '
        'CMD_PLAFolderSelect
        '
        Me.CMD_PLAFolderSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_PLAFolderSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_PLAFolderSelect.Image = CType(resources.GetObject("CMD_PLAFolderSelect.Image"), System.Drawing.Image)
        Me.CMD_PLAFolderSelect.Location = New System.Drawing.Point(745, 1)
        Me.CMD_PLAFolderSelect.Name = "CMD_PLAFolderSelect"
        Me.CMD_PLAFolderSelect.Size = New System.Drawing.Size(26, 20)
        Me.CMD_PLAFolderSelect.TabIndex = 9
        Me.TTMain.SetToolTip(Me.CMD_PLAFolderSelect, "Environment-Datei auswählen")
        Me.CMD_PLAFolderSelect.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(-1, 4)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(54, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "PLA-Files:"
        '
        'TXT_PLAFolderPath
        '
        Me.TXT_PLAFolderPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_PLAFolderPath.Location = New System.Drawing.Point(74, 1)
        Me.TXT_PLAFolderPath.Name = "TXT_PLAFolderPath"
        Me.TXT_PLAFolderPath.Size = New System.Drawing.Size(670, 20)
        Me.TXT_PLAFolderPath.TabIndex = 7
        Me.TXT_PLAFolderPath.Text = "<<<Bitte Pfad zu Verzeichnis für PLA-Dateien angeben>>>"
        Me.TTMain.SetToolTip(Me.TXT_PLAFolderPath, "Vollständiger Pfad zu Verzeichnis mit PLA-Dateien.")
        '
        'F_ValisEnvironment
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(772, 521)
        Me.Controls.Add(Me.CMD_PLAFolderSelect)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TXT_PLAFolderPath)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.CMD_EnvFileSelect)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TXT_EnvFilePath)
        Me.Name = "F_ValisEnvironment"
        Me.Text = "F_ValisEnvironment"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TXT_EnvFilePath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TREE_Environment As System.Windows.Forms.TreeView
    Friend WithEvents TXT_LogTemp As System.Windows.Forms.TextBox
    Friend WithEvents CMD_EnvFileSelect As System.Windows.Forms.Button
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents PG_EnvSettingDetails As System.Windows.Forms.PropertyGrid
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TXT_TreeSearch As System.Windows.Forms.TextBox
    Friend WithEvents CMD_PlotViewGeomDetails_SqlStatement As System.Windows.Forms.Button
    Friend WithEvents CMD_PLAFolderSelect As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TXT_PLAFolderPath As System.Windows.Forms.TextBox
End Class
