'-------------------------------------------------------------------------------------------------
' NOTE:
'    Link between PNL and broker.dll. To allow broker.dll to send pnl order notification
'    without PNL needing to create a dependency on broker and vice versa.
<System.Runtime.InteropServices.Guid("6B1B2893-2A33-4A4C-A33A-7B48A0346D44")> _
Public Interface IOrderNotificationEventsNotify
   'This is used to send order notification events to PnL and other brokerage clients

   'Sent when order notification is submitted
   Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)

   ' Sent when order notification is acknowledged
   Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)

   ' Sent when order notification is removed
   Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

   ' Sent to add an order notification's history to the pnl.
   Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)

   ' Sent to remove an order notificationa's history from the pnl.
   Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

   'Return the name of this notify interface
   ReadOnly Property Name() As String

End Interface
