Imports System.Runtime.InteropServices

''' <summary>
''' Represents the collection orders maintained in an array.
''' </summary>
<Guid("A567620E-AF55-4178-BD87-303798A967F1")> _
Public Interface IOrderHistoryList
    ''' <summary>
    ''' Exposes orders in the list.
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Order(ByVal nIndex As Integer) As IOrder

    ''' <summary>
    ''' Returns a list of orders.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Orders() As List(Of IOrder)

    ''' <summary>
    ''' Returns the number of elements in the array
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumOrders() As Integer

    ''' <summary>
    ''' Clears the list
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearOrders()

    ''' <summary>
    ''' Adds an order to the array and returns its index
    ''' </summary>
    ''' <param name="oOrderHist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer

    ''' <summary>
    ''' Removes an order from the list
    ''' </summary>
    ''' <param name="oOrderHist"></param>
    ''' <remarks></remarks>
    Sub RemoveOrder(ByVal oOrderHist As IOrder)

    ''' <summary>
    ''' Removes an order at a specified index
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <remarks></remarks>
    Sub RemoveOrderAt(ByVal nIndex As Integer)

    ''' <summary>
    ''' Searches for an order in the list and returns its index or -1 if it doesn't exist
    ''' </summary>
    ''' <param name="oOrderHist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

    ''' <summary>
    ''' Returns an order with specified order number or 'Nothing' if it doesn't exist
    ''' </summary>
    ''' <param name="sOrderNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

    ''' <summary>
    ''' Returns a list of orders for an account
    ''' </summary>
    ''' <param name="sAccountNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)
End Interface
