' Callbacks for order-notification events, a narrower counterpart of IOrderEventsNotify, with a
' read-only Name and a fixed COM Guid.
Imports System.Runtime.InteropServices

<Guid("8CEC9FA6-5499-492A-B4DD-E573168CB12F")> _
Public Interface IOrderNotificationEventsNotify

    ''' <summary>
    ''' These callbacks take an IOrder, not an IOrderNotification.
    ''' </summary>
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    ''' <summary>
    ''' This one is named Deleted, whereas the matching IOrderEventsNotify callback is
    ''' OrderHistoryRemoved.
    ''' </summary>
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)
    ReadOnly Property Name() As String

End Interface
