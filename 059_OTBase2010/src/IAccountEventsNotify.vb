' Sink registered through IBrokerClient.AdviseAccountEvents; each of its five calls passes the
' affected IAccount, and Name identifies the sink.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D622996F-0BB0-43F0-8573-BF0C64C6801D")> _
Public Interface IAccountEventsNotify

    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
    ReadOnly Property Name() As String
End Interface
