Imports System
Imports System.Collections.Generic

''' <summary>
''' Orders are keyed by an order-number String, and the Default Order property makes orders("123") a
''' lookup by that key. AddOrder takes the key separately from the order, so the key need not match
''' the order's own OrderNumber.
''' </summary>
<System.Runtime.InteropServices.Guid("90E65CE1-F4F1-4247-8E08-35FAF89A9242")> _
Public Interface IOrderCollection

    ' Removes all orders.
    Sub ClearOrders()

    ' Removes a order from the collection
    Sub RemoveOrder(ByVal sOrderNumber As String)

    ' True if an order already exists
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean

    ' True if orders already exist for a symbol.
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ' True if orders already exist for underlyer.
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, _
                                       ByVal sSymbol As String, _
                                       ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nSymbolType As enuSymbolType) As Boolean

    ' Adds a order to the collection
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    ' Returns all orders for a specific account.
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)

    ' Returns a specific order by token.
    Function OrderByToken(ByVal sOrderToken As String) As IOrder

    ' Returns all orders for a symbol.
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This overload takes no exchange or symbol type. A call that stops after the country argument
    ''' binds here, not to the five-argument form.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)

    ' Returns all orders for underlyer.
    Function OrdersByUnderlyer(ByVal sAccountName As String, _
                               ByVal sSymbol As String, _
                               ByVal sCountry As String, _
                               ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType) _
                               As List(Of IOrder)

    ' Returns all executed orders for underlyer.
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, _
                               ByVal sSymbol As String, _
                               ByVal sCountry As String, _
                               ByVal sExchange As String, _
                               ByVal nSymbolType As enuSymbolType, _
                               ByVal dStartDate As Date) _
                               As List(Of IOrder)

    ''' <summary>
    ''' aoOrders is ByRef, so the implementation can size the array it hands back. The count is
    ''' returned separately as an Integer.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer

    ''' <summary>
    ''' All four arrays are ByRef, so the implementation can ReDim them before returning.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, _
                        ByRef asCountries() As String, _
                        ByRef asExchanges() As String, _
                        ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Returns a specific order.
    Default Property Order(ByVal sOrderNumber As String) As IOrder

    ' List of orders.
    ReadOnly Property Orders() As List(Of IOrder)

    ' Number of orders in the list
    ReadOnly Property NumOrders() As Integer

End Interface
