Option Strict On
Option Explicit On
Imports OSUtility

Partial Public Class CSecurity

End Class
