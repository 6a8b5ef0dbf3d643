' Declares one check: Authorized returns a Boolean for an Integer nCustNum.
Imports System.Runtime.InteropServices

<Guid("6FED653F-BA44-46EC-9B4C-6E744DB1DC65")>
Public Interface ISDKAuthorize
    Function Authorized(ByVal nCustNum As Integer) As Boolean
End Interface
