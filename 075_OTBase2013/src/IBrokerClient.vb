Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' The interface inherits IDisposable. Disposal is a separate step from Disconnect and
''' CloseManagers.
''' </summary>
<Guid("F4CBB43A-2F37-49DA-BA3A-A4E385D80796")>
Public Interface IBrokerClient
    Inherits System.IDisposable

    '------------------------------------------------------------------------------
    '   Structures
    '------------------------------------------------------------------------------
    ' 
    <Guid("9DC45747-D430-43B6-99DD-8433E3A7FA1A")> Structure TypePlaceOrderDetails
        ''' <summary>
        ''' The structure is passed ByVal to PlaceOrder and ReplaceOrder, so the broker works on a
        ''' copy and changes to its fields do not come back to the caller. OptionContract is a
        ''' reference, though, so that object stays shared.
        ''' </summary>
        Dim sSymbol As String                   ' Symbol to be traded and from which the order origin
        Dim nSymbolType As enuSymbolType        ' 3 items only: enuEquity, enuExchangeFund, or enuOption
        Dim nPeriodicity As enuPeriodicity      ' The periodicity of the chart to which the order should be linked (usually eDay or eTick)
        Dim nCompression As Short               ' The compression of the chart to which the order should be linked (usually 1)

        Dim OptionContract As IOption           ' An option object with the information needed to trade the option
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim nOrderTIF As IOrder.enuTimeInForce
        Dim sOrderRoute As String               ' The broker route for the order (right now, ignored completely)
        ''' <summary>
        ''' Quantity is Single while prices are Double. Above 16,777,216, not every whole number can
        ''' be held, so very large quantities may round.
        ''' </summary>
        Dim fQuantity As Single
        Dim dStopPrice As Double
        Dim dLimitPrice As Double
        Dim dTrailOffset As Double
        Dim dLastPrice As Double

        Dim bTimeTrigger As Boolean             ' A time trigger order
        Dim dTriggerTime As Date                ' The time at which the order should be sent

        Dim sAccountName As String              ' The trading account associated with the order
        Dim bAllOrNone As Boolean               ' Can the order be partially filled
        Dim bStopLoss As Boolean                ' This is a stopLoss order for an open position
        ''' <summary>
        ''' The single bPctChange flag switches the trail offset, the limit offset and both prices
        ''' to percents at once; they cannot be mixed.
        ''' </summary>
        Dim bPctChange As Boolean               ' Are the trail and limit offsets and the stop and limit prices expressed as percents
    End Structure

    '------------------------------------------------------------------------------
    '   Functions
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByRef sError As String) As Boolean
    Function Disconnect() As Boolean

    Sub ShowAccountInfo()
    Sub ShowPositionInfo()
    Sub ShowOrderInfo()

    '------------------------------------------------------------------------------
    '   Show the settings form
    Function EditSettings() As Boolean

    '------------------------------------------------------------------------------
    '   Obtain broker capabilities interface
    Function OrderSupport() As IOrderSupport

    '------------------------------------------------------------------------------
    '   Core trading functions
    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean
    ''' <summary>
    ''' Replace and cancel identify an order by its number as a string, not by the details
    ''' structure.
    ''' </summary>
    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sError As String) As Boolean
    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' There are two overloads; the shorter one drops the exchange and symbol type from the match.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean

    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean
    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean
    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseLongPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseShortPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllPositions(ByRef sError As String) As Boolean

    '------------------------------------------------------------------------------
    '   Simulation account functions
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean
    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    '------------------------------------------------------------------------------
    '   Close object managers used by this broker (optional)
    Sub CloseManagers()

    '------------------------------------------------------------------------------
    '   Advise / unadvise events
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

    '-------------------------------------------------------------------------------
    '   Show the notifications
    Sub ShowNotifications()

    '------------------------------------------------------------------------------
    '   Support supbroker mode
    Function SupportedMode(ByVal nMode As enuMode) As Boolean

    '---------------------------------------------------------------------------------
    '   Force the broker to add an open notification 
    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)

    '---------------------------------------------------------------------------------
    '   Force the broker to clear all its open notifications (for a particular account and symbol)
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    '-----------------------------------------------------------------------------------
    '   Trade plan core functions
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The single-symbol and whole-portfolio calls both take a periodicity and compression, so a
    ''' trade plan is processed for one chart timeframe at a time.
    ''' </summary>
    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    '------------------------------------------------------------------------------
    '   Is it safe to close a position?
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean

    ' Gets the OT Symbols List Broker Symbol
    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

    '------------------------------------------------------------------------------
    '   Properties
    '------------------------------------------------------------------------------
    ReadOnly Property Name() As String
    ReadOnly Property Broker() As String
    ReadOnly Property PaperBased() As Boolean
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

    '-----------------------------------------------------------------------------
    '   Logon credentials
    '------------------------------------------------------------------------------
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
