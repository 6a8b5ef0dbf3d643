' Declares callbacks for order notification events (submitted, acknowledged, removed, history
' added or deleted), each taking the affected IOrder, plus a read-only Name for the receiver.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("219525EB-289D-422C-8C86-01B40621FE3C")>
Public Interface IOrderNotificationEventsNotify
    ''' <summary>
    ''' These handlers receive IOrder, not IOrderNotification.
    ''' </summary>
    Sub OrderNotificationSubmitted(oOrder As IOrder)
    Sub OrderNotificationAcknowledged(oOrder As IOrder)
    Sub OrderNotificationRemoved(oOrder As IOrder)
    Sub OrderNotificationHistoryAdded(oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(oOrder As IOrder)

    ReadOnly Property Name As String
End Interface
