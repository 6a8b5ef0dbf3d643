' Declares a listener's callbacks for positions being added, removed or updated, mirrored by three
' history callbacks; each gets the affected IPosition.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("E284B79A-709B-4EF1-8268-35347577D21A")>
Public Interface IPositionEventsNotify
    Sub PositionAdded(oPosition As IPosition)
    Sub PositionRemoved(oPosition As IPosition)
    Sub PositionUpdated(oPosition As IPosition)
    Sub PositionHistoryAdded(oPosition As IPosition)
    Sub PositionHistoryRemoved(oPosition As IPosition)
    Sub PositionHistoryUpdated(oPosition As IPosition)

    ReadOnly Property Name As String

End Interface
