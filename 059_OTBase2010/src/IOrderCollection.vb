' Declares, under a fixed GUID, a collection of orders keyed by an order-number string, with
' queries by account, by full symbol identity (account, symbol, country, exchange, symbol type) or
' by underlyer. The List-returning queries suit .NET callers, while OrdersVB6 and GetSymbols fill
' ByRef arrays and return an Integer, because a generic List(Of T) cannot cross to COM.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("38674E92-96C5-4E52-BAA3-F04B6B0C6F56")>
Public Interface IOrderCollection
    Sub ClearOrders()
    Sub RemoveOrder(sOrderNumber As String)
    Function ContainsOrder(sOrderNumber As String) As Boolean
    Function ContainsOrders(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' The key is passed separately from oOrder, and Order, ContainsOrder and RemoveOrder take that
    ''' same string rather than an IOrder.
    ''' </summary>
    Sub AddOrder(sOrderNumber As String, oOrder As IOrder)
    Default Property Order(sOrderNumber As String) As IOrder
    Function OrdersByAccount(sAccountName As String) As List(Of IOrder)
    Function OrdersBySymbol(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This three-argument overload has no exchange or symbol type to match on.
    ''' </summary>
    Function OrdersBySymbol(sAccountName As String, sSymbol As String, sCountry As String) As List(Of IOrder)

    Function OrdersByUnderlyer(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As List(Of IOrder)
    ReadOnly Property Orders As List(Of IOrder)
    ReadOnly Property NumOrders As Integer
    Function OrdersVB6(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer
    Function GetSymbols(sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
End Interface
