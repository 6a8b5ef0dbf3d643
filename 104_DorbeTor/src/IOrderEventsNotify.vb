' Declares the callbacks a listener implements to hear of an order's submission, acknowledgment,
' execution, replacement and removal, and of orders entering or leaving history;
' OrderSubmissionError also receives the error text, and Name identifies the listener.
Imports System
Imports System.Runtime.InteropServices

<Guid("C761675C-11EC-4FE0-AD0A-0AE853AD646E")>
Public Interface IOrderEventsNotify
#Region " Methods "
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)
#End Region

#Region " Properties "
    ReadOnly Property Name() As String
#End Region
End Interface
