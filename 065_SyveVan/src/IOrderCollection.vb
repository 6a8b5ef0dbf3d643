' Keeps live orders keyed by order number for COM use. Orders are added under an explicit key,
' found or removed by that key, and looked up by account, token, symbol or underlyer. Results come
' back as lists or, for older callers, in ByRef arrays with an Integer count.
Imports System.Runtime.InteropServices

<Guid("1DD56D93-EC96-40FF-9DFC-F56A86FCEDE7")>
Public Interface IOrderCollection

    Sub ClearOrders()
    ''' <summary>
    ''' Removal is by order number, the same key given to AddOrder.
    ''' </summary>
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
                        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' The key is passed separately from the order, so it need not equal oOrder.OrderNumber unless
    ''' the caller keeps them the same.
    ''' </summary>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
                            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This overload matches on account, symbol and country only, leaving out exchange and symbol
    ''' type.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
                                        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' Unlike OrdersByUnderlyer, this adds a start date for executed orders.
    ''' </summary>
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
                                    ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)
    ''' <summary>
    ''' The matches go into the ByRef aoOrders array, and the Integer return gives how many there
    ''' are.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
                        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders As IOrder()) As Integer

    ''' <summary>
    ''' The four ByRef arrays are parallel, with one entry per symbol, and the return gives the
    ''' entry count.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(),
                        ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer

    ''' <summary>
    ''' As the Default member, coll(sOrderNumber) reads or replaces the order under that key.
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer


End Interface
