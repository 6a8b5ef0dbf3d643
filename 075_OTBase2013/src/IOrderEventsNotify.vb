Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrderEventsNotify"]/*' />
<Guid("3D51A5E5-C19C-4DEB-A5D1-7D9BFA34AE73")> _
Public Interface IOrderEventsNotify
    ''' <summary>
    ''' Every handler receives the IOrder itself. A listener reads the current state, such as
    ''' OrderEvent or QuantityFilled, from that order. OrderSubmissionError also passes text because
    ''' the order carries no submission-error state.
    ''' </summary>
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    ' live
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    ' fill
    Sub OrderExecuted(ByVal oOrder As IOrder)
    ' executing, ie after a sucessful partial fill
    Sub OrderExecuting(ByVal oOrder As IOrder)
    ' replace order
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    ' cancel or reject
    Sub OrderRemoved(ByVal oOrder As IOrder)
    ' Submission error, the message should say what happened. The order itself doesnt have a state flag that says "submission error"
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)
    ' History
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' This is the only property and is read-only. It identifies the listener by name.
    ''' </summary>
    ReadOnly Property Name() As String
End Interface
