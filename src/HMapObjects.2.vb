Partial Public Class HMapObjects



End Class
