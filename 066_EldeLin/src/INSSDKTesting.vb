'****************************************************************************************************
'*  INSSDKTesting - used for automated testing of Analysis, Indicators, Tracks, and Patterns
'****************************************************************************************************
<Runtime.InteropServices.Guid("230A38DF-C555-43DA-A2EF-250DB232C636")> Public Interface INSSDKTesting

  Function TestIndicator(ByVal sProgID As String) As Boolean
  Function TestStop(ByVal sProgID As String) As Boolean
  Function TestSystem(ByVal sProgID As String) As Boolean
  ''' <summary>
  ''' The property is write-only, so implementers receive the status object but callers cannot read
  ''' it back through this interface.
  ''' </summary>
  WriteOnly Property StatusObject() As IOTProcessStatus

End Interface
