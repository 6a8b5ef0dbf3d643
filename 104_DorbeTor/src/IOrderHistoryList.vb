' Declares an index-based list of past orders: AddOrder returns an Integer, orders are removed
' either by reference or by index, and GetOrderByNumber and OrdersByAccount search the list.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Runtime.InteropServices

<Guid("0B8B15AE-482F-4E9E-8660-73DB3A2B8CE9")>
Public Interface IOrderHistoryList
#Region " Methods "
    Sub ClearOrders()

    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)
#End Region

#Region " Properties "
    ''' <summary>
    ''' Default property indexed by Integer position, unlike the order-number key of
    ''' IOrderCollection.
    ''' </summary>
    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
#End Region
End Interface
