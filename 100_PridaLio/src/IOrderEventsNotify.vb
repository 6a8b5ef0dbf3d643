' Listener contract, under a fixed COM Guid, with one callback per order event, each receiving the
' IOrder; Name identifies the listener.
Imports System

<System.Runtime.InteropServices.Guid("84B525BE-C86C-4FE2-94AC-C6E545F4E183")> _
Public Interface IOrderEventsNotify

    Sub OrderSubmitted(ByVal oOrder As IOrder)

    Sub OrderAcknowledged(ByVal oOrder As IOrder)

    Sub OrderExecuted(ByVal oOrder As IOrder)

    Sub OrderExecuting(ByVal oOrder As IOrder)

    Sub OrderReplacePlaced(ByVal oOrder As IOrder)

    Sub OrderReplaceRejected(ByVal oOrder As IOrder)

    Sub OrderRemoved(ByVal oOrder As IOrder)

    ''' <summary>
    ''' The only callback that also receives an error message string.
    ''' </summary>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)

    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ' Used as listener identifier.
    ReadOnly Property Name() As String

End Interface
