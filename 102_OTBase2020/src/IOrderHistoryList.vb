' Declares a COM-visible, index-based list of historical orders. AddOrder returns an Integer, and
' entries are removed by reference or by position. The default property works by Integer index,
' unlike IOrderCollection, which is keyed by order number.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("532CEFF4-A0E5-4D00-9DB9-C3222DC10DAC")>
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
