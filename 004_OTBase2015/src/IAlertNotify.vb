' Callback sink told when an alert fires; Name labels it.
Imports System.Runtime.InteropServices

<Guid("512F30E1-57CD-4371-BD86-64141142863D")> _
Public Interface IAlertNotify
    ReadOnly Property Name() As String
    Sub AlertFired(ByVal oAlert As IAlert)
End Interface
