' Defines the callbacks an implementer receives when an order notification is submitted,
' acknowledged, removed, or has history added or deleted, plus a read-only name.
Imports System
Imports System.Runtime.InteropServices

<Guid("FAE0F02D-4D65-4A7B-83EB-7D018C6176AA")>
Public Interface IOrderNotificationEventsNotify
#Region " Methods "
    ''' <summary>
    ''' These callbacks receive an IOrder, not an IOrderNotification.
    ''' </summary>
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' Only the order is passed, so a handler cannot tell from the arguments which history entry
    ''' changed.
    ''' </summary>
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)
#End Region

#Region " Properties "
    ReadOnly Property Name() As String
#End Region
End Interface
