''' <summary>
''' Tests a component named by ProgID as an indicator, stop or system, each returning a Boolean;
''' StatusObject is write-only.
''' </summary>
<System.Runtime.InteropServices.Guid("6F1B9B5C-E509-4BEB-916A-1AA454139C61")> Public Interface INSSDKTesting
    Function TestIndicator(ByVal sProgID As String) As Boolean
    Function TestStop(ByVal sProgID As String) As Boolean
    Function TestSystem(ByVal sProgID As String) As Boolean
    WriteOnly Property StatusObject() As IOTProcessStatus
End Interface
