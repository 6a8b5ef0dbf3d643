' Declares the contracts, each pinned by a Guid attribute for COM, for broker order support,
' analysis modules, time periods, positions and their collections, profit data, real-time event
' callbacks, order routes and trade conditions. Only signatures are given here, so any class
' implementing one of these interfaces must supply every member listed, and adding or reordering
' members changes the interface layout that COM clients were built against. Positions nest in
' three levels: a collection holds IPositionManager objects, each manager holds IPosition objects,
' and each position holds TypePositionTransaction records. Several members come in pairs: ToBinary
' and FromBinary for streaming, Clone and CopyProperties for duplication, and generic List results
' alongside VB6 array results for COM callers.
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Describes what a broker connection accepts: figures per account keyed by account name, an
''' easy-to-borrow symbol list per symbol type, and, for each pair of symbol type and order type,
''' the allowed actions, routes and time-in-force values plus a time-trigger flag. The Add methods
''' take the same values that the Get methods hand back through ByRef, so an entry can be read back
''' in exactly the shape it was registered.
''' </summary>
<Guid("94db877f-2390-4f5b-891d-994e98c01142")> _
Public Interface IOrderSupport

    ''' <summary>
    ''' Account figures go in by value here and come back through the ByRef parameters of
    ''' GetAccountSupport and GetAccountSupportByIndex in the same order: margin, current equity,
    ''' buying power, starting balance, allocated.
    ''' </summary>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, _
                      ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, _
                      ByVal dStartingBalance As Double, ByVal dAllocated As Double)

    ''' <summary>
    ''' Takes a whole list per call, tagged with one symbol type; IsEasyToBorrow likewise looks up a
    ''' symbol together with a symbol type.
    ''' </summary>
    Sub AddToEasyToBorrowList(listSymbols As List(Of String), nSymbolType As enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' Because the array is ByRef, the callee can replace it with a newly sized array and the
    ''' caller sees that new array after the call.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, _
                            ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
                            ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    ''' <summary>
    ''' Index-based twin of GetAccountSupport; together with NumSupportedAccounts and GetAccountName
    ''' it lets a caller walk the accounts without knowing their names in advance.
    ''' </summary>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, _
                             ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
                             ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(sSymbol As String, nSymbolType As enuSymbolType) As Boolean


    ''' <summary>
    ''' One call registers a whole support entry for a symbol type and order type;
    ''' IsOrderActionSupported, IsOrderRouteSupported and IsOrderTIFSupported take the same two keys
    ''' plus one value of the matching array's type.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, _
                            ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)

    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ''' <summary>
    ''' Unlike its neighbours it is keyed by an ITradeCondition rather than by an order type.
    ''' </summary>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean


    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer
    ''' <summary>
    ''' Both Get forms return their three arrays and the flag through ByRef, so whatever arrays the
    ''' callee assigns replace the ones the caller passed in.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, _
                            ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, _
                            ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean
    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' A parameterised property, read as NumSupportedOrderTypes(nSymbolType); GetOrderType and
    ''' GetOrderTypeSupportByIndex also take a symbol type together with an index.
    ''' </summary>
    ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer
    Property Broker() As String
    ''' <summary>
    ''' DefaultRoute is a route name string here, whereas IRoute.DefaultRoute is a Boolean flag and
    ''' IRouteCollection.DefaultRoute returns an IRoute object, so the three do not share a type.
    ''' </summary>
    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    ''' <summary>
    ''' Single rather than Double, unlike the account figures above.
    ''' </summary>
    Property MaxLeverage() As Single

End Interface

''' <summary>
''' Contract for a pluggable analysis module: Initialize receives a parent handle and a settings
''' flag, ShowUI displays it, and Analyze runs it on one symbol given by symbol, country, exchange
''' and symbol type. Dispose is an ordinary member rather than an IDisposable implementation, so a
''' variable of this type cannot be used in a Using block and Dispose must be called explicitly.
''' </summary>
<Guid("ae40d86e-72de-41e9-9a9b-eedcc1daedd5")> _
Public Interface IPairTraderModuleBase
    ''' <summary>
    ''' nParentHandle is a 32-bit Integer, so a handle wider than that must be converted before it
    ''' is passed in.
    ''' </summary>
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface

'interface allows for unified way of managing time periods across multiple classes.
<Guid("d54ef169-2a60-4a76-831f-95b50a41b47d")> _
Public Interface IPeriod

    ''' <summary>
    ''' Periodicity and Compression describe the period itself, and BasePeriodicity and
    ''' BaseCompression form a second pair of the same types; Compression is a Short, so its largest
    ''' value is 32767.
    ''' </summary>
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Short
    ReadOnly Property Parameters() As String

    ReadOnly Property Intraday() As Boolean
    ReadOnly Property TimeBased() As Boolean
    ReadOnly Property Calculated() As Boolean         'indicates if period is a Calculated product

    ''' <summary>
    ''' Every description comes as a plain and a TL pair, and all of them are read-write, although
    ''' the period values above are read-only.
    ''' </summary>
    Property Description() As String                    'english description of time period
    Property DescriptionTL() As String                  'translated description of time period
    Property ShortDescription() As String
    Property ShortDescriptionTL() As String
    Property XShortDescription() As String              'completely abreviated description (IE., 1d for Daily). Used when space is at a premium (menus for instance)
    Property XShortDescriptionTL() As String            'completely abreviated description (IE., 1d for Daily). Used when space is at a premium (menus for instance)
    ''' <summary>
    ''' Apart from the descriptions, this is the only member a caller can assign.
    ''' </summary>
    Property NumBarsToLoad() As Integer

End Interface

''' <summary>
''' Holds one position: its identity (account, symbol, country, exchange, symbol type and an
''' underlyer with the same four fields), running figures such as entry, exit, quantities and
''' P&amp;L, and its list of transactions. Because it inherits IComparable, an implementation must
''' supply CompareTo(Object), which List(Of IPosition).Sort uses when called without a comparer.
''' </summary>
<Guid("721de764-7415-4cf3-aec7-af0122294a97")> _
Public Interface IPosition
    Inherits IComparable

    ''' <summary>
    ''' Whatever ToBinary writes, FromBinary must read back in the same order and with the same
    ''' types, because a BinaryReader stream carries no field markers; adding a field to one side
    ''' only misaligns every value after it.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    ''' <summary>
    ''' Clone returns a new IPosition, while CopyProperties fills the existing instance from a
    ''' source; the signatures do not fix how deep either copy goes.
    ''' </summary>
    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ''' <summary>
    ''' Transaction values arrive as separate arguments, in the same order as the fields of
    ''' TypePositionTransaction.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
                                ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, _
                                ByVal dFees As Double, ByVal dAmount As Double)

    ''' <summary>
    ''' EditTransaction and DeleteTransaction both address a transaction by an Integer number, while
    ''' the Transaction property reads one by nIndex.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
                                ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, _
                                ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType
    Property ManagerID() As String
    Property OptionContract() As IOption
    Property PriceFactor() As Double
    Property Margin() As Double
    Property Advisor() As Integer
    Property Memo() As String
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property EntryDate() As Date
    Property ExitDate() As Date
    Property EntryPrice() As Double
    Property ExitPrice() As Double
    Property BarEntryDate() As Date
    Property BarExitDate() As Date
    Property LastPrice() As Double
    ''' <summary>
    ''' Quantities are Single, which holds about seven significant digits: 16777217 is the first
    ''' whole number it cannot store exactly, so very large quantities round, whereas prices and
    ''' money amounts are Double.
    ''' </summary>
    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single
    Property BarsInTrade() As Integer
    Property CurrentPL() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double

    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' TypePositionTransaction is a Structure, so this property returns a copy; changing the copy's
    ''' fields leaves the position untouched, and EditTransaction is the member for changes.
    ''' </summary>
    ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()

    ''' <summary>
    ''' Record of one transaction. Dim fields in a Structure are Public, and the BStr attribute
    ''' makes sOrderNumber marshal as a COM BSTR when the structure crosses to COM; a default
    ''' instance has sOrderNumber set to Nothing, dTransDate at Date.MinValue and every number at
    ''' zero.
    ''' </summary>
    <Guid("4c3ed978-3064-46cc-940a-7fc7f2bf56c0")> _
    Structure TypePositionTransaction
        <MarshalAs(UnmanagedType.BStr)> Dim sOrderNumber As String
        Dim dTransDate As Date
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim fQuantity As Single
        Dim dPrice As Double
        Dim dCommission As Double
        Dim dFees As Double
        Dim dAmount As Double
    End Structure
End Interface

''' <summary>
''' Top level of the position tree: holds IPositionManager objects, looked up either by the
''' five-part key of account, symbol, country, exchange and symbol type or by a single string ID,
''' with per-account filters and counts. Positions returns the managers, while SubPositions returns
''' the IPosition objects one level down.
''' </summary>
<Guid("586be767-1e93-4a52-8a6d-b352842c7ec6")> _
Public Interface IPositionCollection

    Sub ClearPositions()

    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, _
        ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' ID overload of ContainsPosition; the Position property below has the same two forms of key.
    ''' </summary>
    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)

    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer


    ''' <summary>
    ''' Symbol, country, exchange and symbol type come back in four separate ByRef arrays, matching
    ''' the five-part key used by ContainsPosition and Position once the account is added.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, _
                                ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Read-write, so a caller can both fetch and assign a manager under a key, as well as using
    ''' AddPosition and RemovePosition.
    ''' </summary>
    Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Property Position(ByVal sID As String) As IPositionManager

    ReadOnly Property Positions() As Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As Generic.List(Of IPosition)
    ''' <summary>
    ''' The VB6 variants return plain arrays because COM clients cannot use Generic.List; the
    ''' generic properties are for .NET callers.
    ''' </summary>
    ReadOnly Property SubPositionsVB6() As IPosition()

    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface

''' <summary>
''' Callback contract for listeners to position changes: three plain notifications and three History
''' ones, each passing the affected IPosition, plus a read-only Name.
''' </summary>
<Guid("d30720dd-a519-4304-8b69-d839a2b0ad34")> _
Public Interface IPositionEventsNotify

    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)

    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)

    ReadOnly Property Name() As String
End Interface

''' <summary>
''' Mirrors IPositionCollection with the same add, remove, list and count members, except that
''' lookups use only the string ID, NumActive and NumPending are absent, and SubPositionsByUnderlyer
''' is added.
''' </summary>
<Guid("71dfe5ec-8ecc-4229-8e63-0c48b398b300")> _
Public Interface IPositionHistCollection

    Sub ClearPositions()

    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)

    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, _
                                ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property Position(ByVal sID As String) As IPositionManager

    ReadOnly Property Positions() As Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()

    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ''' <summary>
    ''' Filters by the five-part key; the second overload adds dStartDate, a DateTime, which in
    ''' Visual Basic is the same type as Date.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) _
            As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As DateTime) _
           As Generic.List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface

''' <summary>
''' Middle level of the position tree: a manager with its own ID, account, symbol identity and
''' Grouping string, holding IPosition objects that are reached by symbol and symbol type. Like
''' IPosition it inherits IComparable and pairs ToBinary with FromBinary, and its three value
''' functions need an IOTUtility and an ITelvoDexager from the caller.
''' </summary>
<Guid("5678214a-c5ac-4641-86a2-9a5d2ef20ae2")> _
Public Interface IPositionManager
    Inherits IComparable

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()

    Sub RemovePosition(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Lookups inside a manager take only symbol and symbol type, not country or exchange, so two
    ''' positions that differ only in those fields share a key.
    ''' </summary>
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As Generic.List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)

    Function NumActive() As Integer
    Function NumPending() As Integer

    ''' <summary>
    ''' The helpers are passed on every call; nothing in this interface stores them on the manager.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

    ''' <summary>
    ''' Unlike the collection-level GetSymbols, this one returns only symbols and symbol types,
    ''' without countries or exchanges.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String

    Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ReadOnly Property Positions() As Generic.List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface

''' <summary>
''' Per-symbol inputs for profit figures: currency, default margin and exchange rate, price factor,
''' leverage, pip, spread and symbol type are settable. Margin, ExchangeRate and PriceAdjustment are
''' read-only here; the members that take margin, exchange-rate or close inputs are
''' SetCalculatedFields, Calculate, the SetMargin and SetExchangeRate overloads, and
''' CalculateAdjustments.
''' </summary>
<Guid("c07cc6ef-634a-49c7-a6f0-664106b62fdd")> _
Public Interface IProfitData

    Property CurrencyIndicator() As enuGlobalCurrencyIndicator
    Property DefaultMargin() As Double
    Property DefaultExchangeRate() As Double
    Property PriceFactor() As Double
    ReadOnly Property PriceAdjustment() As Single

    Property Leverage() As Double
    Property Pip() As Double
    Property Spread() As Double
    Property SymbolType() As enuSymbolType

    ReadOnly Property Margin() As Double
    ReadOnly Property ExchangeRate() As Double

    Function IsValid() As Boolean
    ReadOnly Property IsMarginValid() As Boolean

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
    ''' <summary>
    ''' Calculate takes a record number and a price for margin and for exchange rate in one call,
    ''' whereas SetCalculatedFields takes finished values directly.
    ''' </summary>
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)
    ''' <summary>
    ''' SetMargin and SetExchangeRate each come in a record-number form and a Date form, and each
    ''' returns a Boolean.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Takes a Single close, matching the Single type of PriceAdjustment rather than the Double
    ''' used for the other figures.
    ''' </summary>
    Sub CalculateAdjustments(ByVal fClose As Single)

End Interface

''' <summary>
''' Callback contract for real-time data: logon, connect and disconnect, status and user messages,
''' errors with code, description and source, seconds since the last update, bar and field updates,
''' and server corrections.
''' </summary>
<Guid("0187ae0a-e8cf-4310-ab54-095a7c570811")> _
Public Interface IRTManagerEvents
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
    ''' <summary>
    ''' Bars arrive as separate date, open, high, low, close, volume and open-interest arrays plus
    ''' nNumRecs; nothing in the signature ties the array lengths to nNumRecs, and bEndOfData and
    ''' bCorrection travel with each batch.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, _
                          ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, _
                          ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, _
                          ByVal bCorrection As Boolean)
    ''' <summary>
    ''' anFields pairs with avValues, typed Object so each value can hold a different type; the
    ''' count is a Short here but an Integer in OnMultiFieldChange.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, _
                           ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    ''' <summary>
    ''' Names the series by country, exchange, type, symbol, periodicity and compression, unlike the
    ''' other data events, which carry lSymbolHandle.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, _
                           ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface

''' <summary>
''' Capability flags of one order route, all read-write Booleans, plus its Name;
''' IsAllowableOrderType and IsAllowableTIF each answer for a single order type or time-in-force,
''' and DefaultRoute here is a flag on the route.
''' </summary>
<Guid("81f9205e-38b8-433a-aedc-c98569b23bd8")> _
Public Interface IRoute
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay() As Boolean
    Property AllowDayPlus() As Boolean
    Property AllowGTC() As Boolean
    Property AllowIOC() As Boolean
    Property AllowMarket() As Boolean
    Property AllowMOC() As Boolean
    Property AllowMOO() As Boolean
    Property AllowOptions() As Boolean
    Property AllowFutures() As Boolean
    Property AllowPref() As Boolean
    Property AllowReplace() As Boolean
    Property AllowStop() As Boolean
    Property AllowStopLimit() As Boolean
    Property AllowTimeTriggered() As Boolean
    Property AllowTrailingStop() As Boolean
    Property DefaultRoute() As Boolean
    Property Name() As String

End Interface

''' <summary>
''' Routes keyed by name. AddRoute takes the key separately from the route, and nothing in the
''' signature ties that key to the route's Name property; DefaultRoute is read-only and returns an
''' IRoute.
''' </summary>
<Guid("e58cde19-e271-4a1c-8ad8-ed429bf93dc3")> _
Public Interface IRouteCollection
    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Integer
End Interface

''' <summary>
''' Unlike IPairTraderModuleBase, Initialize takes no settings flag, so LoadSettings is a call of
''' its own, and ShowUI takes the symbol identity.
''' </summary>
<Guid("29ad82f0-8721-4e3c-8c7d-50c35e0f4709")> _
Public Interface ISeasonalityModuleBase
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Property MarketRelative() As Boolean
    Property ReferenceSymbol() As String
End Interface

''' <summary>
''' One condition together with its ITradePlanOrder orders: it can be streamed, plotted, cloned,
''' compared, tested as a stop, a tick stop or a VBA rule, summarised, validated and queried for
''' orders. FromBinary and Clone both need a SortedList of stops and an IOTUtility from the caller,
''' while ToBinary needs only the writer. It does not inherit IComparable; its own CompareTo takes a
''' second argument, bInvertVBAFormulae.
''' </summary>
<Guid("71369735-46d9-42ca-baa0-c3ff51742772")> _
Public Interface ITradeCondition

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, _
                                ByVal anLongScore() As Short, ByVal anShortScore() As Short)

    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer

    ''' <summary>
    ''' Returns a Boolean and reports through seven ByRef values: exit record, current and next stop
    ''' level, active flag, threshold, exit code and direction.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, _
                        ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                        ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, _
                        ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean

    ''' <summary>
    ''' Adds dCurrentClose and a ByRef nActiveBar and drops nExitCode and bDirection; fThreshold
    ''' comes before bActive, the reverse of TestStop, so positional arguments copied from one call
    ''' to the other land in the wrong places.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, _
                        ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                        ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, _
                        ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean

    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, _
                        ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                        ByRef nExitRec As Integer) As Boolean

    ''' <summary>
    ''' Of the two TestVBA_Strategy overloads, this one takes an entry record, reports an exit
    ''' record through ByRef and returns one Boolean; the next drops both and returns a Boolean
    ''' array.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                        ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                        ByRef nExitRec As Integer) As Boolean

    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                        ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()

    Function ConditionSummary() As String
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

    ''' <summary>
    ''' Failure text comes back through the ByRef sError alongside the Boolean result.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean
    Sub RefreshStopInfo()

    Function NeedsCurrentData() As Boolean

    Function HasAdjustableOrders() As Boolean
    ''' <summary>
    ''' Orders can be reached by number or by token, and each form has a matching remove.
    ''' </summary>
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    Function SubmittedOrders() As Generic.List(Of ITradePlanOrder)
    Function ExecutedOrders() As Generic.List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Integer) As Generic.List(Of ITradePlanOrder)
    Function Orders() As Generic.List(Of ITradePlanOrder)
    Function OrdersCopy() As Generic.List(Of ITradePlanOrder)

    Sub Clean()

    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType 'convenience property. Only valid for virtual conditions

    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    Property DateSatisfied() As Date

    Property DateModified() As Date
    Property PriorDateModified() As Date

    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property ModifiedEntry() As Double 'Property to stores adjusted entry level.
    Property PriorModifiedEntry() As Double 'Property to stores prior adjusted entry level.
    ''' <summary>
    ''' The brackets are needed because Stop is a Visual Basic keyword; the property holds a
    ''' CStopBase, while StopInfo carries a TypeStopInfo description.
    ''' </summary>
    Property [Stop]() As CStopBase
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String
    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
    Property TestStopDuringTradingSession() As Boolean

    Property Saved() As Boolean 'just a bookkeeping property

    ''' <summary>
    ''' Value-type description of a stop. In a default instance both arrays are Nothing and
    ''' nNumParams is zero, and nothing in the structure ties nNumParams to the array lengths, so
    ''' code that fills it must keep them consistent; reading it through StopInfo gives the caller a
    ''' copy.
    ''' </summary>
    <Guid("daf63ec9-508f-4d57-b1fd-778c5f06c9aa")> _
    Structure TypeStopInfo
        Dim sName As String
        Dim nNumParams As Integer
        Dim asParamNames() As String
        Dim afParamValues() As Single
        Dim nEntryCalcOption As INSStops.enuEntryCalcOptions
        Dim bUseClosePrice As Boolean
        Dim nUnit As enuPriceUnit
    End Structure

    ''' <summary>
    ''' The default value 0 is enuUndefined, so a condition whose type was never set reads as
    ''' undefined; enuBoth, 3, also equals enuVirtual Or enuOrder, 1 Or 2.
    ''' </summary>
    <Guid("1e69f0c0-6111-466c-a39c-198041d2876c")> _
    Enum enuConditionType As Integer
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum
    ''' <summary>
    ''' enuNone is -1 so that enuStop can be 0; as a result, a field left at its default reads as
    ''' enuStop, not enuNone, and must be set to enuNone explicitly.
    ''' </summary>
    <Guid("0de59ed7-9908-40ed-9d47-00cf7390492c")> _
    Enum enuVirtualType As Integer
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

End Interface
