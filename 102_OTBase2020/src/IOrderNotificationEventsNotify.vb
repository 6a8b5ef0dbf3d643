' Declares the callbacks a listener implements for order notification submission, acknowledgement,
' removal and history changes, each receiving an IOrder, plus a Name property.
Imports System.Runtime.InteropServices

<Guid("3B92DC9D-0D30-432C-A478-3AF9077FB84B")>
Public Interface IOrderNotificationEventsNotify
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)
    ReadOnly Property Name() As String
End Interface
