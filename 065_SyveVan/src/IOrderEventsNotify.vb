Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. Every listener must implement every member, including the
''' history notifications.
''' </summary>
<Guid("8B3096A2-B111-4387-9A85-4B72B48E8502")>
Public Interface IOrderEventsNotify

    'When an Order has been placed in the Soft/Active orders list OR the Trading entity list
    Sub OrderSubmitted(ByVal oOrder As IOrder)

    'When an Order has been acknowledged by the Trading Server
    Sub OrderAcknowledged(ByVal oOrder As IOrder)

    'When an Order has been executed
    Sub OrderExecuted(ByVal oOrder As IOrder)

    'When an Order has been executed partially
    Sub OrderExecuting(ByVal oOrder As IOrder)

    'When a replacement for an Order has been placed
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)

    'When a replacement for an Order has been rejected
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)

    'When an Order has been removed from the trading list
    Sub OrderRemoved(ByVal oOrder As IOrder)

    'When the dll cannot submit the Order correctly
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    ''' <summary>
    ''' These history notifications are separate from the live-order events above.
    ''' </summary>
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface
