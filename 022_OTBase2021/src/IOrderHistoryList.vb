' Defines an index-based list of historical orders: AddOrder returns an Integer, and orders can be
' removed, located or replaced by index, or found by order number or by account.
Imports System.Runtime.InteropServices
<Guid("F3A91EB4-6CAB-4D33-AB47-087581D1FF1E")> _
Public Interface IOrderHistoryList

    Sub ClearOrders()
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder
    Function OrdersByAccount(ByVal sAccountNumber As String) As Generic.List(Of IOrder)

    Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As Generic.List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
End Interface
