Option Strict Off
Option Explicit On
' The types of OTUtility.vb that EldeLin does not hold. The rest of OTUtility.vb is EldeLin's copy and stays out of this build.

'*****************************************************************************
'Interface IOTUIDataServer
'*****************************************************************************
<System.Runtime.InteropServices.Guid("92F01922-28BE-41BA-8F37-DF07B076E009")> _
Public Interface IOTUIDataServer

  Function RetryRTLogin(ByVal sMessage As String, ByVal sTitle As String, ByVal bModifySettings As Boolean) As Boolean

  'ShowMsgBox is utility method called but the OTData Object to line MsgBox in an OmniTrader Window.
  Function ShowMsgBox(ByVal sPrompt As String, ByVal nButtons As Integer, ByVal sTitle As String) As Integer

  'Logging methods
  Sub Log(ByVal sMessage As String)

  'Turn on/off animation....
  Sub EnableAnimation(ByVal bEnabled As Boolean)

End Interface
