<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UC_ValisMain
    Inherits System.Windows.Forms.UserControl

End Class
