Imports System.Runtime.InteropServices

''' <summary>
''' Represents the collection of active (unexecuted) orders sorted in a sequence based on the order code.
''' </summary>
''' <remarks></remarks>
<Guid("C441129C-E90A-4D52-9184-01856F04B6F1")> _
Public Interface IOrderCollection
    ''' <summary>
    ''' Exposes objects of this collection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Order(ByVal sOrderNumber As String) As IOrder

    ''' <summary>
    ''' Returns an array of orders.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Orders() As List(Of IOrder)

    ''' <summary>
    ''' Returns the number of orders in the collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumOrders() As Integer

    ''' <summary>
    ''' Clears the collection
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearOrders()

    ''' <summary>
    ''' Removes an element from the collection
    ''' </summary>
    ''' <param name="sOrderNumber"></param>
    ''' <remarks></remarks>
    Sub RemoveOrder(ByVal sOrderNumber As String)

    ''' <summary>
    ''' Returns true if item with the specified ID exists inn the collection
    ''' </summary>
    ''' <param name="sOrderNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean


    ''' <summary>
    ''' Returns true if orders exists for a position type
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Returns true if orders exists for a position underlyer
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Adds an element to the collection
    ''' </summary>
    ''' <param name="sOrderNumber"></param>
    ''' <param name="oOrder"></param>
    ''' <remarks></remarks>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    ''' <summary>
    ''' Returns an array of all active orders for a position manager
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)

    ''' <summary>
    ''' Looks an order up by its Token rather than by the order number that keys this collection;
    ''' the indexer, ContainsOrder and RemoveOrder all take sOrderNumber. Token is a separate
    ''' settable IOrder property, so one order's token and number can differ. This contract does not
    ''' say whether tokens are unique or what is returned when none matches.
    ''' IOrderHistoryList.GetOrderByNumber, by contrast, is documented to return Nothing.
    ''' </summary>
    Function OrderByToken(ByVal sOrderToken As String) As IOrder

    ''' <summary>
    ''' Returns an array of all active orders for a symbol
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    ''' <summary>
    ''' Returns an array of all active orders for a symbol with no regard to the asset class
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)

    ''' <summary>
    ''' Returns an array of all active orders for a position underlyer
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    ''' <summary>
    ''' Returns an array of executed orders for a position underlyer from the specified date
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="dStartDate">Specified from a date; default is minimum date</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)

    ''' <summary>
    ''' Copies array of orders. This method is defined for COM interop.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="aoOrders"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders As IOrder()) As Integer

    ''' <summary>
    ''' Returns the lists of symbols
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="asSymbols"></param>
    ''' <param name="asCountries"></param>
    ''' <param name="asExchanges"></param>
    ''' <param name="anSymbolTypes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols As String(), ByRef asCountries As String(), ByRef asExchanges As String(), ByRef anSymbolTypes As enuSymbolType()) As Integer
End Interface
