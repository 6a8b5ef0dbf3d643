' Declares a positional order list: AddOrder returns an Integer, and orders are removed by
' instance or index and found by number or account.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("11A774D7-C474-4296-AA59-DABF87CEE741")>
Public Interface IOrderHistoryList
    Sub ClearOrders()
    Function AddOrder(oOrderHist As IOrder) As Integer
    Sub RemoveOrder(oOrderHist As IOrder)
    Sub RemoveOrderAt(nIndex As Integer)
    Function IndexOfOrder(oOrderHist As IOrder) As Integer
    Function GetOrderByNumber(sOrderNumber As String) As IOrder

    Function OrdersByAccount(sAccountNumber As String) As List(Of IOrder)
    ''' <summary>
    ''' Indexed by position, unlike the order-number key in IOrderCollection.
    ''' </summary>
    Default Property Order(nIndex As Integer) As IOrder
    ReadOnly Property Orders As List(Of IOrder)
    ReadOnly Property NumOrders As Integer
End Interface
