' Declares a capability registry for a broker connection. For each account it holds five figures:
' margin, equity, buying power, starting balance and allocation. For each symbol type it holds a
' set of easy-to-borrow symbols. For each symbol type and order type it holds the permitted
' actions, routes and times in force, plus whether time triggers are allowed. Add methods register
' entries, Is methods answer yes-or-no queries, and Get methods read entries back by name or by
' index through ByRef parameters; broker-wide settings sit in the properties.
Imports System.Runtime.InteropServices

<Guid("FDC10A1B-0730-4FD2-A513-4471D0F5785D")> Public Interface IOrderSupport

    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, _
            ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)
    ''' <summary>
    ''' Takes a list of symbol strings for one symbol type, so symbols of different types are
    ''' registered in separate calls.
    ''' </summary>
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)

    ''' <summary>
    ''' The index-based account lookups pair with NumSupportedAccounts for enumeration, and
    ''' GetAccountNames returns all names through a ByRef array.
    ''' </summary>
    Function GetAccountName(ByVal nIndex As Integer) As String
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    ''' <summary>
    ''' Returns the five figures through ByRef parameters, in the same order AddAccountSupport takes
    ''' them.
    ''' </summary>
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, _
            ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
            ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, _
            ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
            ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Support is registered per pair of symbol type and order type. Actions, routes and times in
    ''' force are arrays, while bAllowTimeTrigger is a single flag for the whole pair.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
     ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, _
     ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)
    'Indexes must match with asOrderRoutes/anOrderTimeInForce

    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

    ''' <summary>
    ''' These queries narrow from the pair down to one action, route or time in force, and each
    ''' takes the symbol type and order type first.
    ''' </summary>
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, _
     ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
     ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
     ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
     ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, _
            ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ''' <summary>
    ''' This query takes an ITradeCondition instead of an order type.
    ''' </summary>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, _
            ByVal oCondition As ITradeCondition) As Boolean

    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    ''' <summary>
    ''' GetOrderTypes returns the order types for a symbol type through a ByRef array, and
    ''' GetOrderType reads one of them by index.
    ''' </summary>
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer
    ''' <summary>
    ''' Returns through ByRef parameters the same four pieces that AddOrderTypeSupport takes.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
     ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, _
     ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, _
     ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, _
     ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' Visual Basic requires a default property to take a parameter. Here it takes a symbol type,
    ''' so indexing the object with a symbol type yields a count of order types.
    ''' </summary>
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer
    '==========================================================================================================

    Property Broker() As String
    ''' <summary>
    ''' DefaultRoute, PaperBased and AllorNone are read-write settings for the whole object, not per
    ''' account or per order type.
    ''' </summary>
    Property DefaultRoute() As String
    'Default route used by all order types
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    'Whether account broker requires orders to be all or none
    Property MaxLeverage() As Single

End Interface
