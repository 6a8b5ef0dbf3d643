' Named sink that receives fired alerts through AlertFired.
Option Explicit On


<System.Runtime.InteropServices.Guid("DB63659C-C965-4BD8-87EB-C327406886A7")> Public Interface IAlertNotify

    ReadOnly Property Name() As String

    Sub AlertFired(ByVal oAlert As IAlert)

End Interface
