' Declares the contracts shared across the trading program: accounts and their transactions,
' alerts, analysis results, broker clients and their manager, commissions, real-time data access,
' and the "easy setup" colour grids. Each public interface except IChartTemplate,
' IChartTemplateManager and ICommissions carries a fixed Guid attribute from
' System.Runtime.InteropServices, so its identity stays the same when exposed through interop.
' IBrokerManager is the top object: it hands out the broker client collection and the alert,
' analyze, trade-plan and data managers. Each IBrokerClient owns an IAccountCollection and the
' order and position collections. Listeners implement the *Notify interfaces, register through
' Advise calls that return a string handle, and pass that same handle back to the matching
' Unadvise call.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO
#Region " Active Trader Interfaces "
''' <summary>
''' One trading account with balances, permissions, a commission schedule and a list of cash
''' transactions. Inheriting IComparable means every implementation must supply CompareTo, so
''' accounts can be sorted with the standard list and array sort methods. The enums and structure
''' below are nested, so callers write IAccount.enuAccountType and IAccount.TypeAccountTransaction.
''' </summary>
<Guid("A1D6B0DE-730B-4EAA-95F0-624FB1C2708B")> _
Public Interface IAccount
    Inherits IComparable

#Region " Enumerations "

    ''' <summary>
    ''' Numbering starts at 1, so an unset field of this type holds 0 and matches no named member.
    ''' Test for that value rather than assume a default of cash. The same holds for the two enums
    ''' that follow.
    ''' </summary>
    <Guid("1F15465D-DA5B-4269-B231-C2E6931D04E5")> _
    Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    ''' <summary>
    ''' Sets what kind of entry a TypeAccountTransaction records. It is passed to AddTransaction and
    ''' EditTransaction.
    ''' </summary>
    <Guid("3DDEF0EE-0AEF-454C-9114-385AA758FF05")> _
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    ''' <summary>
    ''' As with the other enums here, 0 is not a named value.
    ''' </summary>
    <Guid("34010865-DC00-4029-B1F9-EF95731AD06D")> _
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

#End Region

#Region " Structures "

    ''' <summary>
    ''' A single cash entry on the account. Because it is a Structure, Transaction(n) and
    ''' Transactions() hand back copies, so changing a field on a returned value leaves the account
    ''' unchanged. Use EditTransaction to change a stored entry.
    ''' </summary>
    <Guid("2B49FBA0-5EDF-48FE-B0C9-3C4A0DED7384")> _
    Structure TypeAccountTransaction
        ''' <summary>
        ''' The field itself stores a parsed DateTime and has no text format. The note applies to
        ''' the text the date is read from before it is stored here.
        ''' </summary>
        Dim dTransDate As DateTime 'the source format should be YYYYMMDD
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        ''' <summary>
        ''' When this structure is marshalled to unmanaged code, the memo crosses as a BSTR rather
        ''' than as a character pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String
    End Structure

#End Region

#Region " Methods "

    ''' <summary>
    ''' Clone returns a new IAccount. CopyProperties fills this existing instance from another
    ''' account. Use CopyProperties when other objects already hold a reference to this instance and
    ''' must see the new values.
    ''' </summary>
    Function Clone() As IAccount

    Sub CopyProperties(ByVal oAccountSource As IAccount)

    ''' <summary>
    ''' ToBinary and FromBinary form a pair. FromBinary must read exactly the fields, in the same
    ''' order and types, that ToBinary wrote. Adding a property to one side without the other
    ''' misaligns every value read after it.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Takes the same four values that TypeAccountTransaction holds, so an added entry can be read
    ''' back through Transaction(n).
    ''' </summary>
    Sub AddTransaction(ByVal dTransDate As DateTime, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)

    ''' <summary>
    ''' Selects the entry by its position number instead of by a key. Its four remaining arguments
    ''' replace that entry's fields.
    ''' </summary>
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As DateTime, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)

    ''' <summary>
    ''' Removes an entry by position number. Reread NumTransactions afterward instead of reusing a
    ''' count taken earlier.
    ''' </summary>
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)

    Sub ClearTransactions()

#End Region

    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property Credit() As Double
    ''' <summary>
    ''' The Current* values and their Morning* counterparts below are separate settable properties.
    ''' Setting one does not change the other through this interface.
    ''' </summary>
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property UnrealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    ''' <summary>
    ''' Single allows fractional quantities. It matches fQuantity, which is also Single, in
    ''' IBrokerClient.TypePlaceOrderDetails.
    ''' </summary>
    Property QuantityToday() As Single 'used to match round trips
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean
    ''' <summary>
    ''' The account's own commission schedule. IBrokerClient.AddAccount also takes an ICommissions,
    ''' passed ByRef, when an account is created.
    ''' </summary>
    Property Commissions() As ICommissions

    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Default property, so acct(n) is shorthand for acct.Transaction(n). Like Transactions(), it
    ''' returns a copy of the structure.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()
End Interface
#End Region

''' <summary>
''' A set of IAccount objects keyed by account name. One of them can be marked as the default
''' account.
''' </summary>
<Guid("B58F0466-1983-4CAA-B7EA-A52C8E2E9B4F")> _
Public Interface IAccountCollection

#Region " Methods "

    Sub ClearAccounts()

    Sub RemoveAccount(ByVal sAccountName As String)

    Function ContainsAccount(ByVal sAccountName As String) As Boolean

    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)

    ''' <summary>
    ''' Fills the caller's array, passed ByRef, with account names and returns how many there are.
    ''' BrokerList, GetSimulationAccounts and GetTemplateNames follow the same pattern of an output
    ''' array plus a count.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames As String()) As Integer

    ''' <summary>
    ''' Returns a Boolean, unlike AddAccount and RemoveAccount, so the caller can tell whether the
    ''' name was accepted as the new default.
    ''' </summary>
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

#End Region

    ''' <summary>
    ''' Default read-write property keyed by account name, so coll("name") both reads and assigns an
    ''' account.
    ''' </summary>
    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ''' <summary>
    ''' Holds the accounts as a list with no names. Pair it with GetAccountNames when the keys are
    ''' needed.
    ''' </summary>
    ReadOnly Property Accounts() As Generic.List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface

''' <summary>
''' Callback sink for account changes. It is registered with IBrokerClient.AdviseAccountEvents and
''' removed with UnadviseAccountEvents, using the handle that AdviseAccountEvents returned. Each
''' callback receives the affected IAccount.
''' </summary>
<Guid("84164487-7F6D-430B-883F-C38AEAC2EA57")> _
Public Interface IAccountEventsNotify

#Region " Methods "

    Sub AccountAdded(ByVal oAccount As IAccount)

    Sub AccountRemoved(ByVal oAccount As IAccount)

    Sub AccountUpdated(ByVal oAccount As IAccount)

    Sub AccountChanged(ByVal oAccount As IAccount)

    Sub AccountDefaultChanged(ByVal oAccount As IAccount)

#End Region

    ReadOnly Property Name() As String
End Interface

''' <summary>
''' The stored data for one alert: the symbol and timeframe it watches, the trigger limit and
''' direction, status, creation and hit details, and an optional trendline. Its RTField and Status
''' types are the enums nested in IAlertManager.
''' </summary>
<Guid("B8539339-C893-4C8D-979B-61F1B3F8331F")> _
Public Interface IAlert

#Region " Methods "

    Function Clone() As IAlert

    Sub CopyProperties(ByVal oAlertSource As IAlert)

#End Region

    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    ''' <summary>
    ''' Compare against Limit in the direction set by DirectionBelow. RTValueHit and DateHit record
    ''' the value and time at which the alert fired.
    ''' </summary>
    Property Limit() As Single
    Property DirectionBelow() As Boolean
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean
    Property DateCreated() As DateTime
    Property AlertType() As Integer
    Property WAVPath() As String
    Property DateHit() As DateTime
    Property RTValueHit() As Single
    ''' <summary>
    ''' When Trendline is set, the line runs through two points: (TrendlineDate1, TrendlinePrice1)
    ''' and (TrendlineDate2, TrendlinePrice2).
    ''' </summary>
    Property Trendline() As Boolean
    Property TrendlineDate1() As DateTime
    Property TrendlineDate2() As DateTime
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
End Interface

''' <summary>
''' Creates, edits, removes, shows and imports alerts. It inherits IDisposable, so its owner must
''' call Dispose. New alert IDs come back through ByRef Integer parameters or, in
''' AddTrendlineAlertEx, as the return value.
''' </summary>
<Guid("9DA4E5E8-DA57-40C3-97A3-DBCE044472B5")> _
Public Interface IAlertManager
    Inherits IDisposable

#Region " Enumerations "

    ''' <summary>
    ''' Zero is Alert_Active, so an alert whose status was never set reads as active.
    ''' </summary>
    <Guid("8B88C84C-4BF3-4C72-97CF-B80F19211447")> _
    Enum enuAlertStatus
        Alert_Active = 0
        Alert_Triggered = 1
        Alert_Expired = 2
    End Enum

    ''' <summary>
    ''' Negative values (-1 to -4) mark signal and pattern alerts. Positive values from 1 to 19 mark
    ''' real-time quote fields. There are no members for 0, 13, 14 or 15, and the members are not
    ''' listed in numeric order.
    ''' </summary>
    <Guid("371C168C-CD88-460E-8695-54194AB8EA9E")> _
    Enum enuAlertType
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
        ALERT_rt52WeekHigh = 16
        ALERT_rt52WeekLow = 17
        ALERT_rtAsk = 7
        ALERT_rtAskSize = 12
        ALERT_rtBid = 6
        ALERT_rtBidSize = 11
        ALERT_rtHigh = 2
        ALERT_rtLast = 4
        ALERT_rtLow = 3
        ALERT_rtNet = 18
        ALERT_rtNetPct = 19
        ALERT_rtOpen = 1
        ALERT_rtOpenInt = 9
        ALERT_rtPrevClose = 5
        ALERT_rtTradeSize = 10
        ALERT_rtVolume = 8
    End Enum

#End Region

#Region " Methods "

    ''' <summary>
    ''' Reports success as a Boolean and returns the new ID through nAlertID. On failure, do not use
    ''' nAlertID.
    ''' </summary>
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean

    ''' <summary>
    ''' The two points (dX1, fY1) and (dX2, fY2) set the line. The new alert ID and the chosen quote
    ''' field come back through the two ByRef parameters.
    ''' </summary>
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As DateTime, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)

    ''' <summary>
    ''' Takes the symbol as four separate parts instead of an INSSymbol and returns the new ID as an
    ''' Integer. The chosen band and whether the price sits above the line come back ByRef.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As DateTime, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer

    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)

    ''' <summary>
    ''' Adds bAutoPriceCalc and the band outputs that UpdateAlert lacks. UpdateAlert only moves the
    ''' two line points.
    ''' </summary>
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)

    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single)

    ''' <summary>
    ''' bRemoveChart lets the caller remove the alert with or without its chart drawing.
    ''' </summary>
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)

    Sub ViewAlerts()

    Sub HideAlerts()

    ''' <summary>
    ''' Takes two file paths, matching the signature of IBrokerManager.ImportPortfolio.
    ''' </summary>
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

#End Region

End Interface

''' <summary>
''' Sink for fired alerts. AlertFired receives the full IAlert, so a listener can read RTValueHit
''' and DateHit directly. IBrokerManager.Initialize takes one of these.
''' </summary>
<Guid("99A4E33C-5CB6-46CD-837A-A9E3E2FF8071")> _
Public Interface IAlertNotify
    ReadOnly Property Name() As String

    Sub AlertFired(ByVal oAlert As IAlert)
End Interface

''' <summary>
''' Read-only view of one symbol's analysis. SetupData and DirtySetup are both keyed by the same
''' triple of strategy, periodicity and compression.
''' </summary>
<Guid("D328F673-C5F0-4C5C-B569-1BAF570DD0BC")> _
Public Interface IAnalyze
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean
    ''' <summary>
    ''' Default indexed property, so analysis(strategy, periodicity, compression) returns the setup
    ''' string. IEasySetupManager.ExtractDrawInfo and ExtractTooltipInfo take such a string as
    ''' sSetupData.
    ''' </summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

#Region " Methods "

    ''' <summary>
    ''' Returns every value through ByRef parameters. Callers must pass variables, not expressions,
    ''' for each output they want filled.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)

    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo As TypePatternInfo())

    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

#End Region

End Interface

''' <summary>
''' Holds INSAnalyzeNotify listeners added with Notify and removed with UnNotify. It is disposable.
''' </summary>
<Guid("BD36F9E7-E46F-4605-9187-BDE75C0E1EB7")> _
Public Interface IAnalyzeManager
    Inherits IDisposable

    Sub Notify(ByVal oNotify As INSAnalyzeNotify)

    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)
End Interface

''' <summary>
''' One broker connection. It covers connecting, placing, replacing and cancelling orders, closing
''' positions, managing accounts, and event subscriptions. Most actions return a Boolean with the
''' reason for failure in a ByRef sError string.
''' </summary>
<Guid("8CB8B560-45CC-4F48-8EE4-D846024F7442")> _
Public Interface IBrokerClient
    Inherits IDisposable

#Region " Structures "

    ''' <summary>
    ''' Passed ByVal to PlaceOrder and ReplaceOrder, so the callee works on its own copy of the
    ''' value fields. OptionContract is an interface reference, however, so both copies point to the
    ''' same IOption object.
    ''' </summary>
    <Guid("9A5366C5-5ECC-4C88-B818-A9F027684606")> _
    Structure TypePlaceOrderDetails
        Dim sSymbol As String
        Dim nSymbolType As enuSymbolType
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim OptionContract As IOption
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim nOrderTIF As IOrder.enuTimeInForce
        Dim sOrderRoute As String
        Dim fQuantity As Single
        ''' <summary>
        ''' Stop, limit and trailing prices are separate fields. Which of them apply is set by
        ''' nOrderType and the flags below.
        ''' </summary>
        Dim dStopPrice As Double
        Dim dLimitPrice As Double
        Dim dTrailOffset As Double
        Dim dLastPrice As Double
        ''' <summary>
        ''' dTriggerTime goes with bTimeTrigger, which is a separate flag.
        ''' </summary>
        Dim bTimeTrigger As Boolean
        Dim dTriggerTime As DateTime
        Dim sAccountName As String
        Dim bAllOrNone As Boolean
        Dim bStopLoss As Boolean
        Dim bPctChange As Boolean
    End Structure

#End Region

#Region " Methods "

    ''' <summary>
    ''' Host, port, client ID and timeout are given here. The matching read-only properties near the
    ''' end of the interface expose these connection settings.
    ''' </summary>
    Function Connect(ByVal sUserID As String, ByVal sPassword As String, ByVal sBrokerName As String, ByVal sHost As String, ByVal nPort As Integer, ByVal nClientID As Integer, ByVal nTimeout As Integer, ByVal fMaxLeverage As Single, ByVal sForexSpotCode As String, ByVal sForexContributor As String, ByRef sError As String) As Boolean

    Function Disconnect() As Boolean

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Function EditSettings() As Boolean

    Function OrderSupport() As IOrderSupport

    ''' <summary>
    ''' Unlike the other order calls, it returns an order token through ByRef and has no error
    ''' string.
    ''' </summary>
    Function PlaceOrder(ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sOrderToken As String) As Boolean

    Function ReplaceOrder(ByVal sOrderNumber As String, ByVal tOrderDetails As TypePlaceOrderDetails, ByRef sError As String) As Boolean

    Function CancelOrder(ByVal sOrderNumber As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' This overload takes an exchange and symbol type. The next one takes only symbol and country.
    ''' </summary>
    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    Function CancelOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByRef sError As String) As Boolean

    Function CancelOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    Function CancelAllOrdersInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' bIgnoreCancelFailure lets the close go ahead even when cancelling the position's open orders
    ''' fails.
    ''' </summary>
    Function CloseEntirePosition(ByVal sAccountName As String, ByVal sUnderlyer As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bIgnoreCancelFailure As Boolean, ByRef sError As String) As Boolean

    Function CloseSubPosition(ByVal oSubPosition As IPosition, ByRef sError As String) As Boolean

    Function CloseAllPositionsInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function CloseLongPositions(ByRef sError As String) As Boolean

    Function CloseShortPositions(ByRef sError As String) As Boolean

    Function CloseAllPositions(ByRef sError As String) As Boolean

    ''' <summary>
    ''' Commissions are passed ByRef, so the implementation may replace the caller's reference.
    ''' </summary>
    Function AddAccount(ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef oCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean

    Function ResetAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    Function DeleteAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function DeleteAllAccounts(ByRef sError As String) As Boolean

    Sub CloseManagers()

    ''' <summary>
    ''' Each Advise call returns a handle string through sHandle. Keep it, because the matching
    ''' Unadvise call takes only that handle, not the listener.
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

    Sub AddOpenNotification(ByVal oNotification As IOrderNotification)

    ''' <summary>
    ''' Clears open notifications for one account and one full symbol identity. AddOpenNotification
    ''' adds them one at a time.
    ''' </summary>
    Sub ClearOpenNotifications(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByRef sError As String) As Boolean

    Sub ProcessSymbolPortfolio(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Sub ProcessEntirePortfolio(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' Returns a Boolean and fills sError, so a False result also comes with a reason.
    ''' </summary>
    Function SafeToClosePosition(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef sError As String) As Boolean

    Function GetBrokerSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String

#End Region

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

''' <summary>
''' Broker clients keyed by broker name. Unlike IAccountCollection.Accounts, Clients returns an
''' array rather than a List.
''' </summary>
<Guid("E920F31A-ACA2-4494-809D-E3B87A5CE18B")> _
Public Interface IBrokerClientCollection

#Region " Methods "

    Sub ClearClients()

    Sub RemoveClient(ByVal sBrokerName As String)

    Function ContainsClient(ByVal sBrokerName As String) As Boolean

    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

#End Region

    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface

''' <summary>
''' Two parallel groups of callbacks, one for the trading connection and one for the quotes
''' connection. Each group has logon (with a success flag), connect and disconnect.
''' </summary>
<Guid("88E9ED18-95AF-4DA6-BCB9-FC4A12F21276")> _
Public Interface IBrokerEventsNotify

#Region " Methods "

    Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    Sub OnConnect(ByVal sBroker As String)

    Sub OnDisconnect(ByVal sBroker As String)

    Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)

    Sub QuotesOnConnect(ByVal sBroker As String)

    Sub QuotesOnDisconnect(ByVal sBroker As String)

#End Region

    ReadOnly Property Name() As String
End Interface

''' <summary>
''' Top-level owner of the broker clients and of the alert, analyze, trade-plan, fulcrum and data
''' managers. It is disposable and also has an explicit Shutdown.
''' </summary>
<Guid("A69AE17F-B99E-4A6B-AFAA-1DAEB245E325")> _
Public Interface IBrokerManager
    Inherits IDisposable

#Region " Methods "

    ''' <summary>
    ''' This is the only member of IBrokerManager that takes the program-wide notify sinks and the
    ''' customer number. Every sink is passed in one call.
    ''' </summary>
    Sub Initialize(ByVal oLanbeTro As IOTLanbeTro, ByVal oDPManager As IOTDPMgr, ByVal oOTAlertNotify As IAlertNotify, ByVal oOTFulcrumNotify As IFulcrumNotify, ByVal oOTOrderNotify As IOrderEventsNotify, ByVal oOTPositionNotify As IPositionEventsNotify, ByVal oOTOrderNotificationNotify As IOrderNotificationEventsNotify, ByVal oOTBrokerNotify As IBrokerEventsNotify, ByVal nCustNum As Integer)

    Function BrokerList(ByRef asBrokers As String()) As Integer

    Function GenerateReport(ByVal oDPMgr As IOTDPMgr, ByVal nReportType As enuReportTypes, ByVal sAccountName As String, ByVal dBeginDate As DateTime, ByVal dEndDate As DateTime, ByVal bShortTerm As Boolean, ByVal bPrint As Boolean) As Boolean

    Function EditSettings() As Boolean

    Sub EditEliteTraderSettings()

    Function HasAPIBroker() As Boolean

    Function HasGXTrader() As Boolean

    Function SetDefaultBroker(ByVal sBroker As String, ByRef sError As String) As Boolean

    Sub ShowAccountInfo()

    Sub ShowPositionInfo()

    Sub ShowOrderInfo()

    Sub SynchOpenPositions()

    Sub Shutdown()

    Sub ReInitSecurity()

    Sub ImportPortfolio(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

    Sub UpdatePortfolio()

    Sub ShowNotifications()

    Function GetSimulationAccounts(ByRef asAccountNames As String()) As Integer

    ''' <summary>
    ''' Fills an array of CEquityOrder for one account and returns the count, following the usual
    ''' array-plus-count pattern.
    ''' </summary>
    Function GetSimulationOrdersFromPortfolio(ByVal sAccountName As String, ByRef aoOrders() As CEquityOrder) As Integer

    ''' <summary>
    ''' Chart drawing is keyed by sChartID. DrawIntoBuffers prepares buffers for a chart,
    ''' DrawBuffers paints them, and DestroyPlot releases that chart's state.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)

    Sub DrawBuffers(ByVal sChartID As String)

    Sub DestroyPlot(ByVal sChartID As String)

    ''' <summary>
    ''' The three mouse handlers share one signature: button, key mask, position, origin, size and
    ''' chart ID. Each returns a Boolean.
    ''' </summary>
    Function MouseMove(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function MouseDown(ByVal nButton As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    ''' <summary>
    ''' The first parameter is named Button here but nButton in MouseMove and MouseDown. Callers
    ''' using named arguments must match each spelling.
    ''' </summary>
    Function MouseUp(ByVal Button As enuMouseButtons, ByVal Shift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal sChartID As String) As Boolean

    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer

    Function ConnectToElite() As Boolean

#End Region

    ReadOnly Property BrokerClients() As IBrokerClientCollection
    ReadOnly Property DefaultBroker() As IBrokerClient
    ReadOnly Property GlobalTradePlanManager() As ITradePlanManager
    ReadOnly Property GlobalFulcrumManager() As IFulcrumManager
    ReadOnly Property TradePlanManager() As ITradePlanManager
    ReadOnly Property AlertManager() As IAlertManager
    ReadOnly Property AnalyzeManager() As IAnalyzeManager
    ReadOnly Property TelvoDexager() As ITelvoDexager
    ReadOnly Property GameControl() As IGameControl
    ReadOnly Property LabControl() As ILabControl
    ReadOnly Property OTUtility() As IOTUtility
    ReadOnly Property BrokerageDB() As Object
    ReadOnly Property PortfolioDateUpdated() As DateTime
    ReadOnly Property EliteConnected() As Boolean
End Interface

''' <summary>
''' Fills anColor with one colour per record from nStartRec through nEndRec for a given chart zone
''' and area. The Boolean result reports whether the array was filled.
''' </summary>
Public Interface IChartTemplate
    Function GetColorArray(ByVal oDP As COTDPBase, ByVal nChartZone As enuPCDChartZone, ByVal sArea As String, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef anColor As Integer()) As Boolean
End Interface

Public Interface IChartTemplateManager
    Function GetDefaultTemplate() As String

    ''' <summary>
    ''' With bCreateIfMissing set to False, a missing name need not yield a template. Callers should
    ''' be ready for that case.
    ''' </summary>
    Function GetTemplate(ByVal sName As String, ByVal bCreateIfMissing As Boolean) As IChartTemplate

    Function GetTemplateNames(ByRef asNames As String()) As Integer
End Interface

''' <summary>
''' Entry point for commands. PerformSymbolCommand takes one symbol identity plus a set of
''' independent Boolean switches, each turning one processing step on or off.
''' </summary>
<Guid("AC78E3E9-D14A-4490-B72A-9F5985E42A5A")> _
Public Interface ICommandProcessor
    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)

    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)
End Interface

''' <summary>
''' Commission and slippage settings for each asset class: stocks, funds, options and futures. Most
''' amounts are paired with an enuCalculationMethod that says how the number is applied.
''' </summary>
Public Interface ICommissions
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference
    ''' <summary>
    ''' Each cap or floor has its own Enabled flag, so a stored MaxCommission or MinCommission is
    ''' ignored while its flag is off.
    ''' </summary>
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod
    ''' <summary>
    ''' Options have no calculation-method property. Instead they have two fixed amounts, one per
    ''' trade and one per contract.
    ''' </summary>
    Property CommissionOptionsPerTrade() As Double
    Property CommissionOptionsPerContract() As Double
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod
    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod

#Region " Methods "

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Copies settings from another ICommissions into this one. The binary pair above follows the
    ''' same rule as IAccount: read fields in the order they were written.
    ''' </summary>
    Sub SetCommissions(ByVal oCommissions As ICommissions)

    ''' <summary>
    ''' bEntry tells the entry side of a trade from the exit side. Quantity is a Double here, while
    ''' order quantities are Single.
    ''' </summary>
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

#End Region

End Interface

''' <summary>
''' Real-time data hub. It holds bar listeners (IOTDataNotify) and tick listeners
''' (IOTDataNotifyTicks), either for all symbols or for one symbol, and it manages data objects
''' keyed by symbol, country, exchange and type. It is disposable.
''' </summary>
<Guid("FCB764BE-F103-4C8E-B5E7-8A01428B97F6")> _
Public Interface ITelvoDexager
    Inherits IDisposable

#Region " Methods "

    Sub AddNotify(ByVal oDataNotify As IOTDataNotify)

    Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify)

    Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks)

    ''' <summary>
    ''' Subscribes a listener for one symbol. Cancel with UnNotify using the same four symbol fields
    ''' and the same listener object.
    ''' </summary>
    Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)

    Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify)

    Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks)

    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase

    ''' <summary>
    ''' ContainsDataObject, GetDataObject, FreeDataObject and ObtainDataObject all use the same
    ''' four-part key. The plural FreeDataObjects and ObtainDataObjects take no key.
    ''' </summary>
    Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData

    Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As DateTime) As Double

    ''' <summary>
    ''' The Ex form takes an IOTRTData already in hand, so the four-part lookup that GetRTFieldValue
    ''' needs is skipped. Both return the quote time through dTimeStamp.
    ''' </summary>
    Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As DateTime) As Double

    Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As DateTime, ByRef dLastClose As Double)

    ''' <summary>
    ''' All three tSymbol arguments are ByRef, including the two inputs.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean

    Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub FreeDataObjects()

    Sub ObtainDataObjects()

#End Region

End Interface

<Guid("E2FDDB45-FEC9-4D20-B39A-523BEB90D587")> _
Public Interface IDataServer
    Property UIDetectorFeatureEnabled() As Boolean
    ''' <summary>
    ''' Default property, so server(periodicity, compression) returns that timeframe's IPeriod.
    ''' </summary>
    Default ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod

    Function PCLoadedEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    Sub SetSymbolPriority(ByVal sSymbol As String, ByVal Country As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSource As String, ByVal nPriorityTo As enuEventPriority)
End Interface

''' <summary>
''' A stored result identified by symbol, timeframe and Id, with its own binary read and write.
''' Compression is Integer here, while most other members use Short.
''' </summary>
<Guid("3D8AAAAD-5DBC-4BFA-AF9A-1F6B64115770")> _
Public Interface IDataStoreResult
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
End Interface

''' <summary>
''' A named setup whose columns can be fetched by ordinal through TryGetColumn. TryGetColumn returns
''' False instead of raising when no column matches.
''' </summary>
<Guid("B47403DF-65D3-47E1-925C-8D06DF22D2B3")> _
Public Interface IEasySetup
    ReadOnly Property Name() As String
    ReadOnly Property Columns() As Generic.IList(Of IEasySetupColumn)

    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
End Interface

<Guid("B48293D1-BBB8-4AAB-85A3-F9D2FED49AE0")> _
Public Interface IEasySetupColumn
    Property Ordinal() As Integer
    Property Timeframe() As Integer

    ''' <summary>
    ''' Reports both which rule fired and the colour index it selected, each through ByRef. The
    ''' Boolean result says whether a colour was chosen for that record.
    ''' </summary>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean
End Interface

''' <summary>
''' Loads, edits, compiles and saves the setups, and maps colours and timeframes. It declares its
''' own Dispose instead of inheriting IDisposable, so it must be disposed by an explicit call; a
''' Using block will not accept it.
''' </summary>
<Guid("BC984C71-2B2C-462F-99E9-014D4F42414F")> _
Public Interface IEasySetupManager
    Property DefaultSetup() As String
    Property UseDefaultSetupWhenNoSignal() As Boolean
    ReadOnly Property NumSquaresDefined() As Integer
    ReadOnly Property Setups() As Generic.IList(Of IEasySetup)
    Default ReadOnly Property Setup(ByVal sName As String) As IEasySetup

#Region " Methods "

    ''' <summary>
    ''' Load takes a path but Save takes none.
    ''' </summary>
    Sub Load(ByVal sPath As String)

    Sub Save()

    Sub Compile()

    Sub Dispose()

    Function Edit() As Boolean

    Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean

    ''' <summary>
    ''' CodeTimeframe turns a periodicity and compression into a string. DecodeTimeframe reverses
    ''' that and returns False when the string cannot be parsed.
    ''' </summary>
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean

    ''' <summary>
    ''' GetColorIndex maps a colour value to its index, and GetColor maps an index back to a colour.
    ''' GetColorGDI returns the colour for the same index as an Integer for GDI drawing.
    ''' </summary>
    Function GetColorIndex(ByVal nColor As Integer) As Integer

    Function GetColor(ByVal nColorIndex As Integer) As Integer

    Function GetColorGDI(ByVal nColorIndex As Integer) As Integer

    Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean

    ''' <summary>
    ''' Fills anColors and abCurrentTimeframe side by side and returns the count. nActiveCompression
    ''' is Integer here, unlike the Short used by CodeTimeframe.
    ''' </summary>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors As Integer(), ByRef abCurrentTimeframe As Boolean()) As Integer

    Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String

#End Region

End Interface
