' Declares test entry points for indicators, systems and stops, each taking a ProgID string and
' returning a Boolean, plus a write-only slot for an IOTProcessStatus object.
Imports System.Runtime.InteropServices
<Guid("9C323892-EC85-4066-B6D0-0AAFB8AC1974")> _
Public Interface INSSDKTesting

    Function TestIndicator(ByVal sProgID As String) As Boolean
    Function TestSystem(ByVal sProgID As String) As Boolean
    Function TestStop(ByVal sProgID As String) As Boolean

    WriteOnly Property StatusObject() As IOTProcessStatus

End Interface
