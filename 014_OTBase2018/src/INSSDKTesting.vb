' Declares Boolean test functions for an indicator, a stop or a system named by a ProgID, plus a
' write-only status object setter.
Imports System.Runtime.InteropServices

<Guid("DCEFC085-3574-4E04-A6D4-ADD20D070C22")> _
Public Interface INSSDKTesting

    Function TestIndicator(ByVal sProgID As String) As Boolean
    Function TestStop(ByVal sProgID As String) As Boolean
    Function TestSystem(ByVal sProgID As String) As Boolean

    WriteOnly Property StatusObject() As IOTProcessStatus
End Interface
