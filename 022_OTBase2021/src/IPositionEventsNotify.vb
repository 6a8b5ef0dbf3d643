' Declares callbacks a listener receives when a position is added, removed, updated or has its
' profit and loss updated, plus the same add, remove and update changes for history; Name
' identifies the listener.
Imports System.Runtime.InteropServices
<Guid("63D585FA-DFC0-4F81-A867-1C7D4EE9D91F")> _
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
