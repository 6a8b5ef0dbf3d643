' Defines what every broker connection implements. This covers connecting and disconnecting,
' subscribing to broker, account, order, notification and position events, and placing, replacing
' and cancelling orders. It also covers closing positions, managing accounts, and reaching the
' open and historical order, confirmation and position collections. Each Advise call returns a
' handle through sHandle that the matching Unadvise call takes, so callers must keep it. Most
' trading and account operations return Boolean success and describe a failure in a ByRef sError.
' CloseManagers is a separate step from Dispose.
Imports System.Runtime.InteropServices

<Guid("2ABAAAA6-6F76-4041-9FEF-43AFBEC808B8")>
Public Interface IBrokerClient
    Inherits IDisposable

    ' connection handling
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String, ByVal sTokenSecret As String, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean ' logon
    Function Disconnect() As Boolean  ' logoff
    ReadOnly Property Connected() As Boolean

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()

    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport

    Sub CloseManagers() ' for closing out any managers prior to broker shutdown

    ' Additions for Juno
    Sub AdviseBrokerEvents(ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    ''' <summary>
    ''' Takes the handle that AdviseBrokerEvents returned; each event kind below uses the same
    ''' advise/unadvise pairing.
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
    Sub UpdateEquityCurve(ByVal sAccountName As String)
    Sub ImportPortfolio(ByVal sDBPath As String)
    Sub ShowNotifications()

    ' required trading functions
    Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean
    ''' <summary>
    ''' Returns False with the reason in sError when the replacement is not accepted.
    ''' </summary>
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Overload without exchange and symbol type, so the symbol is given by name and country only.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Same fields as CancelOrders, but sSymbol is treated as an underlyer rather than the traded
    ''' symbol.
    ''' </summary>
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes the sub-position object itself rather than locating it by account and symbol.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Covers every account, unlike the per-account variants above, so it takes no account name.
    ''' </summary>
    Function CloseAllPositions(ByRef sError As String) As Boolean

    ' account management
    ReadOnly Property PaperBased() As Boolean
    ''' <summary>
    ''' oCommissions is ByRef, so the implementation may replace the caller's commission object.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As Date, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String ' loaded broker (example -- IG) - the master broker
    ReadOnly Property AccountCollection() As IAccountCollection
    ReadOnly Property AllowMultiLegOrders() As Boolean
    ReadOnly Property AllowNaked() As Boolean
    ''' <summary>
    ''' Open and historical records are held in separate collections for confirmations, orders and
    ''' positions; position history uses its own IPositionHistCollection type.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection
    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection
    ReadOnly Property TradePlanManager() As ITradePlanManager

    ' Notifications
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    ''' <summary>
    ''' Clears open notifications for one account and one symbol, fully identified by country,
    ''' exchange and type.
    ''' </summary>
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Returns False with sError describing why the plan is rejected.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' Answers for one symbol at a given periodicity and compression, with the reason returned in
    ''' sError.
    ''' </summary>
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean

    Function SupportedMode(ByVal nMode As enuMode) As Boolean

    ' translation
    ReadOnly Property Country() As String
    ''' <summary>
    ''' Maps the platform's symbol identity (symbol, country, exchange and type) to the string this
    ''' broker uses.
    ''' </summary>
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    ' login properties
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
