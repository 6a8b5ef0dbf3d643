' Defines one broker connection. A client connects with credentials and host settings, then
' accepts CTypePlaceOrderDetails for new or replacement orders, cancels orders, and closes
' positions at several scopes. It exposes accounts, orders, confirmations, positions and trade
' plans as collections. Observers subscribe through Advise methods that return a string handle,
' which the matching Unadvise method needs. Most actions that can fail report through a Boolean
' result and a ByRef error string, and the client is disposable.
Option Explicit On
Option Strict On

Imports System.Collections.Generic

<System.Runtime.InteropServices.Guid("A87048E0-965A-4F8F-A1A0-A8538A853E6B")> Public Interface IBrokerClient
    Inherits IDisposable

    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean ' See if this the Paper Broker it was built with
    ReadOnly Property AllowMultiLegOrders() As Boolean
    ReadOnly Property AllowNaked() As Boolean

    ''' <summary>
    ''' The sixteen parameters cover credentials, host, port, client id, token pair, timeout,
    ''' leverage, forex settings, primary exchange and default currency. The last two are outputs,
    ''' so pass variables for bUnrecoverableError and sError to read what the connect reported.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal sToken As String, ByVal sTokenSecret As String, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByVal sPrimaryExchange As String, ByVal sDefaultCurrency As String, ByRef bUnrecoverableError As Boolean, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean
    ReadOnly Property Connected() As Boolean

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()
    Function EditSettings() As Boolean


    Function OrderSupport() As IOrderSupport
    ''' <summary>
    ''' Returns an order token through sOrderToken and the orders to submit through
    ''' aoOrdersToSubmit. That list is passed ByRef, so the implementation may replace the caller's
    ''' list rather than fill it.
    ''' </summary>
    Function PlaceOrder(ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sOrderToken As String, ByRef aoOrdersToSubmit As List(Of ITradePlanOrder)) As Boolean
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal oOrderDetails As CTypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Two overloads share this name: this one also narrows by exchange and symbol type, while the
    ''' next matches on symbol and country only. Visual Basic picks between them by the arguments
    ''' supplied.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean
    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Names the position by underlyer rather than symbol, and takes an input flag,
    ''' bIgnoreCancelFailure, next to the usual ByRef sError.
    ''' </summary>
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Works from an IPosition object rather than from names, unlike the other close methods.
    ''' </summary>
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean

    ''' <summary>
    ''' oCommissions is passed ByRef, so the implementation may hand a different ICommissions object
    ''' back to the caller.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByVal dDate As Date, ByRef sError As String) As Boolean        ' FOR PAPER BROKEER ONLY
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean      ' FOR PAPER BROKEER ONLY
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean      ' FOR PAPER BROKEER ONLY
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean     ' FOR PAPER BROKEER ONLY
    Function DeleteAllAccounts(ByRef sError As String) As Boolean     ' FOR PAPER BROKEER ONLY

    Sub CloseManagers()

    ''' <summary>
    ''' Each Advise method returns a handle through ByRef sHandle, and the matching Unadvise takes
    ''' only that handle. A subscriber must keep the handle to stop its callbacks.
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

    Sub ImportPortfolio(ByVal sDBPath As String)    ' FOR PAPER BROKEER ONLY

    Sub ShowNotifications()


    ''***
    '' Only Actively Managing brokerages support this due to the necessity for Order Confirmations

    Function SupportedMode(ByVal nMode As enuMode) As Boolean   ' FOR PAPER BROKEER ONLY

    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)   ' FOR PAPER BROKEER ONLY

    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Checks an ITradePlan and returns a Boolean, with any message in sError.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean

    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean


    ''' <summary>
    ''' Takes the program's four-part symbol identity and returns a single string for this broker.
    ''' </summary>
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    Sub UpdateEquityCurve(ByVal sAccountName As String)

    ''** Properties **
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property AccountCollection() As IAccountCollection


    ''' <summary>
    ''' Open and historical orders and confirmations are four separate IOrderCollection objects,
    ''' while open and historical positions use two different collection interfaces.
    ''' </summary>
    ReadOnly Property OpenConfirmationCollection() As IOrderCollection
    ReadOnly Property OpenOrderCollection() As IOrderCollection
    ReadOnly Property HistConfirmationCollection() As IOrderCollection
    ReadOnly Property HistOrderCollection() As IOrderCollection

    ReadOnly Property OpenPositionCollection() As IPositionCollection
    ReadOnly Property HistPositionCollection() As IPositionHistCollection

    ReadOnly Property TradePlanManager() As ITradePlanManager


    ''** Data Members **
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
