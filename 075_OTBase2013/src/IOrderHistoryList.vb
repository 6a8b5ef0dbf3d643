' Declares a COM-registered, index-addressed list of historical orders. AddOrder returns an
' Integer, removal works by order or by index, and lookups go by order number or by account.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrderHistoryList"]/*' />
<Guid("521AB4BD-2946-4651-9B32-0A5FB63671B0")> _
Public Interface IOrderHistoryList

    Sub ClearOrders()

    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder
    Function OrdersByAccount(ByVal sAccountNumber As String) As System.Collections.Generic.List(Of IOrder)

    ''' <summary>
    ''' Default property indexed by an Integer position, not by the order-number string the order
    ''' collection uses.
    ''' </summary>
    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As System.Collections.Generic.List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
