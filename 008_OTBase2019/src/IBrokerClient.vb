' Defines one broker connection. It connects and disconnects, and it exposes the account, order,
' confirmation and position collections. It places, replaces and cancels orders and closes
' positions, and most of these actions return a Boolean with failure text in a ByRef sError.
' Callers subscribe to broker, account, order, notification and position events through Advise
' calls that return a handle, which they later pass to the matching Unadvise. Account creation,
' reset and deletion, equity-curve updates and portfolio processing also go through it.
Option Explicit On

Imports System.Runtime.InteropServices


''' <summary>
''' Inheriting IDisposable lets holders release it through Dispose or a Using block.
''' </summary>
<Guid("522D43EE-7B98-417A-B5E1-FC12FEF7E6B4")>
Public Interface IBrokerClient
    Inherits IDisposable

    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String

    ''' <summary>
    ''' Read-only capability flags that callers can check before offering paper trading, multi-leg
    ''' orders or naked positions.
    ''' </summary>
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property AllowMultiLegOrders() As Boolean
    ReadOnly Property AllowNaked() As Boolean

    ReadOnly Property Connected() As Boolean

    ''' <summary>
    ''' Connect takes credentials, endpoint, client ID, token pair, timeout, leverage, forex and
    ''' exchange settings in a single call. Besides the Boolean result, it sets bUnrecoverableError
    ''' and sError ByRef, so the caller gets both a failure flag and a message.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String,
                     ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String, ByVal sTokenSecret As String,
                     ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String,
                     ByVal sPrimaryExchange As String,
                     ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean


    '
    '   Trading Account Management Properties
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()

    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport

    ''' <summary>
    ''' The client's own default account sits beside AccountCollection, which has a DefaultAccount
    ''' property of its own.
    ''' </summary>
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property AccountCollection() As IAccountCollection

    ''' <summary>
    ''' Open and historical orders and confirmations are exposed as four separate IOrderCollection
    ''' instances.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection

    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection

    '
    '   Trader Plan Management Properties
    ReadOnly Property TradePlanManager() As ITradePlanManager


    ''' <summary>
    ''' Besides the Boolean result, PlaceOrder returns an order token and a list of trade-plan
    ''' orders ByRef.
    ''' </summary>
    Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean

    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' CancelOrders is overloaded. This form narrows by exchange and symbol type; the next narrows
    ''' only by account, symbol and country.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String,
                                 ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                                 ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Acts on a single IPosition object instead of a symbol identified by strings.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean


    ''' <summary>
    ''' oCommissions is passed ByRef, so the implementation may replace the caller's reference.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As Date, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    Sub CloseManagers()

    '
    '   Manange broker events
    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    Sub UnadviseBrokerEvents(ByVal sHandle As String)


    '
    '   Event Advise/Unadvise
    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
    Sub UnadviseAccountEvents(ByVal sHandle As String)

    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderEvents(ByVal sHandle As String)

    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)

    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnadvisePositionEvents(ByVal sHandle As String)

    Sub ImportPortfolio(ByVal sDBPath As String)

    '
    '   Trading Notifications 
    Sub ShowNotifications()

    ''' <summary>
    ''' Reports whether this client handles the given enuMode.
    ''' </summary>
    Function SupportedMode(ByVal nMode As enuMode) As Boolean

    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)

    ''' <summary>
    ''' Targets one account and one symbol, identified by the symbol, country, exchange and type
    ''' quartet used throughout this interface.
    ''' </summary>
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    '
    '   Validate trade plans
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean

    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ' Check if a position is safe to close
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean

    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    Sub UpdateEquityCurve(ByVal sAccountName As String)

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
End Interface
