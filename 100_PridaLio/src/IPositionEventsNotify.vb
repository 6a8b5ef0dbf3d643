Imports System.Runtime.InteropServices
Imports System.ComponentModel

''' <summary>
''' Callback interface for open and historical position changes. Each method receives the affected
''' IPosition, not its manager, and Name identifies the listening module.
''' </summary>
<Guid("C4232F51-5DA3-4B63-AFD3-63293C5166FC")> _
Public Interface IPositionEventsNotify

#Region "Raise Events"

    ' Raised when the position is added in the collection
    Sub PositionAdded(ByVal oPosition As IPosition)

    ' Raised when the position is removed from the collection
    Sub PositionRemoved(ByVal oPosition As IPosition)

    ' Raised when the position info changes
    Sub PositionUpdated(ByVal oPosition As IPosition)

    ' Raised when the position is added into the history collection
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)

    ' Raised when the position is removed from the history collection
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)

    ' Raised when the position history is updated
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

#End Region

    ' This property returns the module name
    ReadOnly Property Name() As String

End Interface
