'-------------------------------------------------------------------------------------------------
' NOTE:
'    Link between PNL and broker.dll. To allow broker.dll to send pnl order notification
'    without PNL needing to create a dependency on broker and vice versa.
<System.Runtime.InteropServices.Guid("6AD34231-AF4B-4297-B715-F1B8E82F4CEB")> _
Public Interface IOrderEventsNotify
    'This is used to send order events to PnL and other brokerage clients

    'Sent when order is submitted
    Sub OrderSubmitted(ByVal oOrder As IOrder)

    'Sent when order is acknowledged
    Sub OrderAcknowledged(ByVal oOrder As IOrder)

   'Sent when order is executed
   Sub OrderExecuted(ByVal oOrder As IOrder)

   'Sent when order is executing
   Sub OrderExecuting(ByVal oOrder As IOrder)

   'Sent when order replace place.
   Sub OrderReplacePlaced(ByVal oOrder As IOrder)

   'Sent when order replace reject.
   Sub OrderReplaceRejected(ByVal oOrder As IOrder)

   'Sent when order is removed, rejected or otherwise not being placed
   Sub OrderRemoved(ByVal oOrder As IOrder)

   'Sent if there is a problem in acknowledged or rejecting an order
   Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

   ' Send this message to add the history to the pnl.
   Sub OrderHistoryAdded(ByVal oOrder As IOrder)

   ' Send this message to remove the history from the pnl.
   Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    'Return the name of this notify interface
    ReadOnly Property Name() As String

End Interface
