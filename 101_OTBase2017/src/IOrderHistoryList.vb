' Declares a list of order history entries addressed by Integer index. AddOrder returns an
' Integer, and the default indexer, RemoveOrderAt and IndexOfOrder all work by index.
' GetOrderByNumber and OrdersByAccount search by order number or account instead.
Imports System.Runtime.InteropServices

<Guid("E46BB85A-FD0F-4389-8E9A-D82EF2BF34F0")> _
Public Interface IOrderHistoryList

    Sub ClearOrders()
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder
    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
