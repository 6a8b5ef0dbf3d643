' Declares a COM-visible yes-or-no authorization check for a customer number.
Imports System.Runtime.InteropServices

<Guid("A9DFD1F5-2990-4FCF-8BB5-50BF07029B3A")> Public Interface ISDKAuthorize
	Function Authorized(ByVal nCustNum As Integer) As Boolean
End Interface
