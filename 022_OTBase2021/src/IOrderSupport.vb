' Describes what a broker connection supports: accounts with their balance figures, and, per
' symbol type, the allowed order types with the actions, routes and time-in-force values each
' permits. Support is registered with AddAccountSupport and AddOrderTypeSupport and then queried
' with the Is functions, so a query can only reflect what was added before it. Getters return
' plain values through ByRef parameters and arrays, not objects. The by-index variants pair with
' the NumSupported counts so callers can iterate.
Imports System.Runtime.InteropServices
<Guid("6DD7D071-2CA3-42C5-8406-95BF9EE57D41")> _
    Public Interface IOrderSupport

    ReadOnly Property NumSupportedAccounts() As Integer
    ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer
    ''' <summary>
    ''' Takes five Double figures per account; GetAccountSupport and GetAccountSupportByIndex hand
    ''' back the same five through ByRef parameters in the same order.
    ''' </summary>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)
    ''' <summary>
    ''' Symbols are added per symbol type, and IsEasyToBorrow is asked with the same symbol and
    ''' symbol type pair.
    ''' </summary>
    Sub AddToEasyToBorrowList(ByVal listSymbols As Generic.List(Of String), nSymbolType As enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Fills the ByRef array and returns an Integer; GetOrderTypes follows the same pattern.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(ByVal sSymbol As String, nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Registers one order type for one symbol type, with arrays of permitted actions, routes and
    ''' time-in-force values and a time-trigger flag. Each of the narrower Is checks below takes a
    ''' single value of one of these kinds.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
                             ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal anOrderActions() As IOrder.enuOrderAction, _
                            ByVal asOrderRoutes() As String, _
                            ByVal anOrderTIFs() As IOrder.enuTimeInForce, _
                            ByVal bAllowTimeTrigger As Boolean)
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
                                     ByVal nOrderType As IOrder.enuOrderType)
    ''' <summary>
    ''' Each check below takes the same symbol type and order type pair; the narrower ones add one
    ''' action, route or time-in-force value.
    ''' </summary>
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, _
                                     ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, _
                                     ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, _
                                     ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, _
                                     ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ''' <summary>
    ''' Unlike the other checks, this one takes an ITradeCondition instead of an order type.
    ''' </summary>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean
    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer
    ''' <summary>
    ''' Returns the same four things that AddOrderTypeSupport takes, through ByRef parameters.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
                                     ByVal nOrderType As IOrder.enuOrderType, _
                            ByRef anOrderActions() As IOrder.enuOrderAction, _
                            ByRef asOrderRoutes() As String, _
                            ByRef anOrderTIFs() As IOrder.enuTimeInForce, _
                            ByRef bAllowTimeTrigger As Boolean)
    ''' <summary>
    ''' Same output as GetOrderTypeSupport, but the order type is picked by position, which pairs
    ''' with NumSupportedOrderTypes for the given symbol type.
    ''' </summary>
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, _
                                   ByVal nIndex As Integer, _
                            ByRef anOrderActions() As IOrder.enuOrderAction, _
                            ByRef asOrderRoutes() As String, _
                            ByRef anOrderTIFs() As IOrder.enuTimeInForce, _
                            ByRef bAllowTimeTrigger As Boolean)
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property Broker() As String
    Property AllorNone() As Boolean
    ''' <summary>
    ''' Single, while the account figures above are Double.
    ''' </summary>
    Property MaxLeverage() As Single
End Interface
