Imports System.Collections.Generic
'	Collection of orders.
<System.Runtime.InteropServices.Guid("453D1A69-E5F4-4BDF-9821-179963815C77")> _
Public Interface IOrderCollection

    ''' <summary>
    ''' Remove all orders
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearOrders()

    ''' <summary>
    ''' Remove an order.
    ''' </summary>
    ''' <history>
    ''' </history>
    Sub RemoveOrder(ByVal sOrderNumber As String)

    ''' <summary>
    ''' Get the existence of an order.
    ''' </summary>
    ''' <param name="sOrderNumber">Order number of order to lookup.</param>
    ''' <returns>
    ''' True if collection contains an order with the specified order number.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean

    ''' <summary>
    ''' Get the existence of orders for a particular symbol.
    ''' </summary>
    ''' <param name="sAccountName">Name of account in which the order originates.</param>
    ''' <param name="sSymbol">Symbol of orders to lookup.</param>
    ''' <param name="sCountry">Country of orders to lookup.</param>
    ''' <param name="sExchange">Exchange of orders to lookup.</param>
    ''' <param name="nSymbolType">Symbol type of orders to lookup.</param>
    ''' <returns>True if collection contains an order with the specified symbol.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Whether orders exist for a particular underlying symbol.
    ''' </summary>
    ''' <param name="sAccountName">Name of account in which the order originates.</param>
    ''' <param name="sSymbol">Underlyer symbol of orders to lookup.</param>
    ''' <param name="sCountry">Underlyer country of orders to lookup.</param>
    ''' <param name="sExchange">Underlyer exchange of orders to lookup.</param>
    ''' <param name="nSymbolType">Underlyerymbol type of orders to lookup.</param>
    ''' <returns>True if collection contains an order with the specified underlying.</returns>
    ''' <remarks>
    ''' </remarks>
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

   ''' <summary>
   ''' Add or replace an order.
   ''' </summary>
   ''' <param name="sOrderNumber">The order number to add or replace order under.</param>
   ''' <param name="oOrder">The order to add.</param>
   ''' <history>
   ''' </history>
   Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)

    ''' <summary>
    ''' Get the list of orders for a particular account name.
    ''' </summary>
    ''' <param name="sAccountName">The account name</param>
    ''' <value></value>
    ''' <returns>The list of orders.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)

   ''' <summary>
   ''' Get an order by the broker token.
   ''' </summary>
   ''' <param name="sOrderToken">Broker order token.</param>
   ''' <returns>The order or null if not in collection.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
    Function OrderByToken(ByVal sOrderToken As String) As IOrder

    ''' <summary>
    ''' Get the list of orders for a particular symbol.
    ''' </summary>
    ''' <param name="sAccountName">Account to which the orders belong.</param>
    ''' <param name="sSymbol">The symbol name</param>
    ''' <param name="sCountry">The symbol country</param>
    ''' <param name="sExchange">The symbol exchange</param>
    ''' <param name="nSymbolType">The symbol type</param>
    ''' <value></value>
    ''' <returns>The list of orders.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

    ''' <summary>
    ''' Get the list of orders for a particular symbol of any symbol type.
    ''' </summary>
    ''' <param name="sAccountName">Account to which the orders belong.</param>
    ''' <param name="sSymbol">The symbol name</param>
    ''' <param name="sCountry">The symbol country</param>
    ''' <value></value>
    ''' <returns>The list of orders.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
	  Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)

	''' <summary>
	''' Get the list of orders by the underlyer symbol.
	''' </summary>
	''' <param name="sAccountName">Account to which the orders belong.</param>
	''' <param name="sSymbol">The symbol name</param>
	''' <param name="sCountry">The symbol country</param>
	''' <param name="sExchange">The symbol exchange</param>
	''' <param name="nSymbolType">The symbol type</param>
	''' <value></value>
	''' <returns>The list of orders.</returns>
	''' <remarks>
	''' </remarks>
	Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)

   ''' <summary>
   ''' Get the list of orders for a particular symbol.
   ''' </summary>
   ''' <param name="sAccountName">Account to which the orders belong.</param>
   ''' <param name="sSymbol">The symbol name</param>
    ''' <param name="sCountry">The symbol country</param>
    ''' <param name="sExchange">The symbol exchange</param>
   ''' <param name="nSymbolType">The symbol type</param>
   ''' <param name="aoOrders">The Orders.</param>
   ''' <returns>Number of orders</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer

    ''' <summary>
    ''' Get a list of symbols for the order in the collection.
    ''' </summary>
    ''' <param name="sAccountName">The account name.</param>
    ''' <param name="asSymbols">The symbols.</param>
    ''' <param name="asCountries">The countries.</param>
    ''' <param name="asExchanges">The exchanges.</param>
    ''' <param name="anSymbolTypes">The symbol types.</param>
    ''' <returns>The number of symbols</returns>
    ''' <remarks></remarks>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

   ''' <summary>
   ''' Get or set an order.
   ''' </summary>
   ''' <param name="sOrderNumber">The order number to get or set.</param>
   ''' <returns>The order or null if not in collection.</returns>
   ''' <remarks>
   ''' Setting to null is the same as removing from collection.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Default Property Order(ByVal sOrderNumber As String) As IOrder

   ''' <summary>
   ''' Get all the orders in the collection.
   ''' </summary>
   ''' <value></value>
   ''' <returns>The orders.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   ReadOnly Property Orders() As List(Of IOrder)

   ''' <summary>
   ''' Get the number of orders in the collection.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   ReadOnly Property NumOrders() As Integer

End Interface
