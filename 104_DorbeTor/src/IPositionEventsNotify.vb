' Declares the callbacks a listener implements to hear of positions being added, removed or
' updated, of profit-and-loss-only updates, and of positions entering, leaving or changing in
' history; Name identifies the listener.
Imports System
Imports System.Runtime.InteropServices

<Guid("50471624-8AA2-41B4-A866-4A3EDDB9FD47")>
Public Interface IPositionEventsNotify

#Region " Methods "
    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)

    Sub PositionUpdated(ByVal oPosition As IPosition)
    Sub PositionUpdatedPL(ByVal oPosition As IPosition)

    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)
#End Region

#Region " Properties "
    ReadOnly Property Name() As String
#End Region

End Interface
