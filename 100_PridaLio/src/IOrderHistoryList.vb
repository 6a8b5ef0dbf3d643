Imports System
Imports System.Collections.Generic

''' <summary>
''' Unlike IOrderCollection, whose default property takes an order-number String, this list's
''' default property takes an Integer index.
''' </summary>
<System.Runtime.InteropServices.Guid("99CB08DF-2F75-4B60-BD90-66F329B086EB")> _
Public Interface IOrderHistoryList

    ' Removes all orders.
    Sub ClearOrders()

    ' Adds a order history record and returns its index.
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer

    ' Removes a record from the collection.
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    ''' <summary>
    ''' Removes by position, whereas RemoveOrder removes by the order object itself.
    ''' </summary>
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    ' Returns index of a record.
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    ' Returns the order with a given order number
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    ' Returns the order list for a specific account
    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    ' Returns the specific order.
    Default Property Order(ByVal nIndex As Integer) As IOrder

    ' List of orders.
    ReadOnly Property Orders() As List(Of IOrder)

    ' Number of orders in the list
    ReadOnly Property NumOrders() As Integer
End Interface
