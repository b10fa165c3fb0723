Partial Class UC_HMapMainUI
    Inherits System.Windows.Forms.UserControl
End Class
