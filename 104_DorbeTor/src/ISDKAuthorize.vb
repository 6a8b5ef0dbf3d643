' Answers whether a given customer number is authorized.
Imports System.Runtime.InteropServices

<Guid("DB957BA7-B7F6-4876-87ED-88A535D01E6D")> _
Public Interface ISDKAuthorize
    Function Authorized(ByVal nCustNum As Integer) As Boolean
End Interface
