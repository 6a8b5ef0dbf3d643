' Callback sink for account lifecycle changes; each event carries the affected IAccount, and Name
' labels the sink.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("0DB14A25-DBF2-437D-B648-A934E1E52EED")> Public Interface IAccountEventsNotify
    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
    ReadOnly Property Name() As String
End Interface
