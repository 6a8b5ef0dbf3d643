' Carries the status, shutdown and test-run members IVTMDIMain also declares, with the same
' signatures, so a single object can serve both contracts.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("DAD76079-9967-4DF1-8071-95AECD50D421")> Public Interface IVTWalkForward
  Sub VTStatus(ByRef bInitialized As Boolean, ByRef bExiting As Boolean)

  Sub CloseVT(ByVal nMethod As enumShutdownMethod)
  Function RunSmokeTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single) As Boolean
  Function RunFullTest(ByRef sDiagnosticMsg As String, ByRef fTotalRunTime As Single, ByRef sCulpritsEmails As String) As Boolean

End Interface
