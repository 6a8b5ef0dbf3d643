' Listener contract: AlertFired receives the triggered IAlert, and Name identifies the listener.
Imports System.Runtime.InteropServices
<Guid("014A42E7-D78B-4668-9A41-94CA16B619CA")> _
Public Interface IAlertNotify
    ReadOnly Property Name() As String
    Sub AlertFired(ByVal oAlert As IAlert)
End Interface
