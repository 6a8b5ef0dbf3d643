' Declares a named callback sink that is handed the affected IAccount whenever an account is
' added, removed, updated, changed or made the default.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("0BFEFDD2-DA41-47A2-9A3D-AB0B8551A6F4")> Public Interface IAccountEventsNotify

    ' Methods
    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    'TR1-5562
    Sub AccountUpdated(ByVal oAccount As IAccount)  'Fixed price updates not showing in account values
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
    ReadOnly Property Name() As String

End Interface
