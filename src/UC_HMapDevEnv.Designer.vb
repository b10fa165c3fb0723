<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UC_HMapDevEnv
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UC_HMapDevEnv))
        Me.PAN_DistTop = New System.Windows.Forms.Panel()
        Me.PAN_AppInfo = New System.Windows.Forms.Panel()
        Me.TXT_DevEnvInfo = New System.Windows.Forms.TextBox()
        Me.TXT_DevEnv_AppVersion = New System.Windows.Forms.TextBox()
        Me.TXT_DevEnv_AppName = New System.Windows.Forms.TextBox()
        Me.PAN_AppInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'PAN_DistTop
        '
        Me.PAN_DistTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PAN_DistTop.Location = New System.Drawing.Point(0, 0)
        Me.PAN_DistTop.Margin = New System.Windows.Forms.Padding(0)
        Me.PAN_DistTop.Name = "PAN_DistTop"
        Me.PAN_DistTop.Size = New System.Drawing.Size(291, 5)
        Me.PAN_DistTop.TabIndex = 4
        '
        'PAN_AppInfo
        '
        Me.PAN_AppInfo.Controls.Add(Me.TXT_DevEnvInfo)
        Me.PAN_AppInfo.Controls.Add(Me.TXT_DevEnv_AppVersion)
        Me.PAN_AppInfo.Controls.Add(Me.TXT_DevEnv_AppName)
        Me.PAN_AppInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PAN_AppInfo.Location = New System.Drawing.Point(0, 5)
        Me.PAN_AppInfo.Name = "PAN_AppInfo"
        Me.PAN_AppInfo.Size = New System.Drawing.Size(291, 340)
        Me.PAN_AppInfo.TabIndex = 25
        '
        'TXT_DevEnvInfo
        '
        Me.TXT_DevEnvInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_DevEnvInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DevEnvInfo.Location = New System.Drawing.Point(4, 5)
        Me.TXT_DevEnvInfo.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_DevEnvInfo.Multiline = True
        Me.TXT_DevEnvInfo.Name = "TXT_DevEnvInfo"
        Me.TXT_DevEnvInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TXT_DevEnvInfo.Size = New System.Drawing.Size(282, 310)
        Me.TXT_DevEnvInfo.TabIndex = 21
        Me.TXT_DevEnvInfo.Text = resources.GetString("TXT_DevEnvInfo.Text")
        '
        'TXT_DevEnv_AppVersion
        '
        Me.TXT_DevEnv_AppVersion.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TXT_DevEnv_AppVersion.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DevEnv_AppVersion.Location = New System.Drawing.Point(141, 317)
        Me.TXT_DevEnv_AppVersion.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_DevEnv_AppVersion.Name = "TXT_DevEnv_AppVersion"
        Me.TXT_DevEnv_AppVersion.Size = New System.Drawing.Size(145, 21)
        Me.TXT_DevEnv_AppVersion.TabIndex = 23
        '
        'TXT_DevEnv_AppName
        '
        Me.TXT_DevEnv_AppName.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.TXT_DevEnv_AppName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TXT_DevEnv_AppName.Location = New System.Drawing.Point(4, 317)
        Me.TXT_DevEnv_AppName.Margin = New System.Windows.Forms.Padding(1)
        Me.TXT_DevEnv_AppName.Name = "TXT_DevEnv_AppName"
        Me.TXT_DevEnv_AppName.Size = New System.Drawing.Size(136, 21)
        Me.TXT_DevEnv_AppName.TabIndex = 22
        '
        'UC_HMapDevEnv
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.PAN_AppInfo)
        Me.Controls.Add(Me.PAN_DistTop)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UC_HMapDevEnv"
        Me.Size = New System.Drawing.Size(291, 345)
        Me.PAN_AppInfo.ResumeLayout(False)
        Me.PAN_AppInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PAN_DistTop As System.Windows.Forms.Panel
    Friend WithEvents PAN_AppInfo As System.Windows.Forms.Panel
    Friend WithEvents TXT_DevEnvInfo As System.Windows.Forms.TextBox
    Friend WithEvents TXT_DevEnv_AppVersion As System.Windows.Forms.TextBox
    Friend WithEvents TXT_DevEnv_AppName As System.Windows.Forms.TextBox
End Class
