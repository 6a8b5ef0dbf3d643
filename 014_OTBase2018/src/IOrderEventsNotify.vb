' Declares a listener for order lifecycle changes. Each method receives the affected IOrder;
' OrderSubmissionError also receives error text. The history pair reports orders entering or
' leaving history, and Name identifies the listener.
Imports System.Runtime.InteropServices

<Guid("6521626D-859D-43C2-8C23-E34B5993FC49")> Public Interface IOrderEventsNotify
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' This is the only callback that carries a reason, and sError is free text rather than a code.
    ''' </summary>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    ReadOnly Property Name() As String
End Interface
