' Declares a listener's callbacks, one per order lifecycle change, each passed the affected
' IOrder; only OrderSubmissionError also gets an error string, and Name is read-only.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3F0C3AAA-CD90-4697-8C25-AC6324A6A296")>
Public Interface IOrderEventsNotify

    Sub OrderSubmitted(oOrder As IOrder)
    Sub OrderAcknowledged(oOrder As IOrder)
    Sub OrderExecuted(oOrder As IOrder)
    Sub OrderExecuting(oOrder As IOrder)
    Sub OrderReplacePlaced(oOrder As IOrder)
    Sub OrderReplaceRejected(oOrder As IOrder)
    Sub OrderRemoved(oOrder As IOrder)
    Sub OrderSubmissionError(oOrder As IOrder, sError As String)
    Sub OrderHistoryAdded(oOrder As IOrder)
    Sub OrderHistoryRemoved(oOrder As IOrder)

    ReadOnly Property Name As String

End Interface
