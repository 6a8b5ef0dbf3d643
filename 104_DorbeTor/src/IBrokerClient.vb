' Declares one brokerage connection: connecting and disconnecting, placing, replacing and
' cancelling orders, closing positions, managing accounts, and subscribing listeners to broker,
' account, order, notification and position events. Most operations return a Boolean and pass
' message text back through a ByRef sError string, so callers must read both. Event subscriptions
' come in pairs: each Advise method hands back a handle through its ByRef sHandle, and the
' matching Unadvise method takes that same handle. Because the interface inherits IDisposable,
' whoever owns an instance is responsible for calling Dispose.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID gives the interface a stable identity when it is exposed through COM interop.
''' </summary>
<Guid("76D74467-74D0-44A2-A54B-C5CE50BBC68C")>
Public Interface IBrokerClient
    Inherits IDisposable

    ''' <summary>
    ''' Connect takes the login, host and port, token, timeout and trading settings in one call. Its
    ''' Boolean result reports the outcome, while bUnrecoverableError and sError are ByRef outputs
    ''' written back to the caller.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String,
                     ByVal sTokenSecret As String, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String,
                     ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Disconnect reports only through its Boolean result and has no error text output.
    ''' </summary>
    Function Disconnect() As Boolean

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport

    ''' <summary>
    ''' Unlike most order methods, PlaceOrder has no sError output. It returns sOrderToken ByRef,
    ''' and because aoOrdersToSubmit is ByRef, the callee may assign the caller a different List
    ''' instance rather than only filling the one passed in.
    ''' </summary>
    Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean

    ''' <summary>
    ''' ReplaceOrder and CancelOrder both identify the target order by its order number string.
    ''' </summary>
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean

    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' This CancelOrders overload adds exchange and symbol type to the account, symbol and country
    ''' key that the shorter overload below takes.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' CancelOrdersByUnderlyer takes exactly the same key as the longer CancelOrders overload.
    ''' </summary>
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' CloseEntirePosition keys the position by account, underlyer, country, exchange and symbol
    ''' type, and takes bIgnoreCancelFailure as a separate flag.
    ''' </summary>
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                                 ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' CloseSubPosition takes an IPosition object directly instead of a symbol key.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Function CloseAllPositions(ByRef sError As String) As Boolean

    ''' <summary>
    ''' oCommissions is ByRef, so the callee may replace the caller's ICommissions reference.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean,
                        ByVal dDate As Date, ByRef sError As String) As Boolean

    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' SetDefaultAccount is the only account method here without an sError output; its Boolean is
    ''' its only status.
    ''' </summary>
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    'Paper Trading Brokerage methods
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

    ''' <summary>
    ''' SupportedMode lets a caller test an enuMode value against this client.
    ''' </summary>
    Function SupportedMode(ByVal nMode As enuMode) As Boolean

    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)

    ''' <summary>
    ''' ClearOpenNotifications works on a whole account and symbol key, whereas AddOpenNotification
    ''' adds one IOrderNotification object at a time.
    ''' </summary>
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' ValidateTradePlan follows the same pattern of a Boolean result plus ByRef sError text.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    'IBKR TWS API only
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    'IBKR TWS API only
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef sError As String) As Boolean

    'IBKR TWS API only
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    'IBKR TWS API only
    Sub UpdateEquityCurve(ByVal sAccountName As String)

    ReadOnly Property Name() As String

    ReadOnly Property Broker() As String

    ReadOnly Property PaperBased() As Boolean

    ReadOnly Property AllowMultiLegOrders() As Boolean

    ' in CNTD only
    ReadOnly Property AllowNaked() As Boolean

    ReadOnly Property Connected() As Boolean

    ''' <summary>
    ''' DefaultAccount is read-only here; SetDefaultAccount is the member that takes an account name
    ''' to change the default.
    ''' </summary>
    ReadOnly Property DefaultAccount() As IAccount

    ReadOnly Property AccountCollection() As IAccountCollection

    ''' <summary>
    ''' The Open and Hist collections split orders and confirmations into two IOrderCollection views
    ''' each. Position history uses its own IPositionHistCollection type.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection

    ReadOnly Property OpenOrderCollection() As IOrderCollection

    'CNTD only
    ReadOnly Property HistConfirmationCollection() As IOrderCollection

    ReadOnly Property HistOrderCollection() As IOrderCollection

    ReadOnly Property OpenPositionCollection() As IPositionCollection

    ReadOnly Property HistPositionCollection() As IPositionHistCollection

    ReadOnly Property TradePlanManager() As ITradePlanManager

    ReadOnly Property Country() As String

    ''' <summary>
    ''' UserID, Password, Timeout, Host, Port, ClientID, MaxLeverage, ForexSpotCode and
    ''' ForexContributor have the same names and types as Connect's parameters.
    ''' </summary>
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

End Interface
