''' <summary>
''' Lets a caller query status, close the program and run smoke or full tests; results come back
''' through ByRef arguments and the returned Boolean.
''' </summary>
<Guid("C2748F08-D4EA-47C4-8E1A-FDBCE192F0D1")> _
Public Interface IVTWalkForward
    Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)
    Sub CloseVT(ByVal nMethod As enumShutdownMethod)
    Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
    Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean
End Interface
