Imports System.Runtime.InteropServices

''' <summary>
''' Listener for order notification callbacks. Every method receives an IOrder, not an
''' IOrderNotification, and none carries an error text.
''' </summary>
<Guid("8C98B26F-14EA-4F13-B079-40FF879B43DB")> _
Public Interface IOrderNotificationEventsNotify
    ''' <summary>
    ''' Order notification submitted
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order notification acknowledged
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order notification removed
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order notification history added
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Order notification history deleted
    ''' </summary>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    ''' <summary>
    ''' Read-only, so the listener supplies its own name.
    ''' </summary>
    ReadOnly Property Name() As String
End Interface
