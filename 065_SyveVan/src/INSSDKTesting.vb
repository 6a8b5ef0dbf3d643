' Declares test entry points that each take a ProgID string for an indicator, a stop or a system
' and return a Boolean, plus a write-only status object.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

<Guid("C352D270-E75D-4A0E-A2A1-32F25981B900")>
Public Interface INSSDKTesting
    Function TestIndicator(ByVal sProgID As String) As Boolean
    Function TestStop(ByVal sProgID As String) As Boolean
    Function TestSystem(ByVal sProgID As String) As Boolean
    WriteOnly Property StatusObject() As IOTProcessStatus
End Interface
