' Contract for one broker connection. It connects and disconnects, places, replaces and cancels
' orders, closes positions, manages accounts, and exposes the order, position and account
' collections it keeps. Most operations return a Boolean and put a message in a ByRef sError, so
' callers check the result before relying on other outputs. Listeners are registered through
' Advise calls that return a string handle, and that handle is the only thing the matching
' Unadvise call takes. Order details travel as one TypePlaceOrderDetails value, used by both
' PlaceOrder and ReplaceOrder.
Imports System.Runtime.InteropServices

<Guid("9BF4E46D-1E89-4D96-A67E-D4FB31E8867A")> Public Interface IBrokerClient
    Inherits IDisposable

    '-----------------------------------------------------------------------------
    'Order details passed when placing or replacing an order
    '-----------------------------------------------------------------------------
    <Guid("761582DC-380D-48CE-9AC1-137E1DBF49E2")> Structure TypePlaceOrderDetails
        Dim sSymbol As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        ''' <summary>
        ''' The structure is passed ByVal, so the callee gets its own copy of these fields.
        ''' OptionContract, however, is an interface reference, so the IOption object itself is
        ''' shared rather than copied.
        ''' </summary>
        Dim OptionContract As IOption
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim nOrderTIF As IOrder.enuTimeInForce
        Dim sOrderRoute As String
        ''' <summary>
        ''' Quantity is Single while the prices are Double, so fractional quantities fit but keep
        ''' only about seven significant digits.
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

    'Connection
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String,
        ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer,
        ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String,
        ByRef sError As String) As Boolean
    Function Disconnect() As Boolean

    'Display
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean

    'Orders
    Function OrderSupport() As IOrderSupport
    ''' <summary>
    ''' PlaceOrder returns an identifier through sOrderToken and has no sError output. ReplaceOrder
    ''' and CancelOrder instead take an sOrderNumber.
    ''' </summary>
    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' This overload leaves out exchange and symbol type, so it can narrow only by account, symbol
    ''' and country.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
        ByRef sError As String) As Boolean
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    'Positions
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String,
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean,
        ByRef sError As String) As Boolean
    ''' <summary>
    ''' CloseSubPosition acts on a single IPosition object; the other close methods select positions
    ''' by account or symbol strings.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' CloseAllPositions takes no account name, unlike the three InAccount variants.
    ''' </summary>
    Function CloseAllPositions(ByRef sError As String) As Boolean

    'Accounts
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double,
        ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean,
        ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean
    Sub CloseManagers()

    'Event subscriptions
    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    ''' <summary>
    ''' Each of the five event kinds has its own Advise and Unadvise pair, and the handle from an
    ''' Advise goes back to the Unadvise of the same kind.
    ''' </summary>
    Sub UnadviseBrokerEvents(ByVal sHandle As String)
    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
    Sub UnadviseAccountEvents(ByVal sHandle As String)
    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderEvents(ByVal sHandle As String)
    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)
    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnadvisePositionEvents(ByVal sHandle As String)

    'Portfolio and notifications
    Sub ImportPortfolio(ByVal sDBPath As String)
    Sub ShowNotifications()
    Function SupportedMode(ByVal nMode As enuMode) As Boolean
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String,
        ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
        ByRef sError As String) As Boolean
    ''' <summary>
    ''' Maps a symbol, country, exchange and type to a single string returned by the client.
    ''' </summary>
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType) As String

    'Broker attributes
    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property AllowNaked() As Boolean
    ReadOnly Property Connected() As Boolean

    'Collections
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property AccountCollection() As IAccountCollection
    ''' <summary>
    ''' Confirmations, orders and positions each come as an Open and a Hist collection. Position
    ''' history uses IPositionHistCollection rather than IPositionCollection.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection
    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection
    ReadOnly Property TradePlanManager() As ITradePlanManager

    'Connection settings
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
