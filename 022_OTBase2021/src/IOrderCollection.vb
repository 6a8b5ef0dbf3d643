' Defines a collection of orders stored under an order number, with lookups by account, token,
' symbol key and underlying symbol key. Queries return Generic.List(Of IOrder), except OrdersVB6
' and GetSymbols. Those two fill ByRef arrays and return an Integer, a shape COM clients can use
' without generics.
Imports System.Runtime.InteropServices
<Guid("7CFAB167-C73F-4B80-8A46-0D890608D99F")> _
Public Interface IOrderCollection

    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' The key and the order are passed separately, so nothing in this signature makes sOrderNumber
    ''' equal oOrder.OrderNumber.
    ''' </summary>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)
    Function OrdersByAccount(ByVal sAccountName As String) As Generic.List(Of IOrder)
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As Generic.List(Of IOrder)
    ''' <summary>
    ''' A shorter overload that takes only account, symbol and country, leaving out exchange and
    ''' symbol type.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String) As Generic.List(Of IOrder)
    Function OrdersByUnderlyer(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As Generic.List(Of IOrder)
    ''' <summary>
    ''' Takes the same five key fields as OrdersByUnderlyer plus a start date.
    ''' </summary>
    Function ExecutedOrdersByUnderlyer(sAccountName As String, _
                            sSymbol As String, _
                            sCountry As String, _
                            sExchange As String, _
                            nSymbolType As enuSymbolType, dStartDate As Date) As Generic.List(Of IOrder)
    ''' <summary>
    ''' aoOrders is ByRef, so the implementation can replace the array itself; the caller reads the
    ''' result from that variable after the call.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, _
                            ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                    ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer

    ''' <summary>
    ''' Returns one ByRef array per key field. Read them at the same index to rebuild a full key of
    ''' the kind the lookups above accept.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Has a setter as well as a getter, both keyed by order number.
    ''' </summary>
    Property Order(ByVal sOrderNumber As String) As IOrder
    ReadOnly Property Orders() As Generic.List(Of IOrder)
    ReadOnly Property NumOrders() As Integer

End Interface
