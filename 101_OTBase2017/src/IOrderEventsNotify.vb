' Defines the callbacks that an order-event listener implements: one method per order lifecycle
' event, plus a read-only Name. The fixed Guid keeps the interface's COM identity stable across
' builds.
Imports System.Runtime.InteropServices

''' <summary>
''' Every callback receives the order concerned; only OrderSubmissionError also carries error text.
''' </summary>
<Guid("2673982F-E9E1-488F-A796-3B7BEA3E848E")> _
Public Interface IOrderEventsNotify

    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    ''' <summary>
    ''' If this interface is exposed to COM, its members take slots in declaration order, so
    ''' inserting or reordering them breaks existing callers.
    ''' </summary>
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)
    ReadOnly Property Name() As String

End Interface
