' Declares a customer-number authorization check, left out of builds that define SYSDLL.
Imports System.Runtime.InteropServices

#If Not SYSDLL Then
<Guid("515BE2C0-78E3-4A5D-BAE6-EE9F5956ABBA")>
Public Interface ISDKAuthorize
    Function Authorized(ByVal nCustNum As Integer) As Boolean
End Interface
#End If
