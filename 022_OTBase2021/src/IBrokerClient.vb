' Defines the COM-visible contract for one broker connection. Connect takes every login, host and
' trading setting in one call. The order, cancel, close and account members then act through the
' client, and its state is read through the read-only collection and setting properties. Most
' actions return a Boolean with error text passed out ByRef, so callers read both. Listeners
' attach through paired Advise and Unadvise calls linked only by a string handle. Because the
' interface inherits IDisposable, every implementer must also supply Dispose.
Imports System.Runtime.InteropServices

''' <summary>
''' COM clients identify this interface by the GUID below, so it has to stay fixed for as long as
''' compiled clients use it.
''' </summary>
<GuidAttribute("0D5112B4-8851-4E34-AD33-9B9D12DAA592")> _
Public Interface IBrokerClient
    Inherits IDisposable

    ''' <summary>
    ''' Besides its Boolean, Connect passes back two results ByRef: sError for the message and
    ''' bUnrecoverableError, which the caller can test before deciding to try again. The port,
    ''' client ID and timeout are plain Integers, and this contract sets no range for them.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, _
                     ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, _
                     ByVal sToken As String, ByVal sTokenSecret As String, _
                     ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, _
                     ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, _
                     ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean
    Function OrderSupport() As IOrderSupport
    ''' <summary>
    ''' PlaceOrder reports no error text. Instead it passes back the order token and the list of
    ''' trade-plan orders to submit, both ByRef, so the caller must supply variables for them.
    ''' </summary>
    Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The two CancelOrders overloads are told apart only by their parameter lists: a call without
    ''' sExchange and nSymbolType binds to the shorter one below.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean 'does not alert toolkit
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean 'ex: cancel all orders involved with CRM
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' bIgnoreCancelFailure has no ByVal keyword, but VB passes it by value all the same.
    ''' </summary>
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean ' ex: close all of CRM
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean ' would pop the cover on one option contract
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean
    ''' <summary>
    ''' oCommissions is ByRef, so an implementation may assign a different object to the caller's
    ''' variable. sAccountNumber has no keyword and is passed by value.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As Date, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean
    Sub CloseManagers()
    ''' <summary>
    ''' Each Advise call hands back sHandle, and the matching Unadvise takes only that string, so a
    ''' caller has to keep the handle to detach its listener later.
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
    Sub ImportPortfolio(ByVal sDBPath As String)
    Sub ShowNotifications()
    Function SupportedMode(nMode As enuMode) As Boolean
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function ValidateTradePlan(oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' SafeToClosePosition takes a full symbol key plus a timeframe, unlike the account-based close
    ''' calls, and returns its explanation through sError ByRef.
    ''' </summary>
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Sub UpdateEquityCurve(ByVal sAccountName As String)

    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean
    ReadOnly Property AllowMultiLegOrders As Boolean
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

    ''' <summary>
    ''' These read-only members share their names with Connect's parameters. This contract gives no
    ''' setter for them.
    ''' </summary>
    ReadOnly Property Country() As String
    ReadOnly Property UserID() As String
    ReadOnly Property Password() As String
    ReadOnly Property Timeout() As Integer
    ReadOnly Property Host() As String
    ReadOnly Property Port() As Integer
    ReadOnly Property ClientID() As Integer

    ReadOnly Property UsesSeperateHost As Boolean

    ReadOnly Property UsesForexTranslation As Boolean ' Is Forex Going Through Broker, Converting to Primary Currency
    ''' <summary>
    ''' MaxLeverage is a Single, the same type as Connect's fMaxLeverage parameter.
    ''' </summary>
    ReadOnly Property MaxLeverage As Single
    ReadOnly Property ForexSpotCode As String
    ReadOnly Property ForexContributor As String

End Interface
