' Declares a COM-registered collection of orders keyed by an order-number string. It offers
' lookups by number, token, account, symbol and underlyer, plus methods that fill ByRef arrays and
' return an Integer. AddOrder takes the key separately from the order, and RemoveOrder,
' ContainsOrder and the default Order property take the same kind of string key.
Option Explicit On 
Option Strict On

Imports System.Runtime.InteropServices

''' <include file='XMLDoc.xml' path='doc/members/member[@name="T_OTBase_IOrderCollection"]/*' />
<Guid("4F72FA8C-4698-4787-AF36-3D96CF3081E7")> _
Public Interface IOrderCollection

    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    ''' <summary>
    ''' Identifies a symbol by four parts (symbol, country, exchange and symbol type) within one
    ''' account. ContainsOrdersByUnderlyer takes the same five arguments.
    ''' </summary>
    Function ContainsOrders(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, _
                                        ByVal sSymbol As String, _
                                        ByVal sCountry As String, _
                                        ByVal sExchange As String, _
                                        ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <remarks>
    '''  Adds order with the given ordernumber - this is different
    '''  even from the ordernumber that IOrder.OrderNumber contains
    '''  Use this when you want to replace one order number for another
    '''  even when the both are valid. Otherwise AddOrder should do
    ''' </remarks>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    ''' <summary>
    ''' Returns a List(Of IOrder) for one account; the symbol and underlyer lookups add symbol parts
    ''' to the account argument.
    ''' </summary>
    Function OrdersByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) _
        As Collections.Generic.List(Of IOrder)
    ''' <summary>
    ''' This overload takes only account, symbol and country, with no exchange or symbol type
    ''' argument.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As Collections.Generic.List(Of IOrder)

    ''' <remarks>
    '''  Returns any order whose symbol is 'sSymbol/sCountry/sExchange/nSymbol' OR whose
    '''  underlyer symbol is 'sSymbol/sCountry/sExchange/nSymbol'
    ''' </remarks>
    Function OrdersByUnderlyer(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) _
        As Collections.Generic.List(Of IOrder)

    ''' <summary>
    ''' Takes the same five identifying arguments as OrdersByUnderlyer plus a start date.
    ''' </summary>
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, _
                                       ByVal sSymbol As String, _
                                       ByVal sCountry As String, _
                                       ByVal sExchange As String, _
                                       ByVal nSymbolType As enuSymbolType, _
                                       ByVal dStartDate As Date) _
        As System.Collections.Generic.List(Of IOrder)

    ''' <summary>
    ''' Fills aoOrders ByRef and returns an Integer, for COM callers that cannot consume a generic
    ''' List.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, _
                       ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                       ByVal sExchange As String, _
                       ByVal nSymbolType As enuSymbolType, _
                       ByRef aoOrders() As IOrder) _
        As Integer

    ''' <summary>
    ''' Fills four ByRef arrays of symbol parts for one account and returns an Integer, the same
    ''' array-plus-return shape as OrdersVB6.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, _
                        ByRef asSymbols() As String, _
                        ByRef asCountries() As String, _
                        ByRef asExchanges() As String, _
                        ByRef anSymbolTypes() As enuSymbolType) _
        As Integer

    ''' <summary>
    ''' Default property keyed by an order-number string, so an order can be read or set with
    ''' collection(key). Unlike Orders and NumOrders, it is read-write.
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As System.Collections.Generic.List(Of IOrder)

    ReadOnly Property NumOrders() As Integer

End Interface
