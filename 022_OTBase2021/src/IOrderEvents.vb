' Declares two callback interfaces for order listeners: one for order notifications and their
' history, and one for the order lifecycle from submission through execution, replacement, removal
' and errors. Each exposes a read-only Name that tells one listener apart from another.
Imports System.Runtime.InteropServices
<Guid("da61bf17-5226-4fb0-8d96-f497b989eea2")> _
Public Interface IOrderNotificationEventsNotify
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)
    ReadOnly Property Name() As String
End Interface

<Guid("ba917022-9188-4636-9907-7065885d8e0b")> _
Public Interface IOrderEventsNotify
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' The only callback with a second argument, which carries the error text alongside the order.
    ''' </summary>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)
    ReadOnly Property Name() As String
End Interface
