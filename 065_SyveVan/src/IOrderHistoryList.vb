' Keeps order history as an index-addressed list, unlike IOrderCollection, which keys orders by
' order number. Orders can be removed by reference or by index, and looked up by number or
' account.
Imports System.Runtime.InteropServices

<Guid("376511EF-3F99-40C6-AC8D-29234940D38F")>
Public Interface IOrderHistoryList

    Sub ClearOrders()
    ''' <summary>
    ''' AddOrder returns an Integer, which RemoveOrderAt and the Default Order index can use.
    ''' </summary>
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder
    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    ''' <summary>
    ''' Indexed by position, so removing an order shifts the positions of the later ones.
    ''' </summary>
    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
