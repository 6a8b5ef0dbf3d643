' Declares a store of live orders keyed by order number string, with lookups by account, token,
' instrument and underlying instrument. Orders enter through AddOrder or the default Order
' property and leave through RemoveOrder or ClearOrders, all using that same order number key. The
' instrument lookups take account, symbol, country, exchange and symbol type together, while a
' shorter OrdersBySymbol overload omits exchange and symbol type.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("A3EAD2D8-85D9-46F5-BEB2-51CD76495672")>
Public Interface IOrderCollection
#Region " Methods "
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

    ''' <summary>
    ''' These two return results both through ByRef arrays, which the callee may reassign, and
    ''' through an Integer return value, rather than through a List.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
#End Region

#Region " Properties "
    ''' <summary>
    ''' Default property, so a collection can be indexed directly as oOrders(sOrderNumber) with the
    ''' same key that AddOrder and RemoveOrder take.
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
#End Region

End Interface
