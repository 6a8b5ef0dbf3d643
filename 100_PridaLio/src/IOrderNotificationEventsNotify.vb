Imports System.Runtime.InteropServices
Imports System.ComponentModel


''' <summary>
''' Callback interface for order notification changes. Each method receives the IOrder involved, and
''' Name identifies the implementing module. The Guid is its COM interface ID.
''' </summary>
<Guid("1474A066-FC94-4B38-8B84-36A97A81EC55")> _
Public Interface IOrderNotificationEventsNotify

#Region "Raise Events"

    ' Raised when an order is submitted
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)


    ' Raised when the order is acknowledged
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)


    ' Raised when the order is removed from the collection
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)


    ' Raised when the order is added to the history collection
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)


    ' Raised when the order is deleted from the history collection
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

#End Region

    ' This property returns the module name
    ReadOnly Property Name() As String

End Interface
