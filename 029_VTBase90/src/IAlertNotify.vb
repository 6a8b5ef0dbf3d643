' Listener contract, identified by Name, that receives each fired alert as an IAlert.
Imports System.Runtime.InteropServices

<Guid("8CF7B667-90E3-4CDA-8372-E41AC01B528D")> Public Interface IAlertNotify

    ReadOnly Property Name() As String

    Sub AlertFired(ByVal oAlert As IAlert)

End Interface
