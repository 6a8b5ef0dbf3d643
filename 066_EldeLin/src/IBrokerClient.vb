' Contract for one broker connection that places, replaces and cancels orders, closes positions,
' manages accounts and fans out broker, account, order, notification and position events to
' subscribed sinks. Connect takes every connection setting in one call, Disconnect takes none, and
' the interface also inherits IDisposable. Most mutating members report their outcome as a Boolean
' and hand back message text through a ByRef sError argument. Orders, positions and notifications
' are addressed by account name plus symbol, country, exchange and enuSymbolType. The read-only
' properties expose the connection settings and the account, order, position and trade plan
' collections.
Imports System.Runtime.InteropServices
Imports OSDAO

<Guid("B651BE50-5C8A-49CC-914B-BD686726804D")> _
Public Interface IBrokerClient
    Inherits IDisposable

#Region "General Functions"
    ''' <summary>
    ''' Connect reports success as a Boolean and returns two more results by reference:
    ''' bUnrecoverableError, a flag separate from the Boolean result, and sError with message text.
    ''' Its inputs share names with the read-only properties UserID, Password, Host, Port, ClientID,
    ''' Timeout, MaxLeverage, ForexSpotCode and ForexContributor.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String, ByVal sTokenSecret As String, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport
    ''' <summary>
    ''' PlaceOrder returns an order token through ByRef sOrderToken, and aoOrdersToSubmit is also
    ''' ByRef, so the callee may hand back a different List instance rather than only change its
    ''' contents.
    ''' </summary>
    Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean
#End Region '"General Functions"

#Region "Order Management"
    ''' <summary>
    ''' ReplaceOrder and CancelOrder select the target order by its order number string, not by
    ''' symbol keys.
    ''' </summary>
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' This overload takes no exchange or enuSymbolType, so it selects orders by account, symbol
    ''' and country only.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
#End Region '"Order Management"

#Region "Position Management"
    ''' <summary>
    ''' CloseEntirePosition keys the position by sUnderlyer where the cancel members use sSymbol,
    ''' and adds a bIgnoreCancelFailure switch.
    ''' </summary>
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' CloseSubPosition takes a single IPosition object instead of account and symbol keys.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' CloseAllPositions is the only close member with no account argument.
    ''' </summary>
    Function CloseAllPositions(ByRef sError As String) As Boolean
#End Region '"Position Management"

#Region "Account Management"
    ''' <summary>
    ''' oCommissions is passed ByRef, so the callee may replace the caller's ICommissions reference;
    ''' dDate is the only date input among the account members.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As DateTime, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean
#End Region '"Account Management"

#Region "Notification Handlers"
    Sub CloseManagers()

    ''' <summary>
    ''' Each Advise call returns a handle string through ByRef sHandle, and the matching Unadvise
    ''' call takes only that handle, so the caller must keep it to unsubscribe; there are five such
    ''' pairs, one per sink interface.
    ''' </summary>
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
#End Region '"Notification Handlers"

    Sub ImportPortfolio(ByVal sDBPath As String)

    Sub ShowNotifications()
    Function SupportedMode(ByVal nMode As enuMode) As Boolean
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    ''' <summary>
    ''' ClearOpenNotifications uses the same account, symbol, country, exchange and symbol type key
    ''' as the five-argument CancelOrders overload.
    ''' </summary>
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

#Region "Trade Plan Functions"
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    ''' <summary>
    ''' ProcessSymbolPortfolio works on one symbol and ProcessEntirePortfolio on the whole
    ''' portfolio, both at a given periodicity and compression.
    ''' </summary>
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' Returns a Boolean verdict for one symbol at a given timeframe, with explanatory text in
    ''' sError.
    ''' </summary>
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean
#End Region '"Trade Plan Functions"

    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Sub UpdateEquityCurve(ByVal sAccountName As String)

#Region "Properties"
    ''' <summary>
    ''' Every property in this region is ReadOnly, so connection settings can change only through
    ''' members, never through property setters.
    ''' </summary>
    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property AllowMultiLegOrders() As Boolean
    ReadOnly Property AllowNaked() As Boolean
    ReadOnly Property Connected() As Boolean
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property AccountCollection() As IAccountCollection
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection
    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection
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
#End Region '"Properties"
End Interface
