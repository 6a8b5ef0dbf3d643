Imports System.Runtime.InteropServices

''' <summary>
''' Declares a listener for notification lifecycle events. Every callback receives an IOrder, not an
''' IOrderNotification, and Name identifies the listener.
''' </summary>
<Guid("6BF65546-4CF1-4648-BE1A-B72F66192BF7")> Public Interface IOrderNotificationEventsNotify
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)

    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    ''' <summary>
    ''' The history pair reports additions and deletions; this method is named Deleted where
    ''' IOrderEventsNotify uses Removed.
    ''' </summary>
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    ReadOnly Property Name() As String
End Interface
