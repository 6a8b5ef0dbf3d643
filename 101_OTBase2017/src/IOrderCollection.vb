' Declares a collection of IOrder objects keyed by order-number string, with lookups by account,
' order token, symbol, underlyer and execution start date. Symbol filters take the five-part
' identity of account, symbol, country, exchange and symbol type that recurs across these
' interfaces, and a three-part OrdersBySymbol overload drops exchange and type. Most queries
' return List(Of IOrder), while OrdersVB6 and GetSymbols fill ByRef arrays and return an Integer
' count.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid attribute pins the interface identity that COM interop sees.
''' </summary>
<Guid("05E1FCD1-F9C8-4180-BE46-8B10D51307B3")> _
Public Interface IOrderCollection
    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer
    ''' <summary>
    ''' Fills four ByRef arrays, one for each part of a symbol identity, and returns an Integer
    ''' count as well.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Default indexer keyed by the same order-number string that AddOrder, RemoveOrder and
    ''' ContainsOrder take.
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
End Interface
