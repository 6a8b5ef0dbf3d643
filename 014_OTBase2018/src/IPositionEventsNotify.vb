' Declares a listener for position changes. Each callback receives the affected IPosition, with
' separate add, remove and update calls for live positions and for history, plus a dedicated
' profit-and-loss update.
Imports System.Runtime.InteropServices

<Guid("1ED8528D-A866-48C0-9221-9C2964B9C4C5")> Public Interface IPositionEventsNotify
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
    Sub PositionUpdatedPL(ByVal oPosition As IPosition)

    ''' <summary>
    ''' The history callbacks mirror the live ones, but they have no profit-and-loss variant.
    ''' </summary>
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    ReadOnly Property Name() As String
End Interface
