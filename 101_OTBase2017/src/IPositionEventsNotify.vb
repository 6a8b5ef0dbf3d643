' Callback interface for position changes. It has separate notifications for open positions and
' for position history, plus a profit-and-loss update, and each passes the affected IPosition.
' Name is read-only.
Imports System.Runtime.InteropServices

<Guid("CE14150F-72D9-457A-9846-92CD7ED39706")> _
Public Interface IPositionEventsNotify

    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
    Sub PositionUpdatedPL(ByVal oPosition As IPosition)
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)
    ReadOnly Property Name() As String

End Interface
