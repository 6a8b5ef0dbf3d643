' Callback contract for position listeners, with added, removed and updated events for live
' positions and a matching trio for position history, each passing the affected IPosition; Name is
' a read-only label on the implementer.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("75322A66-EC50-402B-8C9D-37F9147661EA")> _
Public Interface IPositionEventsNotify

#Region "Position Events"
    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
#End Region

#Region "Position History Events"
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)
#End Region

    ReadOnly Property Name() As String
End Interface
