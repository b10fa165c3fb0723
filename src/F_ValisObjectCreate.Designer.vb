<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_ValisObjectCreate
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
        Me.UC_ValisObjectCreate1 = New TORTERIO.HMap.UC_ValisObjectCreate()
        Me.SuspendLayout()
        '
        'UC_ValisObjectCreate1
        '
        Me.UC_ValisObjectCreate1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UC_ValisObjectCreate1.GisType = Nothing
        Me.UC_ValisObjectCreate1.Location = New System.Drawing.Point(0, 0)
        Me.UC_ValisObjectCreate1.Name = "UC_ValisObjectCreate1"
        Me.UC_ValisObjectCreate1.Size = New System.Drawing.Size(434, 511)
        Me.UC_ValisObjectCreate1.TabIndex = 0
        '
        'F_ValisObjectCreate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(434, 511)
        Me.Controls.Add(Me.UC_ValisObjectCreate1)
        Me.MinimumSize = New System.Drawing.Size(450, 550)
        Me.Name = "F_ValisObjectCreate"
        Me.Text = "F_ValisObjectCreate"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UC_ValisObjectCreate1 As UC_ValisObjectCreate
End Class
