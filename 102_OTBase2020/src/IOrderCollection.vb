' Declares the COM-visible contract for orders keyed by an order number string. It supports
' lookups by account, token, symbol or underlyer. Most queries return List(Of IOrder). OrdersVB6
' and GetSymbols instead return an Integer and fill ByRef arrays, a shape usable by COM clients
' that cannot take generic types.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("9C07A203-13A2-4E31-A460-7449EECD16CE")>
Public Interface IOrderCollection
    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' The key is passed separately from the order. Keeping it equal to oOrder.OrderNumber is left
    ''' to the caller or the implementation.
    ''' </summary>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder

    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This overload omits exchange and symbol type. It is resolved against the five-argument
    ''' version by argument count.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)
    ''' <summary>
    ''' It returns an Integer and fills aoOrders through ByRef, so the array the caller passes in
    ''' may be replaced.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As OTBase2020.IOrder) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Because it is Default, oCollection(sOrderNumber) reads or sets an order by its number.
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
End Interface
