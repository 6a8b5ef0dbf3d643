' Declares the COM-visible capabilities registry for a broker. It records supported accounts with
' their margin, equity, buying power, starting balance and allocation, and easy-to-borrow symbols
' by symbol type. For each symbol type it records which order types are allowed, with which
' actions, routes, times in force and time triggers. Entries are registered with the Add methods,
' removed with the Remove methods, and read back by name or by index. Several readers return
' values through ByRef parameters, and broker-level settings such as default route, paper trading,
' all-or-none and maximum leverage sit alongside.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7C67AD33-89D7-4D5D-AF18-07F9B5A59746")>
Public Interface IOrderSupport
    ''' <summary>
    ''' GetAccountSupport and GetAccountSupportByIndex list the same five Doubles in the same order,
    ''' as ByRef outputs.
    ''' </summary>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As OTBase2020.enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' It returns an Integer and fills the ByRef array, so the caller's array variable may be
    ''' replaced by the call.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    ''' <summary>
    ''' Index-based readers such as this one, GetAccountName and GetOrderTypeSupportByIndex let a
    ''' caller walk entries by position instead of by name or order type.
    ''' </summary>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' One call records, for an order type under one symbol type, arrays of actions, routes and
    ''' times in force plus a time-trigger flag. GetOrderTypeSupport returns the same four items, in
    ''' the same order, through ByRef. The IsOrderActionSupported, IsOrderRouteSupported and
    ''' IsOrderTIFSupported queries each take a single action, route or TIF.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As OTBase2020.enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As OTBase2020.IOrder.enuOrderType) As Boolean
    Function IsOptionTypeCondition(ByVal nSymbolType As OTBase2020.enuSymbolType, ByVal oCondition As OTBase2020.ITradeCondition) As Boolean
    Function GetOrderType(ByVal nSymbolType As OTBase2020.enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As OTBase2020.enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer
    Sub GetOrderTypeSupport(ByVal nSymbolType As OTBase2020.enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Function SymbolTypeSupported(ByVal nSymbolType As OTBase2020.enuSymbolType) As Boolean
    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' It is Default and indexed by symbol type, so oSupport(nSymbolType) reads the value for that
    ''' type.
    ''' </summary>
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

    Property Broker() As String
    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    Property MaxLeverage() As Single
End Interface
