' Lets non-UI code reach the user interface: a login retry prompt, a message box with Integer
' button flags and result, logging, and an animation toggle.
Imports System.Runtime.InteropServices


<Guid("24F8DEC7-3B88-473D-AF6F-B2616D7D2A58")> _
Public Interface IOTUIDataServer
  Function RetryRTLogin(ByVal sMessage As String, ByVal sTitle As String, ByVal bModifySettings As Boolean) As Boolean
  Function ShowMsgBox(ByVal sPrompt As String, ByVal nButtons As Integer, ByVal sTitle As String) As Integer
  Sub Log(ByVal sMessage As String)
  Sub EnableAnimation(ByVal bEnabled As Boolean)
End Interface
