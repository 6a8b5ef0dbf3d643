Option Strict On
Imports System.Runtime.InteropServices


''' <summary>
''' The client is IDisposable. Most order and account calls report failure as a False result
''' together with a ByRef sError.
''' </summary>
<Guid("D63D5BB0-0BC9-4CBC-AFDF-2C22F382422B")> _
Public Interface IBrokerClient
    Inherits IDisposable

#Region " Methods "

    ''' <summary>
    ''' bUnrecoverableError and sError are ByRef outputs set alongside the Boolean result. Several
    ''' of Connect's parameters share names with the read-only properties below.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String, ByVal sTokenSecret As String, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean
    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function [EditSettings]() As Boolean
    Function [OrderSupport]() As IOrderSupport
    ''' <summary>
    ''' The order token and the list of orders to submit both come back ByRef.
    ''' </summary>
    Function [PlaceOrder](ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean
    Function [ReplaceOrder](ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function [CancelOrder](ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The shorter overload below omits exchange and symbol type.
    ''' </summary>
    Function [CancelOrders](ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function [CancelOrders](ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    Function [CancelOrdersByUnderlyer](ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function [CancelAllOrdersInAccount](ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' bIgnoreCancelFailure decides whether a failed cancel of pending orders stops the close.
    ''' </summary>
    Function [CloseEntirePosition](ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' A sub-position is passed as the IPosition object rather than as symbol fields.
    ''' </summary>
    Function [CloseSubPosition](ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
  
    Function [CloseAllPositionsInAccount](ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function [CloseLongPositionsInAccount](ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function [CloseShortPositionsInAccount](ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Unlike the methods above, this one takes no account name.
    ''' </summary>
    Function [CloseAllPositions](ByRef sError As String) As Boolean
    '''<summary>Add a new account to this brokerage client</summary>
    '''<param name="sAccountName">account name, must be unique for the brokerage client</param>
    '''<param name="sAccountNumber">user's account number as understood by the broker</param>
    '''<param name="dCash">initial starting cash</param>
    '''<param name="oCommissions">commissions to use in this account</param>
    '''<param name="dMargin">margin percentage</param>
    '''<param name="bDefaultAccount">set this account as the default.  Only one account can be default per brokerage client</param>
    '''<param name="dDate">date this account was created</param>
    '''<param name="sError">error string if a predictable error occured</param>
    '''<returns>true on success, false otherwise</returns>
    Function [AddAccount](ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions,
                          ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As Date, ByRef sError As String) As Boolean
    Function [ResetAccount](ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Unlike the other account calls, this one has no sError output.
    ''' </summary>
    Function [SetDefaultAccount](ByVal sAccountName As String) As Boolean
    Function [DeleteAccount](ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function [DeleteAllAccounts](ByRef sError As String) As Boolean




    '=========================================================================
    ' Destroy the Brokerage client object
    '
    ' This method needs to be called if you obtained a connection object
    ' using "GetBrokerConnection" and are not getting that object frm
    ' the Class Factory.  This call allows you to close all the open
    ' Brokerage Connections without knowing the Connection Objects.
    '
    '=========================================================================
    Sub CloseManagers()

    ''' <summary>
    ''' Each event family has its own Advise and Unadvise pair. The handle returned ByRef here is
    ''' the only way to remove the sink later.
    ''' </summary>
    Sub [AdviseBrokerEvents](ByVal oNotify As IBrokerEventsNotify, ByRef sHandle As String)
    Sub [UnadviseBrokerEvents](ByVal sHandle As String)

    Sub AdviseAccountEvents(ByVal oNotify As IAccountEventsNotify, ByRef sHandle As String)
    Sub UnadviseAccountEvents(ByVal sHandle As String)

    Sub AdviseOrderEvents(ByVal oNotify As IOrderEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderEvents(ByVal sHandle As String)

    Sub AdviseOrderNotificationEvents(ByVal oNotify As IOrderNotificationEventsNotify, ByRef sHandle As String)
    Sub UnadviseOrderNotificationEvents(ByVal sHandle As String)

    Sub AdvisePositionEvents(ByVal oNotify As IPositionEventsNotify, ByRef sHandle As String)
    Sub UnadvisePositionEvents(ByVal sHandle As String)

    '=========================================================================
    ' Import Portfolio: Import Old Table to new Object Model
    '
    ' Console calls this when it does an upgrade
    '
    '=========================================================================
    Sub [ImportPortfolio](ByVal sDBPath As String)

    '''<summary>Show any pending broker notifications for placeorder.
    ''' Shown in blotter by default, but can be overridden by brokers
    '''</summary>
    Sub [ShowNotifications]()

    Function [SupportedMode](ByVal nMode As enuMode) As Boolean

    ''' <summary>
    ''' Open notifications are cleared by account plus the four symbol parts.
    ''' </summary>
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Function [ValidateTradePlan](ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean

    '''<summary>
    '''Sent to force order status synching from brokers on demand 
    '''Call this from analysis control process loop.
    '''<param name="sSymbol"></param>
    '''<param name="sCountry"></param>
    '''<param name="sExchange"></param>
    '''<param name="nSymbolType"></param>
    '''<param name="nPeriodicity"></param>
    '''<param name="nCompression"></param>
    '''</summary>
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    '''<summary>
    ''' Sent to force order status synching from brokers on demand.
    '''Call this from analysis control process loop.
    '''<param name="nPeriodicity"></param>
    '''<param name="nCompression"></param>
    '''</summary>
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>Whether or not a position can safely be closed given the current state of the pending orders.
    '''<param name="sSymbol"></param>
    '''<param name="sCountry"></param>
    '''<param name="sExchange"></param>
    '''<param name="nSymbolType"></param>
    '''<param name="nPeriodicity"></param>
    '''<param name="nCompression"></param>
    ''' </summary>
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The broker's symbol string is derived from the four-part symbol.
    ''' </summary>
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
    Sub UpdateEquityCurve(ByVal sAccountName As String)

#End Region

#Region " Properties "

    '''<summary>name of this brokerage client.  Same as sBroker for CreateChild(ByVal sBrokerName As String, ...)</summary>
    ReadOnly Property Name() As String

    '''<summary>Short string name of broker</summary>
    ReadOnly Property Broker() As String

    '''<summary>Is this a broker-based connection, or a local simulator?</summary>
    ReadOnly Property PaperBased() As Boolean

    '''<summary>Can contain multiple legs, as for spreads or straddles</summary>
    ReadOnly Property AllowMultiLegOrders() As Boolean

    '''<summary>Can be Uncovered or Naked?</summary>
    ReadOnly Property AllowNaked() As Boolean

    ReadOnly Property Connected() As Boolean
    ReadOnly Property [DefaultAccount]() As IAccount
    ReadOnly Property AccountCollection() As IAccountCollection
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ''' <summary>
    ''' Open and historical confirmations and orders are kept in separate collections.
    ''' </summary>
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

    '''<summary>will the broker class want to connect to both a market data host and order/confirmation host?</summary>
    ReadOnly Property UsesSeperateHost() As Boolean

    ''' <summary>
    ''' This flag pairs with ForexSpotCode and ForexContributor, which Connect also receives.
    ''' </summary>
    ReadOnly Property UsesForexTranslation() As Boolean ' indicates whether or not the broker uses Forex or not.
    ''' <summary>
    ''' This is a Single, matching the fMaxLeverage parameter of Connect.
    ''' </summary>
    ReadOnly Property MaxLeverage() As Single

    '''<summary>Forex quotes from the broker use CUR/CUR Pair codes.  For some brokers, though, this is an invalid format
    ''' and instead some other currency code must be used.  For example, CFD's from IG Index use USD/JPY instead of USDJPY
    ''' as any other broker would expect. Return "" if there is no spot code that should be used.
    ''' It should only be valid for Forex Instruments -> i.e SymbolType.Spot</summary>
    ReadOnly Property ForexSpotCode() As String

    '''<summary>Used by IG to specify the countercurrency of a forex quote</summary>
    ReadOnly Property ForexContributor() As String

#End Region

End Interface
