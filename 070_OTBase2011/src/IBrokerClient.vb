' Declares one broker connection: connecting and disconnecting, placing, replacing and cancelling
' orders, closing positions, managing accounts, and registering event sinks. An order is described
' by a TypePlaceOrderDetails value; a placed order comes back as a token, and later calls name
' orders by number. Accounts, orders, confirmations, positions, routes and trade plans are exposed
' as collection objects, and many actions report back through a Boolean result plus a ByRef
' sError. Symbols are usually identified by symbol, country, exchange and symbol type.
Option Strict Off
Option Explicit On 

Imports System

<System.Runtime.InteropServices.Guid("095B6798-FC42-4592-973E-61A9116C70BF")> _
Public Interface IBrokerClient

    Inherits IDisposable

#Region " TypePlaceOrderDetails "

    ''' <summary>
    ''' Passed ByVal, this structure reaches PlaceOrder and ReplaceOrder as a copy, so field changes
    ''' the callee makes are not seen by the caller.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("0BB82160-D847-40E3-966A-3DD4BE432651")> _
    Structure TypePlaceOrderDetails

        Dim sSymbol As String

        Dim nSymbolType As enuSymbolType

        Dim nPeriodicity As enuPeriodicity

        Dim nCompression As Short

        Dim OptionContract As IOption

        Dim nOrderAction As IOrder.enuOrderAction

        Dim nOrderType As IOrder.enuOrderType

        Dim nOrderTIF As IOrder.enuTimeInForce

        Dim sOrderRoute As String

        ''' <summary>
        ''' Quantity is a Single while prices are Double, so quantities keep only about seven
        ''' significant digits: 16777217 stored as a Single becomes 16777216.
        ''' </summary>
        Dim fQuantity As Single

        Dim dStopPrice As Double

        Dim dLimitPrice As Double

        Dim dTrailOffset As Double

        Dim dLastPrice As Double

        Dim bTimeTrigger As Boolean

        Dim dTriggerTime As Date

        Dim sAccountName As String

        Dim bAllOrNone As Boolean

        Dim bStopLoss As Boolean

        Dim bPctChange As Boolean

    End Structure

#End Region 'TypePlaceOrderDetails

#Region " Methods "

    ''' <summary>
    ''' The Boolean result and the ByRef sError are the only ways this call reports back; the
    ''' read-only properties UserID, Password, Host, Port, ClientID, Timeout, MaxLeverage,
    ''' ForexSpotCode and ForexContributor have the same names and types as these arguments.
    ''' </summary>
    Function Connect(ByVal sUserID As String, _
     ByVal sPassword As String, _
     ByVal sBrokerName As String, _
     ByVal sHost As String, _
     ByVal nPort As Integer, _
     ByVal nClientID As Integer, _
     ByVal nTimeout As Integer, _
     ByVal fMaxLeverage As Single, _
     ByVal sForexSpotCode As String, _
     ByVal sForexContributor As String, _
     ByRef sError As String) As Boolean

    Function Disconnect() As Boolean

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport

    ''' <summary>
    ''' Unlike the calls around it, PlaceOrder has no sError; the order comes back as sOrderToken,
    ''' while ReplaceOrder and CancelOrder take an sOrderNumber.
    ''' </summary>
    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, _
     ByRef sOrderToken As String) As Boolean

    Function ReplaceOrder(ByVal sOrderNumber As String, _
     ByVal tOrderDetails As TypePlaceOrderDetails, _
     ByRef sError As String) As Boolean

    Function CancelOrder(ByVal sOrderNumber As String, _
     ByRef sError As String) As Boolean

    ''' <summary>
    ''' This and the next CancelOrders are overloads told apart by argument count: six arguments
    ''' here, four in the next, which leaves out exchange and symbol type.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByRef sError As String) As Boolean

    Function CancelOrders(ByVal sAccountName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByRef sError As String) As Boolean

    ''' <summary>
    ''' Its parameter list is identical to the six-argument CancelOrders, so it cannot be declared
    ''' as another overload of that name.
    ''' </summary>
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByRef sError As String) As Boolean

    Function CancelAllOrdersInAccount(ByVal sAccountName As String, _
     ByRef sError As String) As Boolean

    Function ClosePosition(ByVal sAccountName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal bConfirmValues As Boolean, _
     ByRef sError As String) As Boolean

    Function CloseAllPositionsInAccount(ByVal sAccountName As String, _
     ByRef sError As String) As Boolean

    ''' <summary>
    ''' CloseLongPositions, CloseShortPositions and CloseAllPositions take no account or symbol, so
    ''' the caller cannot narrow which positions they cover.
    ''' </summary>
    Function CloseLongPositions(ByRef sError As String) As Boolean

    Function CloseShortPositions(ByRef sError As String) As Boolean

    Function CloseAllPositions(ByRef sError As String) As Boolean

    ''' <summary>
    ''' oCommissions is ByRef, so the implementation may replace the caller's ICommissions
    ''' reference, not only change the object it points to.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, _
     ByVal sAccountNumber As String, _
     ByVal dCash As Double, _
     ByRef oCommissions As ICommissions, _
     ByVal dMargin As Double, _
     ByVal bDefaultAccount As Boolean, _
     ByRef sError As String) As Boolean

    Function ResetAccount(ByVal sAccountName As String, _
     ByRef sError As String) As Boolean

    Function SetDefaultAccount(sAccountName As String) As Boolean

    Function DeleteAccount(ByVal sAccountName As String, _
     ByRef sError As String) As Boolean

    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    'The following methods are mosty for brokers created in the Broker Maker app that use the base OTAPI broker file

    Sub CloseManagers()

    ''' <summary>
    ''' The sHandle written here is what UnadviseBrokerEvents takes back; each of the five Advise
    ''' methods pairs with its Unadvise method in the same way.
    ''' </summary>
    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, _
     ByRef sHandle As String)

    Sub UnadviseBrokerEvents(ByVal sHandle As String)

    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, _
     ByRef sHandle As String)

    Sub UnadviseAccountEvents(ByVal sHandle As String)

    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, _
     ByRef sHandle As String)

    Sub UnadviseOrderEvents(ByVal sHandle As String)

    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, _
     ByRef sHandle As String)

    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)

    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, _
     ByRef sHandle As String)

    Sub UnadvisePositionEvents(ByVal sHandle As String)

    Sub ImportPortfolio(ByVal sDBPath As String)

    Sub ShowNotifications()

    Function SupportedMode(ByVal nMode As enuMode) As Boolean

    'The above methods are mosty for brokers created in the Broker Maker app that use the base OTAPI broker file

    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)

    Sub ClearOpenNotifications(ByVal sAccountName As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType)

    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, _
     ByRef sError As String) As Boolean

    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short)

    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short)

    Function SafeToClosePosition(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByRef sError As String) As Boolean

    Function GetBrokerSymbol(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType) As String

#End Region 'Methods

#Region " Properties "

    ReadOnly Property Name() As String

    ReadOnly Property Broker() As String

    ReadOnly Property PaperBased() As Boolean

    ReadOnly Property Connected() As Boolean

    ReadOnly Property DefaultAccount() As IAccount

    ReadOnly Property DefaultRoute() As IRoute

    ReadOnly Property AccountCollection() As IAccountCollection

    ''' <summary>
    ''' Confirmations and orders, open and historical, all use IOrderCollection, but historical
    ''' positions use IPositionHistCollection, a different type from open positions.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection

    ReadOnly Property OpenOrderCollection() As IOrderCollection

    ReadOnly Property HistConfirmationCollection() As IOrderCollection

    ReadOnly Property HistOrderCollection() As IOrderCollection

    ReadOnly Property OpenPositionCollection() As IPositionCollection

    ReadOnly Property HistPositionCollection() As IPositionHistCollection

    ReadOnly Property RouteCollection() As IRouteCollection

    ReadOnly Property TradePlanManager() As ITradePlanManager

    ReadOnly Property Country() As String

    ReadOnly Property UserID() As String

    ReadOnly Property Password() As String

    ReadOnly Property Timeout() As Integer

    ReadOnly Property Host() As String

    ReadOnly Property Port() As Integer

    ReadOnly Property ClientID() As Integer

    ReadOnly Property UsesSeperateHost() As Boolean

    ReadOnly Property UsesForexTranslation() As Boolean

    ReadOnly Property MaxLeverage() As Single

    ReadOnly Property ForexSpotCode() As String

    ReadOnly Property ForexContributor() As String

#End Region 'Properties

End Interface
