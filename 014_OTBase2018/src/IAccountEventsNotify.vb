' Callback contract a subscriber implements to hear of account additions, removals, updates,
' changes, default switches and equity-curve refreshes; Name identifies the subscriber.
Imports System.Runtime.InteropServices

<Guid("EFECC646-DE9E-46D6-9541-63F68A2F3BF7")>
Public Interface IAccountEventsNotify
    ReadOnly Property Name() As String
    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(oAccount As IAccount)
    Sub AccountDefaultChanged(oAccount As IAccount)
    Sub EquityCurveUpdated(oAccount As IAccount)
End Interface
