' Contract for one broker connection. It covers connecting and disconnecting, placing, replacing
' and cancelling orders, closing positions and managing accounts. It also exposes the open and
' historical order, confirmation and position collections, together with routes and trade plans.
' Most actions return a Boolean and pass text back through a ByRef sError. Listeners attach
' through the Advise methods; each writes a string handle that the matching Unadvise call takes,
' so callers must keep it. The read-only properties at the end expose connection settings, and
' Dispose comes from IDisposable.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7CFC01FA-9DEC-40E1-ACA2-1EB18C94F346")> _
Public Interface IBrokerClient
    Inherits System.IDisposable

    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String 'Interactive Brokers/TradeStation/OneTick Paper Trading
    ReadOnly Property Country() As String
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property Connected() As Boolean

    <Guid("DCBB841A-595C-4EFB-9363-E91D05C5C1E3")> _
    Structure TypePlaceOrderDetails
        Public sSymbol As String
        Public nSymbolType As enuSymbolType
        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short
        Public OptionContract As IOption
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        Public nOrderTIF As IOrder.enuTimeInForce
        Public sOrderRoute As String
        Public fQuantity As Single
        ''' <summary>
        ''' An order carries all three price fields, and any left unset stay at the Double default
        ''' of 0.
        ''' </summary>
        Public dStopPrice As Double
        Public dLimitPrice As Double
        Public dTrailOffset As Double
        Public dLastPrice As Double
        ''' <summary>
        ''' bTimeTrigger pairs with dTriggerTime; an unset Date field holds Date.MinValue.
        ''' </summary>
        Public bTimeTrigger As Boolean
        Public dTriggerTime As Date
        Public sAccountName As String
        Public bAllOrNone As Boolean
        Public bStopLoss As Boolean
    End Structure

    ''' <summary>
    ''' Takes credentials, host, port, client ID, timeout, maximum leverage and forex codes in one
    ''' call, and passes text back through sError.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, _
    ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, _
    ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, _
    ByRef sError As String) As Boolean

    Function Disconnect() As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport
    ''' <summary>
    ''' PlaceOrder hands back a string through sOrderToken, while ReplaceOrder and CancelOrder name
    ''' an order by sOrderNumber.
    ''' </summary>
    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As IBrokerClient.TypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The two CancelOrders overloads differ in whether exchange and symbol type are passed with
    ''' the symbol; CancelOrdersByUnderlyer takes the same keys as the longer overload.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Only ClosePosition takes bConfirmValues. CloseAllPositionsInAccount takes an account name,
    ''' and the remaining close methods take only sError.
    ''' </summary>
    Function ClosePosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bConfirmValues As Boolean, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositions(ByRef sError As String) As Boolean
    Function CloseShortPositions(ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean

    ''' <summary>
    ''' oCommissions is ByRef, so an implementation may replace the caller's reference.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    Sub CloseManagers()

    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    Sub UnadviseBrokerEvents(ByVal sHandle As String)

    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
    Sub UnadviseAccountEvents(ByVal sHandle As String)

    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderEvents(ByVal sHandle As String)

    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)

    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnadvisePositionEvents(ByVal sHandle As String)

    Sub ImportPortfolio(ByVal sDBPath As String)
    Sub ShowNotifications()
    Function SupportedMode(ByVal nMode As enuMode) As Boolean
    ReadOnly Property AccountCollection() As IAccountCollection
    ReadOnly Property DefaultAccount() As IAccount
    ''' <summary>
    ''' AddOpenNotification takes one IOrderNotification, while ClearOpenNotifications takes an
    ''' account name and the four-part symbol key.
    ''' </summary>
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Open and historical orders and confirmations are four IOrderCollection properties; positions
    ''' use IPositionCollection for open positions and IPositionHistCollection for history.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection
    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection

    ReadOnly Property RouteCollection() As IRouteCollection
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property TradePlanManager() As ITradePlanManager
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    ''' <summary>
    ''' ProcessSymbolPortfolio takes one symbol key plus a timeframe, whereas ProcessEntirePortfolio
    ''' takes only the timeframe.
    ''' </summary>
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Maps the four-part symbol key to a String for this broker.
    ''' </summary>
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ReadOnly Property UserID() As String
    ReadOnly Property Password() As String
    ReadOnly Property Timeout() As Integer
    ReadOnly Property Host() As String
    ReadOnly Property UsesSeperateHost() As Boolean
    ReadOnly Property UsesForexTranslation() As Boolean
    ReadOnly Property MaxLeverage() As Single
    ReadOnly Property Port() As Integer
    ReadOnly Property ClientID() As Integer
    ReadOnly Property ForexSpotCode() As String
    ReadOnly Property ForexContributor() As String
End Interface
