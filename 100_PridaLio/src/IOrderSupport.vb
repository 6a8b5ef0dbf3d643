Imports System.Runtime.InteropServices
Imports System.ComponentModel


''' <summary>
''' Describes what the order ticket may offer. This covers supported accounts with their margin,
''' equity, buying power, starting balance and allocation, plus easy-to-borrow symbols per symbol
''' type. For each symbol type it also covers the allowed order types, each with its actions,
''' routes, time-in-force values and time-trigger flag. AddOrderTypeSupport replaces an existing
''' entry, so callers pass the complete action, route and TIF arrays each time. GetAccountNames and
''' GetOrderTypes return an Integer and fill the ByRef array. The ByIndex getters take a position
''' instead of a name or order type. The Guid is the COM interface ID.
''' </summary>
<Guid("6538424C-18CB-4A14-910C-89698131521F")> _
Public Interface IOrderSupport

    ' Add accounts to be supported by the Order Ticket
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)

    ' Add easy to borrow info
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)

    ' Remove support for this account
    Sub RemoveAccountSupport(ByVal sAccountName As String)

    ' Get the Name for the specified Account
    Function GetAccountName(ByVal nIndex As Integer) As String

    ' Get all Names for supported Accounts
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    ' Get info for specified Account
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ' Get Margin from specified index
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ' Find out whether or not the specified account is supported
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean

    ' Find out whether or not the specified symbol is easy to borrow
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ' Add/Replace support for specified Order Type
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)


    ' Remove support for specified Order Type
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

    ' Checks out whether or not the specified Order Types is supported
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ' Find out whether or not the OrderAction is supported for the specified OrderType
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean

    ' Find out whether or not the specified OrderRoute is supported for the specified OrderType
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean

    ' Find out whether or not order specified TIF is supported for the specified OrderType
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean

    ' Find out whether or not the OrderType allows time triggers
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ''' <summary>
    ''' Unlike the neighbouring checks, this tests a whole trade condition rather than a single
    ''' order attribute. Like the order type queries, it is scoped to one symbol type.
    ''' </summary>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean

    ' Return the specified Order Type
    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType

    ' Get all supported OrderTypes
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer

    ' Get info for specified Order Type
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    ' Get info for specified Order Type by index
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    ' Find out whether or not the specified symbol type is supported
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

    ' This property got the number of Account supports
    ReadOnly Property NumSupportedAccounts() As Integer

    ' This property gets the number of OrderTypes supported for the specified symbol type
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

    ' This property keeps track of the Broker to which the orders are routed
    Property Broker() As String

    ' This property keeps track of the default OrderRoute for each supported OrderType
    Property DefaultRoute() As String

    ' This property specifies whether or not paper-based trading is enabled
    Property PaperBased() As Boolean

    ' This property specifies whether or not the all or none option is enabled
    Property AllorNone() As Boolean

    ' This property keeps track of the leverage allocated to trading
    Property MaxLeverage() As Single
End Interface
