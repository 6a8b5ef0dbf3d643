' Contract for a single callback that receives an Integer ID.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7F36CBFC-8136-4CC1-AA40-55815A747DCA")> _
Public Interface INSGenericCallback

    Sub MyCallback(ByVal nID As Integer)

End Interface
