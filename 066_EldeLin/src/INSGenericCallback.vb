' Declares a COM-visible callback that carries only an integer identifier.
Imports System.Runtime.InteropServices

<Guid("E920077A-AECA-4C4E-87B2-7DFF1DF6F52C")> _
Public Interface INSGenericCallback
    Sub MyCallback(ByVal nID As Integer)
End Interface
