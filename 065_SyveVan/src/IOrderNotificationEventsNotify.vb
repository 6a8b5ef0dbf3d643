' Callback contract for listeners of order notification changes, where each event passes the
' affected IOrder and Name is a read-only label on the implementer.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("B1C84441-AD74-4B51-94AD-DBFDD9FA26B0")> _
Public Interface IOrderNotificationEventsNotify

    ' New Notification events
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)

    ' Remove notification
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    ' Notification history added
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)

    ' Notification history deleted
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    ReadOnly Property Name() As String

End Interface
