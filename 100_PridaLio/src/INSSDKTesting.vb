' Runs indicator, stop or system tests for a component named by its ProgID string; StatusObject
' can only be assigned.
Imports System.Runtime.InteropServices
<Guid("0F187FCE-4113-4B14-B01D-ABFF95FFD01A")> _
Public Interface INSSDKTesting

   'Indicator testing and stop testing
   Function TestIndicator(ByVal sProgID As String) As Boolean
   Function TestStop(ByVal sProgID As String) As Boolean
   Function TestSystem(ByVal sProgID As String) As Boolean

   WriteOnly Property StatusObject() As IOTProcessStatus
End Interface
