' Declares an ordered list of past orders addressed by integer position, unlike IOrderCollection,
' which is keyed by order number string.
Imports System.Runtime.InteropServices

<Guid("08DAD897-2F42-41BB-976D-5A5534667DEB")> Public Interface IOrderHistoryList
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ClearOrders()

    ''' <summary>
    ''' AddOrder returns an Integer. RemoveOrder takes the order object itself, while RemoveOrderAt
    ''' takes a position, and IndexOfOrder links the two.
    ''' </summary>
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    ''' <summary>
    ''' GetOrderByNumber is the only lookup by order number here; the default Order property takes
    ''' an Integer index.
    ''' </summary>
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
