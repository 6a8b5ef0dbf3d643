' Declares a single callback that receives an Integer ID.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("2BDC3EF3-0467-4092-B792-CB26696376CB")> _
Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Integer)
End Interface
