' Declares the COM-visible order contracts. Order notifications are identified by account, symbol,
' country, exchange, symbol type and date, and are kept in a collection that is looked up by that
' same six-value key. An events sink receives IOrder objects, and an order history list is
' addressed by position or by order number. IOrderSupport describes what a broker accepts, per
' account and per symbol type and order type.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <EXCLUDE />
<Guid("CC2A34A8-31BC-4F7B-AC50-C586548C9E6F")> _
Public Interface IOrderNotification
	Inherits IComparable
	
	''' <summary>
	''' IOrderNotification inherits IComparable, so each implementation supplies its own sort order
	''' for notifications.
	''' </summary>
	Property AccountName() As String
	Property Symbol() As String
	Property Country() As String
	Property Exchange() As String
	Property SymbolType() As enuSymbolType
	Property Periodicity() As enuPeriodicity
	Property Compression() As Short
	Property [Date]() As Date
	Property ProfitStopLevel() As Double
	Property LossStopLevel() As Double
	Property Acknowledged() As Boolean
End Interface
''' <EXCLUDE />
<Guid("B3201F36-B6A7-450E-8217-619B148E9BC8")> _
Public Interface IOrderNotificationCollection
	Sub ClearNotifications()
	''' <summary>
	''' The six parameters (account, symbol, country, exchange, symbol type, date) form the same key
	''' used by ContainsNotification and the default Notification property. They match the
	''' properties of IOrderNotification.
	''' </summary>
	Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
	Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean
	''' <summary>
	''' Takes no separate key arguments, unlike the removal and lookup members.
	''' </summary>
	Sub AddNotification(ByVal oNotification As IOrderNotification)
	Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

	''' <summary>
	''' Default property, so a collection can be indexed directly with the six key values, for
	''' example col(sAccount, sSymbol, sCountry, sExchange, nType, dDate).
	''' </summary>
	Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification

	ReadOnly Property Notifications() As IOrderNotification()
	ReadOnly Property NumNotifications() As Integer
End Interface
''' <EXCLUDE />
<Guid("D297DBE6-C12E-4E95-97E4-5C4D90261E6C")> _
Public Interface IOrderNotificationEventsNotify
	''' <summary>
	''' Every callback receives an IOrder, not an IOrderNotification.
	''' </summary>
	Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
	Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
	Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
	Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
	Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)

	ReadOnly Property Name() As String
End Interface
''' <EXCLUDE />
<Guid("C229BF34-F828-4613-AFF2-B8539C51E7C0")> _
Public Interface IOrderHistoryList
	Sub ClearOrders()
	''' <summary>
	''' AddOrder returns an Integer. IndexOfOrder also returns one, and RemoveOrderAt and the
	''' default Order property take an Integer index.
	''' </summary>
	Function AddOrder(ByVal oOrderHist As IOrder) As Integer
	Sub RemoveOrder(ByVal oOrderHist As IOrder)
	Sub RemoveOrderAt(ByVal nIndex As Integer)
	Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
	''' <summary>
	''' Looks an order up by its order-number string instead of by index.
	''' </summary>
	Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

	''' <summary>
	''' Returns a List(Of IOrder), whereas the notification collection hands back arrays.
	''' </summary>
	Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

	Default Property Order(ByVal nIndex As Integer) As IOrder

	ReadOnly Property Orders() As List(Of IOrder)
	ReadOnly Property NumOrders() As Integer
End Interface
''' <EXCLUDE />
<Guid("54700243-2218-4FA2-8F56-1311EF65AB9C")> _
Public Interface IOrderSupport
	''' <summary>
	''' Stores five Double figures for an account name. They are in the same order as the ByRef
	''' outputs of GetAccountSupport and GetAccountSupportByIndex.
	''' </summary>
	Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)

	''' <summary>Adds a list of symbols to the easy to borrow list</summary>
	Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)

	Sub RemoveAccountSupport(ByVal sAccountName As String)

	Function GetAccountName(ByVal nIndex As Integer) As String
	''' <summary>
	''' Fills the ByRef array with account names and returns an Integer. GetAccountName and
	''' GetAccountSupportByIndex address accounts by index instead.
	''' </summary>
	Function GetAccountNames(ByRef asAccountNames As String()) As Integer
	Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
	Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

	''' <exclude />
	Property Broker() As String
	Property DefaultRoute() As String
       Property PaperBased() As Boolean

	''' <summary>Indicates whether the broker accepts all or none orders</summary>
	Property AllorNone() As Boolean

	''' <summary>Indicates the maximum allowed leverage for this broker</summary>
	Property MaxLeverage() As Single

	Function IsAccountSupported(ByVal sAccountName As String) As Boolean

	''' <summary>Determines if the symbol/type are in our list of symbols that can be borrowed and flipped within the same day</summary>
	Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

	''' <summary>
	''' Registers support for one symbol type and order type pair: allowed actions, routes and
	''' time-in-force values as arrays, plus a time-trigger flag. The Is*Supported functions below
	''' take the same pair plus the one value to test.
	''' </summary>
	Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions As IOrder.enuOrderAction(), ByVal asOrderRoutes As String(), ByVal anOrderTIFs As IOrder.enuTimeInForce(), ByVal bAllowTimeTrigger As Boolean)
	Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)
	Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
	Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
	Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean
	Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
	Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

	''' <summary>
	''' Checks an ITradeCondition against a symbol type, so it takes a condition object rather than
	''' an order type.
	''' </summary>
	Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean

	Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
	''' <summary>
	''' Fills the ByRef array with the order types for the symbol type and returns an Integer.
	''' GetOrderType reads a single entry by index.
	''' </summary>
	Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes As IOrder.enuOrderType()) As Integer
	Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions As IOrder.enuOrderAction(), ByRef asOrderRoutes As String(), ByRef anOrderTIFs As IOrder.enuTimeInForce(), ByRef bAllowTimeTrigger As Boolean)
	''' <summary>
	''' Returns the same four outputs as GetOrderTypeSupport, but the order type is chosen by index
	''' within the symbol type instead of by value.
	''' </summary>
	Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions As IOrder.enuOrderAction(), ByRef asOrderRoutes As String(), ByRef anOrderTIFs As IOrder.enuTimeInForce(), ByRef bAllowTimeTrigger As Boolean)

	Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

	ReadOnly Property NumSupportedAccounts() As Integer
	''' <summary>
	''' Read-only default property keyed by symbol type, so indexing an IOrderSupport with a symbol
	''' type yields the number of supported order types.
	''' </summary>
	Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer
End Interface
