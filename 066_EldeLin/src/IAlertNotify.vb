' Callback contract: a named listener receives a fired IAlert through AlertFired.
Imports System.Runtime.InteropServices

<GuidAttribute("94505C42-58F5-46D4-B602-C8E69CF9DC7E")> _
Public Interface IAlertNotify

  ReadOnly Property Name() As String
  Sub AlertFired(ByVal oAlert As IAlert)

End Interface
