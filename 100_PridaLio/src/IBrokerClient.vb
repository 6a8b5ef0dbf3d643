' Describes one broker connection. Connect takes credentials, host, port, client id, timeout,
' leverage and forex settings; many other operations return Boolean with text in a ByRef sError.
' Orders are placed, replaced and cancelled by order number or by account and symbol, positions
' are closed singly, by side, by account or all together, and accounts are added, reset and
' deleted. Order, confirmation, position, account and trade plan state is read through collection
' properties, and listeners subscribe through Advise methods that return a handle for the matching
' Unadvise.
Option Explicit On

Imports System.Runtime.InteropServices

Imports PridaLio.IOrder

''' <summary>
''' The Guid fixes the COM identity of this interface, and IDisposable makes every client
''' disposable.
''' </summary>
<Runtime.InteropServices.Guid("181A6DD5-69C3-4719-B945-050CB7F44F66")>
Public Interface IBrokerClient
  Inherits IDisposable

  'Interface Methods:
  '-----------------------------------------------------------------------------

  Function Connect(ByVal sUserID As String,
                   ByVal sPassword As String,
                   ByVal sBrokerName As String,
                   ByVal sHost As String,
                   ByVal nPort As Integer,
                   ByVal nClientID As Integer,
                   ByVal nTimeout As Integer,
                   ByVal fMaxLeverage As Single,
                   ByVal sForexSpotCode As String,
                   ByVal sForexContributor As String,
                   ByRef sError As String) As Boolean

  ''' <summary>
  ''' Disconnect reports only a Boolean, with no error text parameter.
  ''' </summary>
  Function Disconnect() As Boolean
  Sub ShowAccountInfo()
  Sub ShowPositionInfo()
  Sub ShowOrderInfo()
  Function EditSettings() As Boolean

  Function OrderSupport() As IOrderSupport
  ''' <summary>
  ''' PlaceOrder hands back an sOrderToken and has no sError, whereas ReplaceOrder and CancelOrder
  ''' identify their order by an sOrderNumber string and do return error text.
  ''' </summary>
  Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean
  Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
  Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
  ''' <summary>
  ''' The two CancelOrders overloads differ in whether exchange and symbol type narrow the symbol;
  ''' VB chooses between them by the arguments passed.
  ''' </summary>
  Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
  Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
  ''' <summary>
  ''' Its parameters match the first CancelOrders overload exactly, so it needs its own name: an
  ''' overload differing only in meaning would not compile.
  ''' </summary>
  Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
  Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

  ''' <summary>
  ''' Keyed by sUnderlyer and symbol parts rather than by an IPosition, unlike CloseSubPosition
  ''' below.
  ''' </summary>
  Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
  Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
  Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
  Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
  Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
  Function CloseAllPositions(ByRef sError As String) As Boolean

  ''' <summary>
  ''' oCommissions is ByRef, so an implementation may assign a different ICommissions object to the
  ''' caller's variable; callers must not assume their reference is unchanged after the call.
  ''' </summary>
  Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
  Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
  ''' <summary>
  ''' Unlike the other account methods, SetDefaultAccount returns no error text.
  ''' </summary>
  Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
  Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
  Function DeleteAllAccounts(ByRef sError As String) As Boolean

  Sub CloseManagers()

  ''' <summary>
  ''' Each Advise call fills sHandle, and the matching Unadvise takes only that handle, so a caller
  ''' that loses it cannot stop the callbacks through this interface; the five pairs cover broker,
  ''' account, order, notification and position events.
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

  Function SupportedMode(ByVal nMode As enuMode) As Boolean

  ''' <summary>
  ''' Notifications are added one object at a time but cleared by account and symbol parts together.
  ''' </summary>
  Sub AddOpenNotification(ByVal oNotification As IOrderNotification)
  Sub ClearOpenNotifications(ByVal sAccountName As String,
                             ByVal sSymbol As String,
                             ByVal sCountry As String,
                             ByVal sExchange As String,
                             ByVal nSymbolType As enuSymbolType)
  Function ValidateTradePlan(ByVal oTradePlan As ITradePlan,
                             ByRef sError As String) As Boolean
  ''' <summary>
  ''' ProcessSymbolPortfolio works on one symbol at a timeframe, ProcessEntirePortfolio on the whole
  ''' portfolio at a timeframe.
  ''' </summary>
  Sub ProcessSymbolPortfolio(ByVal sSymbol As String,
                             ByVal sCountry As String,
                             ByVal sExchange As String,
                             ByVal nSymbolType As enuSymbolType,
                             ByVal nPeriodicity As enuPeriodicity,
                             ByVal nCompression As Int16)
  Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity,
                             ByVal nCompression As Int16)
  ''' <summary>
  ''' Takes the same symbol and timeframe keys as ProcessSymbolPortfolio and adds error text.
  ''' </summary>
  Function SafeToClosePosition(ByVal sSymbol As String,
                               ByVal sCountry As String,
                               ByVal sExchange As String,
                               ByVal nSymbolType As enuSymbolType,
                               ByVal nPeriodicity As enuPeriodicity,
                               ByVal nCompression As Int16,
                               ByRef sError As String) As Boolean


  '===============================================================================
  '=  Part of the interface to plugin broker managers.  Not all brokers        
  '-------------------------------------------------------------------------------
  Function GetBrokerSymbol(ByVal sSymbol As String,
                           ByVal sCountry As String,
                           ByVal sExchange As String,
                           ByVal nSymbolType As enuSymbolType) As String


  'Interface Properties:
  '-----------------------------------------------------------------------------

  ReadOnly Property Name As String
  ReadOnly Property Broker As String
  ReadOnly Property PaperBased As Boolean
  ReadOnly Property AllowNaked As Boolean
  ReadOnly Property Connected As Boolean
  ReadOnly Property DefaultAccount As IAccount

  ''' <summary>
  ''' Open and historical orders and confirmations share IOrderCollection, while historical
  ''' positions use a separate IPositionHistCollection type.
  ''' </summary>
  ReadOnly Property AccountCollection As IAccountCollection
  ReadOnly Property OpenConfirmationCollection As IOrderCollection
  ReadOnly Property OpenOrderCollection As IOrderCollection
  ReadOnly Property HistConfirmationCollection As IOrderCollection
  ReadOnly Property HistOrderCollection As IOrderCollection
  ReadOnly Property OpenPositionCollection As IPositionCollection
  ReadOnly Property HistPositionCollection As IPositionHistCollection
  ReadOnly Property TradePlanManager As ITradePlanManager

  ReadOnly Property Country As String
  ''' <summary>
  ''' UserID, Password, Timeout, Host, Port, ClientID, MaxLeverage, ForexSpotCode and
  ''' ForexContributor share names and types with Connect's parameters.
  ''' </summary>
  ReadOnly Property UserID As String
  ReadOnly Property Password As String
  ReadOnly Property Timeout As Integer
  ReadOnly Property Host As String
  ReadOnly Property Port As Integer
  ReadOnly Property ClientID As Integer
  ReadOnly Property UsesSeperateHost As Boolean
  ReadOnly Property UsesForexTranslation As Boolean
  ReadOnly Property MaxLeverage As Single
  ReadOnly Property ForexSpotCode As String
  ReadOnly Property ForexContributor As String

End Interface
