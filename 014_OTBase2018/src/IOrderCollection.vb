' Declares a store of live orders keyed by order number string. Lookups by token, account, symbol
' or underlyer return either one IOrder or a List. AddOrder receives the key separately from the
' order object, and the unnumbered default Order property allows indexing the collection directly
' with an order number.
Imports System.Runtime.InteropServices

<Guid("6E0A81C5-02AB-4DA8-B702-40949036BB1A")> Public Interface IOrderCollection
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This overload takes only account, symbol and country. Visual Basic picks it by argument
    ''' count, so callers that omit exchange and symbol type reach this version.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)
    ''' <summary>
    ''' Returns orders through a ByRef array instead of a List, a shape COM clients can consume
    ''' because generic types are not visible to COM. The Integer result comes back alongside the
    ''' array.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer
    ''' <summary>
    ''' Returns symbols through four ByRef arrays, one per identifying field, instead of a list of
    ''' composite keys, so COM callers receive plain arrays.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
            ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ''' <summary>
    ''' Orders and NumOrders are read-only, so the list reference cannot be replaced from outside.
    ''' Contents change through AddOrder, RemoveOrder and ClearOrders.
    ''' </summary>
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
