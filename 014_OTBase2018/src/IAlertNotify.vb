' Callback a subscriber implements to be told when an alert fires.
Imports System.Runtime.InteropServices

<Guid("74B163E3-CCC4-4C7A-8020-B96EA49FF917")>
Public Interface IAlertNotify
    ReadOnly Property Name() As String
    Sub AlertFired(ByVal oAlert As IAlert)
End Interface
