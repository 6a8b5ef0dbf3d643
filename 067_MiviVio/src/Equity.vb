Partial Public Class Equity
End Class
