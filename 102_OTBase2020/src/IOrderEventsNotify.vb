' Declares the callbacks a listener implements to hear about order lifecycle and history changes.
' Each callback receives the affected IOrder, OrderSubmissionError also gets an error string, and
' Name identifies the listener.
Imports System.Runtime.InteropServices

<Guid("1F0B7B36-DA25-44A3-81EF-644B75FA2B93")>
Public Interface IOrderEventsNotify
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
    ReadOnly Property Name() As String
End Interface
