' Declares the interface contracts shared across the program, and nearly all of them carry a fixed
' GUID. The contracts cover application control and profiles, list-filter SQL, per-symbol and
' batch data download, orders with their collections and event callbacks, option contracts and
' chains, and the settings used for option finding and searching. The types refer to one another:
' an IOrder holds an IOption through OptionContract, an IOptionContract wraps an IOption through
' Contract, and an IOptionable exposes chains of IOptionContract. Both
' IOptionsTelvoDexager.LoadOptionable and IOmniDataDownload.DownloadOptionChain hand out these
' option types. IOrder, IOption and the option finder and search types all declare matching
' ToBinary/FromBinary pairs for persistence. Only members are declared here, so no state or call
' order is enforced in this file.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

#Region "ui for Windows Forms"
''' <summary>
''' The GuidAttribute from System.Runtime.InteropServices fixes this interface's identifier for COM.
''' Changing the GUID text, or reordering or altering members, breaks any client that is already
''' bound to this identifier and layout.
''' </summary>
<Guid("E6FAB4C8-2C8B-4E2E-A3D3-64B3C6BB251B")>
Public Interface IOTWalkForward

    ''' <summary>
    ''' This Sub has no return value and reports through two ByRef flags. The caller must pass
    ''' variables, not constants or expressions, so that both values are written back.
    ''' </summary>
    Sub OTStatus(ByRef bInitialized As Boolean, ByRef bExisting As Boolean)
    Sub CloseOT(ByVal nMethod As enumShutdownMethod)
    Function OTPath() As String

    Sub ProcessCommands()

    Sub ChangeMode(ByVal nMode As enuMode)

    Sub CloseProfile()
    ''' <summary>
    ''' OpenProfile reports its outcome as a Boolean. ProfileName has no setter on this interface,
    ''' so the open profile can change here only through OpenProfile, CloseProfile and
    ''' ReOpenProfile.
    ''' </summary>
    Function OpenProfile(ByVal sProfileName As String) As Boolean
    Sub CloseOpenProfileWindow()
    ReadOnly Property ProfileName() As String

    'return the datapoint for the portfolio with the specifid parameters
    Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTDP
    'return a datapoint with the specified parameters
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP


    Sub CloseAllCharts()


    ''' <summary>
    ''' All 13 arguments are positional Booleans. Swapping two of them still compiles, so passing
    ''' them by name (for example bAnalyze:=True) keeps calls correct when this signature changes.
    ''' </summary>
    Sub RunToDo(ByVal bUpdateCOT As Boolean, ByVal bUpdatePortfolio As Boolean, ByVal bConfirmOrders As Boolean, ByVal bDownloadData As Boolean, ByVal bRunLists As Boolean, ByVal bRecalcAllOmniScanLists As Boolean, ByVal bAnalyze As Boolean, ByVal bForceALL As Boolean, ByVal bAnalyzeCurrentListOnly As Boolean, ByVal bTrain As Boolean, ByVal bIncludeGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bWaitForCompletion As Boolean)
    'bypasses all To-Do checkboxes on the toolbar menu from Run To-Do and re-starts with preset default settings
    Sub RunToDoDefault(ByVal bWaitForCompletion As Boolean)


    ReadOnly Property ProfileDBPath() As String

    ''' <summary>
    ''' Both are read-only flags. A caller can inspect them but cannot set them through this
    ''' interface.
    ''' </summary>
    ReadOnly Property FloatingBackTestPeriod() As Boolean
    ReadOnly Property LimitDataToFTBTPeriod() As Boolean
    Sub FreeDataReference()
    Sub ReOpenProfile()

    Function GetDPMgr() As IOTDPMgr
    ''' <summary>
    ''' GetFLField returns Object, so the caller has to convert the result itself. Its nCompression
    ''' is an Integer, while GetDPEx takes a Short compression. A value above 32767 fits here but
    ''' cannot be passed to GetDPEx.
    ''' </summary>
    Function GetFLField(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType, ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Integer, ByVal sField As String, ByVal bSymbols32 As Boolean) As Object
    Sub ReloadAllData()
    Sub SetModeReal()
    ''' <summary>
    ''' SetModeLab takes a market date and a starting balance, and SetModeReal takes nothing.
    ''' AdvanceBar returns a Date, which lets the caller see where the bar position landed after
    ''' each step.
    ''' </summary>
    Sub SetModeLab(ByVal dMarketdate As Date, ByVal dStartBal As Double)
    Function AdvanceBar() As Date
    ''' <summary>
    ''' DumpTrades selects trades by strategy, periodicity, compression and an inclusive-looking
    ''' date pair, and names its output by a file path string. No result is returned, so failures
    ''' cannot come back through this signature.
    ''' </summary>
    Sub DumpTrades(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal sFile As String)

    ''' <summary>
    ''' These methods form a start/finish pair. Started hands back its error text through the ByRef
    ''' sErrors. Finished takes the caller's error text in sClientErrors and returns separate text
    ''' through sServerErrors.
    ''' </summary>
    Function PublishStrategyStarted(ByVal sStrategy As String, ByRef sErrors As String) As Boolean
    Function PublishStrategyFinished(ByVal sStrategy As String, ByVal sClientErrors As String, ByRef sServerErrors As String) As Boolean

End Interface

''' <summary>
''' The fixed GUID binds COM clients to this interface's current member layout.
''' </summary>
<Guid("127D4215-433A-44AB-8EF1-D046A7A8DE53")>
Public Interface ILanraFen
    ''' <summary>
    ''' The first two builders need an open DAO Database for the profile, but
    ''' GetPositionsAnalyzedSQL takes no arguments. Any database it relies on therefore comes from
    ''' the implementation's own state.
    ''' </summary>
    Function GetStaticListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String
    Function GetPositionsAnalyzedSQL() As String


    'ListID-listID of static or custom list
    'Returns Dynamic query text.  
    'If Static list returns In Query. 
    'if bAnalyzedOnly=True, Dynamic query returns all symbols that are analyzed up the LastBar.  otherwise, returns all symbols in the profile regardless of symbols analyzed and current symbol selected
    Function GetListFilter(ByVal sListID As String, ByVal bAnalyzedOnly As Boolean, ByRef bStaticList As Boolean, ByRef bListExists As Boolean) As String

    ''' <summary>
    ''' Read-only readiness flag that sits beside the two ETF lookup functions below.
    ''' </summary>
    ReadOnly Property ETFDataReady As Boolean

    ''' <summary>
    ''' Both functions fill a pair of parallel ByRef arrays, IDs and names, and return an Integer.
    ''' Because the arrays are ByRef, the implementation may reallocate them, so a caller should not
    ''' keep references to the arrays it passed in.
    ''' </summary>
    Function GetETFFamilies(ByRef anETFFamilyIDs As Integer(), ByRef asETFFamilyNames As String()) As Integer
    Function GetETFCategories(ByRef anETFCategoryIDs As Integer(), ByRef asETFCategoryNames As String()) As Integer

End Interface

#End Region


#Region "Data Download"

#Region "IOmniDataDownload "

''' <summary>
''' Provides downloading capabilities for the OmniTrader database using a specified vendor's data service. 
''' </summary>
<Guid("F3920855-8848-434A-8D65-41845EFDE7DF")>
Public Interface IOmniDataDownload
    'must be thread safe.  if a request is made while another is being processed, simply return False
    ReadOnly Property Busy As Boolean

    ''' <summary>
    ''' The timeout and both retry counts are Short, so each is limited to 32767. Connect and
    ''' Disconnect take no arguments, so on this interface credentials reach the implementation only
    ''' through Initialize.
    ''' </summary>
    Sub Initialize(ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short, ByVal nReTries As Short, ByVal nLoginRetries As Short)
    Function Connect() As Boolean
    Sub Disconnect()

    'nNumRecs returns number of dates downloaded, nNumRecs can be 0 if no downloads.
    'Thread safe
    Function DownloaHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Short, ByRef adArrDate As Date(), ByRef afArrOpen As Single(), ByRef afArrHigh As Single(), ByRef afArrLow As Single(), ByRef afArrClose As Single(), ByRef afArrVolume As Single(), ByRef afArrOpenInt As Single()) As Boolean

    'Quotes do not provide openint
    'Thread safe
    Function DownloadQuotes(ByVal nNumSymbols As Short, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByVal dQuoteDate As Date, ByRef abArrSuccess() As Boolean, ByRef afArrOpen() As Single, ByRef afArrHigh() As Single, ByRef afArrLow() As Single, ByRef afArrClose() As Single, ByRef afArrVolume() As Single, ByRef afArrOpenInt() As Single) As Boolean

    'Quotes do not provide openint
    Function DownloadQuote(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType, ByVal dQuoteDate As Date, ByRef fOpen As Single, ByRef fHigh As Single, ByRef fLow As Single, ByRef fClose As Single, ByRef fVolume As Single, ByRef fOpenInt As Single) As Boolean

    ''' <summary>
    ''' The record count here is an Integer, whereas DownloaHistory reports its count in a Short,
    ''' which tops out at 32,767. The history itself comes back as one ByRef array of
    ''' TypeOptionableHistoryRecord rather than as parallel price arrays.
    ''' </summary>
    Function DownloadOptionableHistory(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef nNumRecs As Integer, ByRef atHistory() As TypeOptionableHistoryRecord) As Boolean
    'all price parameters and DefaultRF can be zero if data is not available
    Function DownloadOptionChain(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef dMarketDate As Date, ByRef dLastUpdated As Date, ByRef tCallParams As TypeIVParamsDouble, ByRef tPutParams As TypeIVParamsDouble, ByRef fUnderlyingPrice As Single, ByRef fInterestRate As Single) As IList(Of IOptionContract)

    ''' <summary>
    ''' Read-only connection flag. Connect and Disconnect are the only members on this interface
    ''' that take part in connecting.
    ''' </summary>
    ReadOnly Property Connected As Boolean

    ReadOnly Property VendorName As String

    ReadOnly Property QuotesSeperate As Boolean

    ''' <summary>
    ''' The mapping takes the symbol, the exchange and the symbol type but no country. Two symbols
    ''' that differ only by country get the same inputs here.
    ''' </summary>
    Function VendorSymbol(ByVal sOTSymbol As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String

End Interface

''' <summary>
''' The fixed GUID ties COM clients to this batch-download contract and its member order.
''' </summary>
<Guid("5A63E554-54B7-44BB-A9AA-C7125050A903")>
Public Interface IOmniDataBatchDownload
    ReadOnly Property IsOmniDataCurrentFeed As Boolean
    ''' <summary>
    ''' Setup is split into two calls. Initialize takes the data path, the credentials and a
    ''' maintenance flag, and InitializeSymbolType takes per-type settings, one symbol type at a
    ''' time.
    ''' </summary>
    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)
    Sub InitializeSymbolType(nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)


    Sub CheckDataInstallStatus(ByVal sCountry As String, nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)
    Sub Terminate()

    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    Sub EditSettings(ByVal sIniPath As String)
    Function DownloadSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType) As Boolean


    ''' <summary>
    ''' The symbol types come in as an array together with an explicit count, nNumSymbolTypes. The
    ''' two ByRef Boolean arrays come back filled by the implementation, so they are outputs even
    ''' though they are passed in.
    ''' </summary>
    Function DownloadBatch(ByVal nWndParent As Integer, ByVal bSilent As Boolean, ByRef anSymbolType() As enuSymbolType, ByVal nNumSymbolTypes As Integer, ByVal bData As Boolean, ByVal bMoveToLeftOfFL As Boolean, ByRef abSymbolsDBUpdated() As Boolean, ByRef abFieldsListUpdated() As Boolean) As Boolean

    ''' <summary>
    ''' The three deletes share the same symbol key. The whole-symbol form removes everything, the
    ''' date form takes a cutoff date, and the bars form takes a bar count.
    ''' </summary>
    Function DeleteSymbolData(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDeleteAfterDate As Date) As Boolean
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nNumBarsToDelete As Integer) As Boolean

    ''' <summary>
    ''' Both timestamps are keyed by country and symbol type, not by symbol.
    ''' SubscriptionsLastUpdated also takes bData to pick which timestamp is meant.
    ''' </summary>
    Function QuotesLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType) As Date
    Function SubscriptionsLastUpdated(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bData As Boolean) As Date

    ''' <summary>
    ''' The answer about optionability arrives in the ByRef bOptionable. The function's own Boolean
    ''' return is a separate value, so the two must not be confused.
    ''' </summary>
    Function IsOptionableSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef bOptionable As Boolean) As Boolean


    Sub WaitOpenObjectsFinished()
    Sub DownloadEarningsCalendar()

End Interface

#End Region

#End Region

#Region "Orders"

''' <summary>
''' IOrder extends IComparable, so every implementation also supplies CompareTo(Object). The enums
''' nested below are reached from outside as IOrder.enuOrderEvent, IOrder.enuOrderType and so on.
''' </summary>
<Guid("402A7E96-9C05-412F-A32C-5F52C3D055DE")>
Public Interface IOrder
    Inherits IComparable

    ''' <summary>
    ''' Clone produces a new IOrder, while CopyProperties overwrites this instance from
    ''' oOrderSource. Code that must keep the target's identity uses CopyProperties.
    ''' </summary>
    Function Clone() As IOrder
    Sub CopyProperties(ByVal oOrderSource As IOrder)
    ''' <summary>
    ''' BinaryWriter and BinaryReader are sequential. For a round trip, FromBinary must read the
    ''' same fields, in the same order and with the same types, that ToBinary wrote, and adding a
    ''' property means changing both methods together.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' The underlyer fields repeat the symbol key (symbol, country, exchange, type) separately from
    ''' the order's own symbol. An order on an option can therefore carry both keys.
    ''' </summary>
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    Property OptionContract() As IOption

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property PriceFactor() As Double

    Property Margin() As Double

    Property Acknowledged() As Boolean
    Property Submitted() As Boolean

    Property BarSubmittedDate() As Date
    Property BarExecutedDate() As Date
    Property OrderClass() As enuOrderClass
    Property OrderAction() As enuOrderAction

    Property ExecutionDate() As Date
    Property ExecutionPrice() As Double

    Property OrderEvent() As enuOrderEvent
    Property OrderDate() As Date
    ''' <summary>
    ''' This property points to another IOrder instance, so orders can form a chain through it.
    ''' </summary>
    Property OrderBeingReplaced() As IOrder
    Property OrderNumber() As String
    Property OrderType() As enuOrderType
    Property LastPrice() As Double
    Property Commission() As Double
    Property TrailOffset() As Double

    ''' <summary>
    ''' All four quantity fields are Single, while prices, margin and commission are Double. Mixing
    ''' them in arithmetic widens the result to Double.
    ''' </summary>
    Property Quantity() As Single
    Property QuantityFilledLast() As Single
    Property QuantityFilled() As Single
    Property QuantityRemaining() As Single

    ' position quanitity at time the order is submitted to the system
    ' order quantity can be double that to flip from short to log etc
    Property QuantityInPosition() As Single
    Property Replaceable() As Boolean
    Property Route() As String

    Property LimitPrice() As Double
    Property StopPrice() As Double
    Property StopLossType() As Boolean

    Property TimeInForce() As enuTimeInForce
    Property TimeLimit() As Integer
    Property OrderAtTime() As Date
    Property Token() As String
    Property Message() As String

    ''' <summary>
    ''' The numbers identify events and do not follow the life of an order. For example,
    ''' enuOrderSubmitted is 14 while enuOrderAcknowleged is 1, so comparing values with &lt; or
    ''' &gt; says nothing about sequence.
    ''' </summary>
    <Guid("58BD74BC-67B3-49D6-B160-E79D95233B3C")>
    Enum enuOrderEvent
        enuOrderNotSubmitted = 0
        enuOrderAcknowleged = 1
        enuOrderLive = 2
        enuOrderExecuted = 3
        enuOrderCanceled = 4
        enuOrderRejected = 5
        enuOrderEnter = 6
        enuOrderRemoved = 7
        enuOrderPriceUpdate = 8
        enuOrderCancelRejected = 9
        enuOrderReplacePlaced = 10
        enuOrderReplaceRejected = 11
        enuOrderExecuting = 12
        enuOrderStopped = 13
        enuOrderSubmitted = 14
        enuOrderPendingCancel = 15
        enuOrderExpired = 16

    End Enum
    ''' <summary>
    ''' The values run explicitly from 0 to 33 with no gaps. enuNoOrder is 0, which is also the
    ''' default of an unassigned enuOrderType field.
    ''' </summary>
    <Guid("8C86197F-0337-416C-9C0A-A59450BEB653")>
    Enum enuOrderType
        enuNoOrder = 0
        enuAON = 1
        enuCondOrdLimit = 2
        enuCondOrdMarket = 3
        enuDiscretionary = 4
        enuHidden = 5
        enuLimit = 6
        enuLimitClose = 7
        enuLimitOpen = 8
        enuLimitTrail = 9
        enuLimitTTO = 10
        enuMarket = 11
        enuMarketClose = 12
        enuMarketOpen = 13
        enuMarketTrail = 14
        enuMarketTTO = 15
        enuNormal = 16
        enuNOW = 17
        enuPartial = 18
        enuPNP = 19
        enuReserve = 20
        enuReserveDisc = 21
        enuReserveTTO = 22
        enuReservePEG = 23
        enuStopLimit = 24
        enuStopMarket = 25
        enuStopTTO = 26
        enuStopLimitTTO = 27
        enuStopTrail = 28
        enuThru = 29
        enuTrailingStop = 30
        enuTTOOrder = 31
        enuLimitStop = 32
        enuBarOpen = 33

    End Enum

    ''' <summary>
    ''' enuNone is 0, so an unassigned time-in-force reads as enuNone.
    ''' </summary>
    <Guid("D7CEFA45-7A49-4BC8-B058-E8DB79DD797A")>
    Enum enuTimeInForce
        enuNone = 0
        enuDay = 1
        enuDayNB = 2
        enuDayPlus = 3
        enuGTC = 4
        enuIOC = 5
        enuOPG = 6
    End Enum

    ''' <summary>
    ''' This enum is also the type of IOrderClassInfo.OrderClass. enuStockFuture is 0, so it is the
    ''' default for an unassigned field.
    ''' </summary>
    <Guid("6944ECE2-A219-4646-ACB7-8C9ED0058AFC")>
    Enum enuOrderClass
        enuStockFuture = 0
        enuCall = 1
        enuPut = 2
        enuSpread = 3
        enuSpreadA = 4
        enuSpreadB = 5
    End Enum

    ''' <summary>
    ''' enuNoAction is 0, which is the default of an unset OrderAction.
    ''' </summary>
    <Guid("B76C9C3F-08FC-4D58-820A-D088CD0B445A")>
    Enum enuOrderAction
        enuNoAction = 0
        enuBuy = 1
        enuSell = 2
        enuSellShort = 3
        enuCover = 4
    End Enum

    ''' <summary>
    ''' No member has an explicit value, so numbering starts at 0 and counts up: enuAboveClose is 0
    ''' and enuBelowLowPrior is 9. Inserting a member anywhere shifts every member after it.
    ''' </summary>
    <Guid("651844D8-B849-489B-9C94-4E7FC5A1F9A7")>
    Enum enuOffsetDirection
        enuAboveClose
        enuAboveHigh
        enuBelowClose
        enuBelowLow
        enuAbovePriorFill
        enuBelowPriorFill
        enuAboveClosePrior
        enuAboveHighPrior
        enuBelowClosePrior
        enuBelowLowPrior

        ''' <summary>
        ''' The blank line does not restart numbering, so enuBelowOpen is 10 and enuAboveOpen is 11.
        ''' </summary>
        enuBelowOpen
        enuAboveOpen
    End Enum

    ''' <summary>
    ''' Implicit values run from 0 to 4, with enuOffsetUnitNone as 0.
    ''' </summary>
    <Guid("62D45DF6-794C-4E7C-AB18-A2386A62C7A6")>
    Enum enuOffsetUnit
        enuOffsetUnitNone
        enuOffsetUnitATR
        enuOffsetUnitPercent
        enuOffsetUnitPoints
        enuOffsetVirtualLevel
    End Enum

End Interface


''' <summary>
''' IOrderClassInfo is used to describe the orderclass leg of a transaction
''' </summary>
Public Interface IOrderClassInfo

    'order clas, leg 1 or 2 etc
    Property LegID As Integer
    ''' <summary>
    ''' The type is written as IOrder.enuOrderClass because the enum is nested inside IOrder.
    ''' </summary>
    Property OrderClass As IOrder.enuOrderClass

    ''' <summary>
    ''' These option-selection fields sit beside an OptionContract. The caller sees both the
    ''' selection inputs and, when one is set, the chosen IOption.
    ''' </summary>
    Property OptionExpiration As Integer
    Property OptionITM As Boolean
    Property OptionOffsetAmount As Single
    Property OptionRoll As Integer
    Property OptionContract As IOption

    'quantity for the option or symbol
    Property QuantityPercent As Single


    ''' <summary>
    ''' Two independent flags. Nothing in this interface ties IsLeg to LegID.
    ''' </summary>
    Property IsLong As Boolean
    Property IsLeg As Boolean

End Interface

''' <summary>
''' Orders are addressed by an order-number string in ContainsOrder, RemoveOrder, AddOrder and the
''' default Order property. Other lookups filter by account plus the symbol key or the underlyer
''' key.
''' </summary>
<Guid("224A557C-A7A8-49A8-9AD8-324B63C2754C")>
Public Interface IOrderCollection
    Sub ClearOrders()
    Sub RemoveOrder(ByVal sOrderNumber As String)
    Function ContainsOrder(ByVal sOrderNumber As String) As Boolean
    Function ContainsOrders(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' The key is passed separately from the order. The string used here is what ContainsOrder,
    ''' RemoveOrder and Order(...) look up later.
    ''' </summary>
    Sub AddOrder(ByVal sOrderNumber As String, ByVal oOrder As IOrder)


    Function OrdersByAccount(ByVal sAccountName As String) As List(Of IOrder)
    ''' <summary>
    ''' The token lookup returns a single IOrder, while the account and symbol lookups return lists.
    ''' </summary>
    Function OrderByToken(ByVal sOrderToken As String) As IOrder
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This overload drops exchange and symbol type. It matches on account, symbol and country
    ''' only.
    ''' </summary>
    Function OrdersBySymbol(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String) As List(Of IOrder)

    Function OrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IOrder)
    ''' <summary>
    ''' This differs from OrdersByUnderlyer by taking a start date and by its name restricting
    ''' results to executed orders.
    ''' </summary>
    Function ExecutedOrdersByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IOrder)
    ''' <summary>
    ''' Array form of the symbol lookup: the orders come back through the ByRef array and the
    ''' function returns an Integer.
    ''' </summary>
    Function OrdersVB6(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOrders() As IOrder) As Integer
    ''' <summary>
    ''' The four ByRef arrays are parallel, so index i in each together describes one symbol key.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer


    ''' <summary>
    ''' Because it is the Default property, coll("X") reads the same as coll.Order("X").
    ''' </summary>
    Default Property Order(ByVal sOrderNumber As String) As IOrder

    ReadOnly Property Orders() As List(Of IOrder)



    ReadOnly Property NumOrders() As Integer
End Interface

''pure virtual class used to define events for order events in RTTSIOrders
<Guid("BDC105CA-9CCD-4572-80F7-FF37E7603C11")>
Public Interface IOrderEventsNotify
    ''' <summary>
    ''' There is one callback per order event. Each receives the affected IOrder, and
    ''' OrderSubmissionError also carries the error text.
    ''' </summary>
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)
    ''' <summary>
    ''' Read-only name of the listener.
    ''' </summary>
    ReadOnly Property Name() As String
End Interface

#End Region
#Region "Options"



''' <summary>
''' Interface defining an option contract.
''' </summary>
Public Interface IOption
    Inherits IComparable

    ''' <summary>
    ''' As with IOrder, Clone creates a new object while CopyProperties overwrites this one.
    ''' FromBinary must mirror ToBinary field for field.
    ''' </summary>
    Function Clone() As IOption
    Sub CopyProperties(ByVal oSource As IOption)
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property Symbol() As String
    Property OldSymbol() As String
    Property UnderlyingSymbol() As String
    ''' <summary>
    ''' The brackets are needed because Call is a Visual Basic keyword. Callers write opt.Call or
    ''' opt.[Call].
    ''' </summary>
    Property [Call]() As Boolean
    Property StrikePrice() As Single
    Property ExpirationDate() As Date
    Property Unit() As Integer
    Property IsFromRealChain() As Boolean
    ''' <summary>
    ''' Type is also a reserved word in Visual Basic, hence the brackets.
    ''' </summary>
    Property [Type]() As enuOptionType

    ''' <summary>
    ''' These three flags are read-only, so callers cannot set them directly through this interface.
    ''' </summary>
    ReadOnly Property IsRegular() As Boolean
    ReadOnly Property IsWeekly() As Boolean
    ReadOnly Property IsQuarterly() As Boolean

End Interface

''' <summary>
''' The fixed GUID binds COM clients to this layout.
''' </summary>
<Guid("CAED8B25-7C8C-44BF-8D69-C02FA1CAC700")>
Public Interface IOptionContract

    ''' <summary>
    ''' Contract is the only settable member here. All market fields below are read-only.
    ''' </summary>
    Property Contract() As IOption

    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single

    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    ReadOnly Property Last() As Single
    ReadOnly Property PrevClose() As Single

    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single

    ReadOnly Property Volume() As Single
    ReadOnly Property PrevVolume() As Single
    ReadOnly Property OpenInterest() As Single

    ReadOnly Property IV() As Single
    ReadOnly Property Delta() As Single
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single

    ReadOnly Property [Date] As Date

    ''' <summary>
    ''' As a parameterized Default property, contract(oDp) reads TheoreticalLast for that oDp.
    ''' </summary>
    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single

    ''' <summary>
    ''' Each historical field takes the same oDp plus a record index nRec. A caller reading one bar
    ''' across fields passes the same pair to each.
    ''' </summary>
    ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

End Interface



#End Region

#Region "OptionFinder"


''' <summary>
''' The fixed GUID binds COM clients to this settings contract.
''' </summary>
<Guid("7F3DA69D-F273-473B-818C-BC93BDA54194")>
Public Interface IOptionFinderSettings
    <Guid("A21CA64A-6844-404D-951B-933E90E27BA6")>
    Enum enuOptionTargetType
        enuPoint = 0
        enuRange = 1
        enuDoubleRange = 2
        enuExpiration = 3
    End Enum

    <Guid("8C430815-ACA7-452E-B7FC-D0A903CA9D73")>
    Enum enuOptionFinderDirection
        enuBullish = 0
        enuBearish = 1
        enuNeutral = 2
        enuNeutralBullish = 3
        enuNeutralBearish = 4
    End Enum

    ''' <summary>
    ''' FromBinary has to consume exactly what ToBinary wrote, in the same order.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)
    ''' <summary>
    ''' The return type is written with the root namespace qualifier, OTBase2015, but it names this
    ''' same interface.
    ''' </summary>
    Function Clone() As OTBase2015.IOptionFinderSettings

    ''' <summary>
    ''' This CompareTo is typed to IOptionFinderSettings. The interface does not inherit
    ''' IComparable, so sorting code that expects IComparable cannot use it.
    ''' </summary>
    Function CompareTo(ByVal oSettings As IOptionFinderSettings) As Integer

    ''' <summary>
    ''' Both methods take a path and a table name. Save and Load must be given the same pair to
    ''' round-trip.
    ''' </summary>
    Sub Load(ByVal sPath As String, ByVal sTableName As String)
    Sub Save(ByVal sPath As String, ByVal sTableName As String)

    ''' <summary>
    ''' The enuOptionTargetType members Point, Range, DoubleRange and Expiration line up by name
    ''' with the Point*, Range* and DoubleRange* property groups below.
    ''' </summary>
    Property TargetType() As enuOptionTargetType


    ''' <summary>
    ''' The target prices, times and losses are held as strings, unlike the numeric Min/Max filters
    ''' further down. Callers parse them before using them in arithmetic.
    ''' </summary>
    Property PointPrice() As String
    Property PointTime() As String
    Property PointLoss() As String

    Property RangePrice1() As String
    Property RangeTime1() As String

    Property RangePrice2() As String
    Property RangeTime2() As String

    Property RangeLoss1() As String
    Property RangeLoss2() As String
    Property DoubleRangePrice1() As String
    Property DoubleRangeTime1() As String

    Property DoubleRangePrice2() As String
    Property DoubleRangeTime2() As String

    Property DoubleRangePrice3() As String
    Property DoubleRangePrice4() As String

    Property ApplyFilters() As Boolean
    Property RunAllPlans() As Boolean
    Property RiskFixedLoss() As Boolean

    Property CurveLabelsPercent() As Boolean
    Property CurveLabelsPoints() As Boolean
    Property CurveLabelsTotalGain() As Boolean


    ''' <summary>
    ''' The filters come as Min/Max pairs. Margin and loss amounts are Double, and the rest are
    ''' Single.
    ''' </summary>
    Property MarginMin() As Double
    Property MarginMax() As Double
    Property PriceMin() As Single
    Property PriceMax() As Single
    Property VolumeMin() As Single
    Property VolumeMax() As Single
    Property BidAskSpreadMin() As Single
    Property BidAskSpreadMax() As Single
    Property IVMin() As Single
    Property IVMax() As Single
    Property GainUnitMin() As Single
    Property GainUnitMax() As Single
    Property GainTotalValueMin() As Single
    Property GainTotalValueMax() As Single
    Property LossAmount() As Double
    Property AdjustedLossAmount1() As Double
    Property AdjustedLossAmount2() As Double
    Property IVMultiplier() As Single


    Property CalcMarginMax() As Double
    Property CalcRiskMax() As Double
    Property MaxPriceAtExpiration() As Single

    Property OptionFinderDirection() As enuOptionFinderDirection

    ''' <summary>
    ''' Dirty is read-only, so only the implementation sets or clears it.
    ''' </summary>
    ReadOnly Property Dirty As Boolean

End Interface
#End Region

#Region "ATM Options"

''' <summary>
''' The fixed GUID binds COM clients to this contract.
''' </summary>
<Guid("9575B323-E7A3-443D-BB01-729ECB2EDC3D")>
Public Interface IOptionSearchDistance

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' CompareTo is typed to IOptionSearchDistance, not IComparable.
    ''' </summary>
    Function CompareTo(ByVal oDistance As IOptionSearchDistance) As Integer

    Property Leg1 As Integer
    Property Leg2 As Integer

    Property MinStrikeDistance As Integer
    Property MinExpirationDistance As Integer
    Property MaxStrikeDistance As Integer
    Property MaxExpirationDistance As Integer

End Interface

''' <summary>
''' The fixed GUID binds COM clients to this contract.
''' </summary>
<Guid("FD585693-BC9A-4820-B308-171292FDC6CA")>
Public Interface IOptionSearchEquivalency

    ''' <summary>
    ''' Implicit values run from enuLess as 0 to enuGreater as 4, in ascending order of the
    ''' comparison.
    ''' </summary>
    <Guid("2906B7CC-93AF-4711-B289-3EF0317727D7")>
    Enum enuLegOperator
        enuLess
        enuLessOrEqual
        enuEqual
        enuGreaterOrEqual
        enuGreater
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function CompareTo(ByVal oEquivalency As IOptionSearchEquivalency) As Integer

    Property LegA1 As Integer
    Property LegA2 As Integer
    Property LegB1 As Integer
    Property LegB2 As Integer

    Property LegOperator As enuLegOperator

End Interface

''' <summary>
''' The fixed GUID binds COM clients to this contract.
''' </summary>
<Guid("2D15F2F9-E340-4C97-9F8E-93D018A36B68")>
Public Interface IOptionSearchSettings

    ''' <summary>
    '''       Supported Option Search Objectives
    ''' </summary>
    <Guid("AAC90FF7-1397-4373-87ED-F7133ABFF41D")>
    Enum enuOptionSearchObjective
        ''' <summary>
        ''' Implicit values: enuMargin is 0 and enuTotalValue is 6. Inserting a member shifts every
        ''' value after it.
        ''' </summary>
        enuMargin  'in dollars
        enuGainPercent
        enuGainDollar
        enuRiskDollar
        enuRiskPercent
        enuRewardRisk
        enuTotalValue
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IOptionSearchSettings
    Function CompareTo(ByVal oSettings As IOptionSearchSettings) As Integer

    ''' <summary>
    ''' Equivalencies and Distances are read-only, so on this interface these two methods are how
    ''' their contents get replaced.
    ''' </summary>
    Sub UpdateEquivalencies(listEquivalencies As List(Of IOptionSearchEquivalency))
    Sub UpdateDistances(listDistances As List(Of IOptionSearchDistance))

    ReadOnly Property Dirty As Boolean

    'parameters
    Property SearchOptionSpace As Boolean
    ''' <summary>
    ''' Highest is a Boolean beside the objective, which splits the choice into which measure to use
    ''' and which end of it to prefer.
    ''' </summary>
    Property SearchObjective As enuOptionSearchObjective
    Property Highest As Boolean

    Property AllowCrossATM As Boolean
    Property AllowExpiration As Boolean

    ''' <summary>
    ''' The strike and expiration offsets are Integer min/max pairs.
    ''' </summary>
    Property StrikeMinOffset As Integer
    Property StrikeMaxOffset As Integer

    Property ExpMinOffset As Integer
    Property ExpMaxOffset As Integer


    ReadOnly Property Equivalencies As List(Of IOptionSearchEquivalency)
    ReadOnly Property Distances As List(Of IOptionSearchDistance)

End Interface


#End Region

#Region "Options Future - Quotes, Optionable, Options Chain"

''' <summary>
''' The fixed GUID binds COM clients to this contract.
''' </summary>
<Guid("D4A2CBD1-3EFF-4AE7-9CE6-8664B5E1F7A6")>
Public Interface IOptionsTelvoDexager
    ReadOnly Property Busy() As Boolean
    ''' <summary>
    ''' UpdateOptionsData takes a window handle as an Integer, along with flags for showing progress
    ''' and forcing the update.
    ''' </summary>
    Function UpdateOptionsData(ByVal hWnd As Integer, ByVal bShowProgress As Boolean, ByVal bForce As Boolean) As Boolean

    Function LoadOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOptionable

    Function UpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal bForce As Boolean) As Boolean

    Function OptionableLastUpdated(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType) As Date

    ''' <summary>
    ''' This follows the .NET asynchronous Begin/End pattern: BeginUpdateOptionable returns an
    ''' IAsyncResult and invokes oCallback with oState. The same IAsyncResult is then passed to
    ''' EndUpdateOptionable.
    ''' </summary>
    Function BeginUpdateOptionable(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, nSymbolType As enuSymbolType, ByVal bChain As Boolean, ByVal bModeledData As Boolean, ByVal oState As Object, ByVal oCallback As System.AsyncCallback) As IAsyncResult
    Sub EndUpdateOptionable(ByVal oResult As IAsyncResult)

    ''' <summary>
    ''' Unlike IOptionable.Sort, this variant also names the symbol whose chain is sorted.
    ''' </summary>
    Sub Sort(ByVal sSymbol As String, ByVal fStock As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean)

End Interface


'Provides the option chain of an underlying item, both the current chain and the state of the chain at dates in the past.
<Guid("11B14395-C9EB-495F-B724-C3A65C4B8BD1")>
Public Interface IOptionable

    ''' <summary>
    ''' Implicit values: [Default] is 0, InTheMoney is 1 and Customized is 2. Default is bracketed
    ''' because it is a Visual Basic keyword.
    ''' </summary>
    Enum enuSortingField
        [Default]
        InTheMoney
        Customized
    End Enum


    Property SupportsOptions() As Boolean
    ''' <summary>
    ''' As the Default property, optionable(True) reads the call chain and optionable(False) reads
    ''' the put chain.
    ''' </summary>
    Default ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract)

    ' used to enable clients of IOptionable to explicitly select the method for sorting option contracts contained in IOptionable
    Property SortField() As enuSortingField

    Property LastUpdated As Date

    Property MostRecentQuoteTime As Date

    ''' <summary>
    ''' Returns true if the current chain has contracts.
    ''' </summary>
    ReadOnly Property HasChain As Boolean

    ''' <summary>
    ''' Returns true if there are contracts in the chain with a defined weekly expiration.
    ''' </summary>
    ReadOnly Property HasWeeklyOptions As Boolean

    ''' <summary>
    ''' HistoryStartDate is read-only, so the implementation alone determines it.
    ''' </summary>
    ReadOnly Property HistoryStartDate As Date

    ''' <summary>
    ''' Both functions take an array of dates and return a Single array, and they are computed
    ''' separately for calls or puts via bCall.
    ''' </summary>
    Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()
    Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single()

    ''' <summary>
    ''' The result flag is the return value. The interest rate and implied volatility come back
    ''' through the two ByRef Singles.
    ''' </summary>
    Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean

    Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single
    Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    ''' <summary>
    ''' OptionPrice and OptionPriceEx have identical signatures, so a caller picks between them by
    ''' name alone.
    ''' </summary>
    Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single
    Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single

    ''' <summary>
    ''' Both inputs are SortedList collections keyed by Date, which the library keeps in ascending
    ''' key order. Each value is an array of IOption.
    ''' </summary>
    Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption()))

    ''' <summary>
    ''' Sorts the contracts in the chain using the default sorting mechanism.
    ''' </summary>
    Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As System.Collections.IComparer, ByVal bForceSort As Boolean)

    ''' <summary>
    ''' Sorts the contract in the history chain using the default sorting mechanism.
    ''' </summary>
    Sub SortHistorical()

    ''' <summary>
    ''' Removes the current contracts from the historical chain.
    ''' </summary>
    Sub ClearHistChain()


    ''' <summary>
    ''' Searches the current chain for an option and returns the index.
    ''' </summary>
    Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer

    ''' <summary>
    ''' Two lookups take the same option symbol: one searches the current chain and the other the
    ''' historical one.
    ''' </summary>
    Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract
    Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract

    Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract


    'returns the option with a value in the money or out of the money
    'fOffsetAmount is stock and index, strike price or atr or points
    'if bITM is true, returns fAmount in the money
    'if bITM is false, returns fAmount out of the money
    'if offset to current expiration date is between 1 and 3, then use option for the nDistance expiration month option
    Enum enuMoneyOffset
        ''' <summary>
        ''' Explicit values from 0 to 2 select how GetContractsByInTheMoney interprets fAmount.
        ''' </summary>
        enuStrike = 0
        enuATR = 1
        enuPoints = 2
    End Enum

    ''' <summary>
    ''' A single IOptionContract comes back. bUseWeeklyOptions and sUnderlyerSymbol are further
    ''' inputs beyond those the enum comment covers.
    ''' </summary>
    Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, bUseWeeklyOptions As Boolean) As IOptionContract


    ''' <summary>
    ''' The results are keyed by Date in a SortedList, so iteration runs in ascending date order.
    ''' Each entry holds an array of contracts.
    ''' </summary>
    Function GetSortedChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())
    Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean) As SortedList(Of Date, IOptionContract())

    ''' <summary>
    ''' The record is returned through the ByRef structure, and the Boolean return is separate from
    ''' it.
    ''' </summary>
    Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean

End Interface

#End Region
