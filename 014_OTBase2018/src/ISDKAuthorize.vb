' Answers a yes-or-no authorization question for an Integer customer number.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("58098914-C499-4369-825C-EAF46B0D815C")> _
Public Interface ISDKAuthorize
    Function Authorized(ByVal nCustNum As Integer) As Boolean
End Interface
