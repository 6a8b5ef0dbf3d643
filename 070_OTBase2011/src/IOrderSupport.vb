<System.Runtime.InteropServices.Guid("047DB2F4-6037-4BE9-B587-E87BF0D1CA7E")> _
Public Interface IOrderSupport

	''' <summary>
	''' Add an account that is supported.
	''' </summary>
	''' <param name="sAccountName">Name of account.</param>
	''' <param name="dMargin">Amount of margin per share.</param>
	''' <param name="dCurrentEquity">The current equity.</param>
	''' <param name="dCurrentBuyingPower">The current buying power.</param>
	''' <param name="dStartingBalance">The cash balance as of the start of the trade.</param>
	''' <param name="dAllocated">The cash allocated to trading.</param>
	''' <remarks></remarks>
	Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)

	''' <summary>
	''' Remove support for an account.
	''' </summary>
	''' <param name="sAccountName">The account name.</param>
	''' <remarks></remarks>
	Sub RemoveAccountSupport(ByVal sAccountName As String)

	''' <summary>
	''' Get the name of the account at a particular account index.
	''' </summary>
	''' <param name="nIndex">Index of account in supported account list.</param>
	''' <value></value>
	''' <returns>Account name.</returns>
	''' <remarks>
	''' Note that the index will change as accounts are removed.
	''' </remarks>
	Function GetAccountName(ByVal nIndex As Integer) As String

	''' <summary>
	''' Get the names of all accounts supported.
	''' </summary>
	''' <param name="asAccountNames">Array of supported account names.</param>
	''' <value></value>
	''' <returns>Number of accounts returned.</returns>
	''' <remarks></remarks>
	Function GetAccountNames(ByRef asAccountNames() As String) As Integer

	''' <summary>
	''' Get the per share margin of a particular account.
	''' </summary>
	''' <param name="sAccountName">The account name.</param>
	''' <value></value>
	''' <returns>The per share margin.</returns>
	''' <remarks></remarks>
	Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

	''' <summary>
	''' Get the per share margin of a particular account.
	''' </summary>
	''' <param name="nIndex">Index of the account name.</param>
	''' <param name="dMargin">The margin.</param>
	''' <param name="dCurrentEquity">The current equity.</param>
	''' <param name="dCurrentBuyingPower">The current buying power.</param>
	''' <param name="dStartingBalance">The cash balance as of the start of the trade.</param>
	''' <param name="dAllocated">The cash allocated to trading.</param>
	''' <remarks></remarks>
	Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

	''' <summary>
	''' Determine whether an account is supported.
	''' </summary>
	''' <param name="sAccountName">The account name.</param>
	''' <returns>True if account is supported.</returns>
	''' <remarks></remarks>
	Function IsAccountSupported(ByVal sAccountName As String) As Boolean

	''' <summary>
	''' Add support for a combination of symbol type and order action, type and TIF.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <param name="anOrderActions">The array of allowed order actions.</param>
	''' <param name="asOrderRoutes">The array of allowed destinations.</param>
	''' <param name="anOrderTIFs">The array of allowed order TIFs</param>
	''' <param name="bAllowTimeTrigger">Set to true if order types with time triggers are allowed.</param>
	''' <remarks></remarks>
	Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)

	''' <summary>
	''' Remove support for a symbol and order type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <remarks></remarks>
	Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

	''' <summary>
	''' Determine whether an order type is supported for a particular symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <returns>True if supported, false otherwise.</returns>
	''' <remarks></remarks>
	Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

	''' <summary>
	''' Determine whether an order action is supported for a particular order type and symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <param name="nOrderAction">The order action.</param>
	''' <returns>True if supported, false otherwise.</returns>
	''' <remarks></remarks>
	Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean

	''' <summary>
	''' Determine whether an order action is supported for a particular order type and symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <param name="sOrderRoute">The order route.</param>
	''' <returns>True if supported, false otherwise.</returns>
	''' <remarks></remarks>
	Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean

	''' <summary>
	''' Determine whether an order TIF is supported for a particular order type and symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <param name="nOrderTIF">The order TIF.</param>
	''' <returns>True if supported, false otherwise.</returns>
	''' <remarks></remarks>
	Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean

	''' <summary>
	''' Determine whether an order type with a time trigger is supported for a particular symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <returns>True if supported, false otherwise.</returns>
	''' <remarks></remarks>
	Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

	''' <summary>
	''' Get an order type at a particular index.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nIndex">The index in the supported order type list.</param>
	''' <value></value>
	''' <returns>Supported order type.</returns>
	''' <remarks>
	''' Note that this index changes as order types are added and removed.
	''' </remarks>
	Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType

	''' <summary>
	''' Get all the order types supported for a particular symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="anOrderTypes">Array of supported order types.</param>
	''' <value></value>
	''' <returns>Number of order types returned.</returns>
	''' <remarks></remarks>
	Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer

	''' <summary>
	''' Get the array of allowed order actions for a a particular symbol type and order type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nOrderType">The order type.</param>
	''' <param name="anOrderActions">The array of allowed order actions.</param>
	''' <param name="asOrderRoutes">The array of allowed destinations.</param>
	''' <param name="anOrderTIFs">The array of allowed order TIFs</param>
	''' <param name="bAllowTimeTrigger">Set to true if order types with time triggers are allowed.</param>
	''' <remarks></remarks>
	Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

	''' <summary>
	''' Get the array of allowed order actions for a a particular symbol type and order type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <param name="nIndex">The index of the order type.</param>
	''' <param name="anOrderActions">The array of allowed order actions.</param>
	''' <param name="asOrderRoutes">The array of allowed destinations.</param>
	''' <param name="anOrderTIFs">The array of allowed order TIFs</param>
	''' <param name="bAllowTimeTrigger">Set to true if order types with time triggers are allowed.</param>
	''' <remarks></remarks>
	Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

	''' <summary>
	''' Get the number of supported accounts.
	''' </summary>
	''' <value></value>
	''' <returns>The number of accounts.</returns>
	''' <remarks></remarks>
	ReadOnly Property NumSupportedAccounts() As Integer

	''' <summary>
	''' Get the number of supported order types for a particular symbol type.
	''' </summary>
	''' <param name="nSymbolType">The symbol type.</param>
	''' <value></value>
	''' <returns>The number of order types supported.</returns>
	''' <remarks></remarks>
	Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

	''' <summary>
	''' Get or set the broker default destination.
	''' </summary>
	''' <value></value>
	''' <returns>The default route.</returns>
	''' <remarks></remarks>
	Property DefaultRoute() As String

   ''' <summary>
   ''' Gets or sets whether the broker is running in paper mode for background transmission.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Property PaperBased() As Boolean

   ''' <summary>
   ''' Get or set whether all-or-none is activated for options orders
   ''' </summary>
   Property AllorNone() As Boolean

   ''' <summary>
   ''' Get or set max leverage (which can be less than 1.0)
   ''' </summary>
   Property MaxLeverage() As Single

End Interface
