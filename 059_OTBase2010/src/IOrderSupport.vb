' Declares what is supported, at two levels. Per account, AddAccountSupport registers five Double
' figures (margin, current equity, current buying power, starting balance, allocated) that come
' back through ByRef parameters by name or by index. Per symbol type, each order type carries its
' allowed actions, routes and times in force plus a time-trigger flag; the Is...Supported
' functions answer one question at a time, and the Get... methods return them whole through ByRef
' arrays. DefaultRoute, PaperBased, AllorNone and MaxLeverage sit outside both levels.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B8399429-1A2B-4D6E-9F4E-8918BF25CF71")>
Public Interface IOrderSupport

    Sub AddAccountSupport(sAccountName As String, dMargin As Double, dCurrentEquity As Double, dCurrentBuyingPower As Double, dStartingBalance As Double, dAllocated As Double)
    Sub RemoveAccountSupport(sAccountName As String)
    Function GetAccountName(nIndex As Integer) As String
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Sub GetAccountSupport(sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    ''' <summary>
    ''' Returns the same five ByRef figures as GetAccountSupport, addressed by position instead of
    ''' by account name.
    ''' </summary>
    Sub GetAccountSupportByIndex(nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(sAccountName As String) As Boolean

    'symboltype level for now only one instance of usage
    Sub AddOrderTypeSupport(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, anOrderActions() As IOrder.enuOrderAction, asOrderRoutes() As String, anOrderTIFs() As IOrder.enuTimeInForce, bAllowTimeTrigger As Boolean)
    Sub RemoveOrderTypeSupport(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType)
    Function IsOrderTypeSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType) As Boolean
    Function GetOrderType(nSymbolType As enuSymbolType, nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer

    Sub GetOrderTypeSupport(nSymbolType As enuSymbolType, nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(nSymbolType As enuSymbolType, nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    ReadOnly Property NumSupportedAccounts As Integer
    ''' <summary>
    ''' As a default property it reads as oSupport(nSymbolType); GetOrderType and
    ''' GetOrderTypeSupportByIndex pair an index with that same symbol type.
    ''' </summary>
    Default ReadOnly Property NumSupportedOrderTypes(nSymbolType As enuSymbolType) As Integer

    Property DefaultRoute As String
    Property PaperBased As Boolean
    Property AllorNone As Boolean
    Property MaxLeverage As Single

End Interface
