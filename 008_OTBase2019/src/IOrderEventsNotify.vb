Imports System.Runtime.InteropServices

''' <summary>
''' Listener for order lifecycle callbacks. Each method receives the IOrder concerned, and only
''' OrderSubmissionError also gets an error text. Because this is a published COM interface, adding,
''' removing or reordering members changes its layout for clients built against this Guid.
''' </summary>
<Guid("A7EF8566-7FD9-4D2A-8D0D-C9926107E2BB")> _
Public Interface IOrderEventsNotify
    ''' <summary>
    ''' Order submitted event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderSubmitted(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order acknowledged event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderAcknowledged(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order executed event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderExecuted(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order executing event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderExecuting(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order replace placed event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order replace rejected event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order removed event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderRemoved(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order submission error event
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <param name="sError"></param>
    ''' <remarks></remarks>
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)

    ''' <summary>
    ''' Order history added
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order history deleted
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Read-only, so the listener's name is fixed by the implementation rather than assigned by
    ''' whoever registers it.
    ''' </summary>
    ReadOnly Property Name() As String

End Interface
