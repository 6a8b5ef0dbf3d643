' Declares the COM-visible contracts shared by the order notification, routing, order support,
' position, analysis module, real-time event, trade condition and profit data parts of the
' program. Most interfaces carry a fixed Guid so COM clients bind to a stable identity.
' Collections are looked up by a composite key of account, symbol, country, exchange and symbol
' type (notifications add a date), or by a string ID, and return both single items and whole-array
' or List results. Several types pair ToBinary with FromBinary for persistence, so a reader must
' consume fields in the exact order the writer emitted them. The Notify interfaces declare
' callback sets a listener implements, each carrying a Name.
Imports System.IO
Imports System.Runtime.InteropServices

#Region "Order Interfaces"
''' <summary>
''' The Guid fixes the interface identifier seen by COM; changing it breaks binding for any client
''' compiled against the old identifier.
''' </summary>
<Guid("72F06F9A-0600-40B0-9CA7-9CC97C0D1A12")> _
Public Interface IOrderNotification
    Inherits IComparable

    ''' <summary>
    ''' AccountName, Symbol, Country, Exchange, SymbolType and Date together match the six key
    ''' arguments that IOrderNotificationCollection takes for removal, lookup and indexing.
    ''' </summary>
    Property AccountName As String
    Property Symbol As String
    Property Country As String
    Property Exchange As String
    Property SymbolType As enuSymbolType
    Property Periodicity As enuPeriodicity
    Property Compression As Short
    ''' <summary>
    ''' Date is bracketed because it is a Visual Basic keyword; without the brackets the declaration
    ''' does not compile.
    ''' </summary>
    Property [Date] As DateTime
    Property ProfitStopLevel As Double
    Property LossStopLevel As Double
    ''' <summary>
    ''' Read-write, so a consumer can mark the notification; note the OrderNotificationAcknowledged
    ''' callback below receives an IOrder, not this notification.
    ''' </summary>
    Property Acknowledged() As Boolean

End Interface

<Guid("3C4A59CB-8B5A-4B50-9A1A-1E5B219010F7")> _
Public Interface IOrderNotificationCollection
    Sub ClearNotifications()
    ''' <summary>
    ''' Takes the same six-part key as ContainsNotification and the default Notification property,
    ''' so one notification is addressed by account, symbol, country, exchange, symbol type and
    ''' date.
    ''' </summary>
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As DateTime)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As DateTime) As Boolean
    ''' <summary>
    ''' Unlike removal and lookup, adding takes no key arguments; the only key data available to the
    ''' collection is on the passed notification's own properties.
    ''' </summary>
    Sub AddNotification(ByVal oNotification As IOrderNotification)
    ''' <summary>
    ''' Returns an array rather than a generic list, matching the COM-friendly shape of
    ''' Notifications below.
    ''' </summary>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    ''' <summary>
    ''' As the default property, it lets callers index the collection directly, for example
    ''' col(acct, sym, ctry, exch, symType, dt), for both reading and assignment.
    ''' </summary>
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As DateTime) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()

    ''' <summary>
    ''' Count of stored notifications; Notifications returns them as an array when the items
    ''' themselves are needed.
    ''' </summary>
    ReadOnly Property NumNotifications As Integer
End Interface

<Guid("9912FA5F-9CA9-4F25-8AE1-F697E03D17DD")> _
Public Interface IOrderNotificationEventsNotify
    ''' <summary>
    ''' Every callback in this set receives an IOrder rather than an IOrderNotification, so
    ''' listeners work from order data.
    ''' </summary>
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)
    ''' <summary>
    ''' Read-only name by which a listener identifies itself.
    ''' </summary>
    ReadOnly Property Name As String
End Interface
#End Region

#Region "Routing Interfaces"
<Guid("3A7E0E24-F68B-4298-9640-7F7E7D61C72D")> _
Public Interface IRoute
    ''' <summary>
    ''' Both queries take enumerations nested in IOrder, offering a check by enumeration value
    ''' alongside the individual Allow flags below.
    ''' </summary>
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay As Boolean
    Property AllowDayPlus As Boolean
    Property AllowGTC As Boolean
    Property AllowIOC As Boolean
    Property AllowMarket As Boolean
    Property AllowMOC As Boolean
    Property AllowMOO As Boolean
    Property AllowOptions As Boolean
    Property AllowFutures As Boolean
    Property AllowPref As Boolean
    Property AllowReplace As Boolean
    Property AllowStop As Boolean
    Property AllowStopLimit As Boolean
    Property AllowTimeTriggered As Boolean
    Property AllowTrailingStop As Boolean
    ''' <summary>
    ''' A per-route Boolean; IRouteCollection separately exposes a read-only DefaultRoute that
    ''' returns an IRoute.
    ''' </summary>
    Property DefaultRoute As Boolean
    Property Name As String
End Interface
#End Region

#Region "Order Support Interface"
<Guid("F7C3403E-E2B7-4B0C-9580-9BA20C8E815A")> _
Public Interface IOrderSupport
    ''' <summary>
    ''' Records five Double figures for one account; GetAccountSupport and GetAccountSupportByIndex
    ''' hand back the same five through ByRef parameters in the same order: margin, current equity,
    ''' current buying power, starting balance, allocated.
    ''' </summary>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, _
                          ByVal dStartingBalance As Double, ByVal dAllocated As Double)
    ''' <summary>
    ''' Takes a whole List of symbols for one symbol type at a time; IsEasyToBorrow queries one
    ''' symbol together with its symbol type.
    ''' </summary>
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' The array is passed ByRef, so the method can replace the caller's array variable rather than
    ''' only fill an existing one; it also returns an Integer.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
                          ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    ''' <summary>
    ''' Indexed counterpart of GetAccountSupport, pairing with GetAccountName for walking accounts
    ''' by position instead of by name.
    ''' </summary>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
                                 ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ' Order Type Support
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal anOrderActions As IOrder.enuOrderAction(), ByVal asOrderRoutes() As String, ByVal anOrderTIFs As IOrder.enuTimeInForce(), _
                            ByVal bAllowTimeTrigger As Boolean)
    ''' <summary>
    ''' Removes by the same pair, symbol type and order type, under which AddOrderTypeSupport
    ''' registers actions, routes, time-in-force values and the time-trigger flag.
    ''' </summary>
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

    ''' <summary>
    ''' Each query below is keyed by symbol type and order type and then tests one detail: action,
    ''' route name, time in force, or time triggering, mirroring the arrays and flag given to
    ''' AddOrderTypeSupport.
    ''' </summary>
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, _
                                   ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    ''' <summary>
    ''' Takes an ITradeCondition with a symbol type, linking order support to the trade condition
    ''' contract declared later in this file.
    ''' </summary>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean

    ''' <summary>
    ''' Indexed within one symbol type; NumSupportedOrderTypes for the same symbol type gives the
    ''' count to iterate against.
    ''' </summary>
    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes As IOrder.enuOrderType()) As Integer
    ''' <summary>
    ''' Returns through ByRef exactly the four pieces AddOrderTypeSupport accepts, so a caller can
    ''' read back a registration and re-add it after changes.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions As IOrder.enuOrderAction(), _
                            ByRef asOrderRoutes() As String, ByRef anOrderTIFs As IOrder.enuTimeInForce(), ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions As IOrder.enuOrderAction(), _
                                   ByRef asOrderRoutes() As String, ByRef anOrderTIFs As IOrder.enuTimeInForce(), ByRef bAllowTimeTrigger As Boolean)
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' Default and indexed by symbol type, so oSupport(symType) yields the order-type count for
    ''' that type without naming the property.
    ''' </summary>
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

    Property Broker() As String
    ''' <summary>
    ''' A route name String here, whereas IRoute marks a default with a Boolean flag.
    ''' </summary>
    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    ''' <summary>
    ''' Single precision, unlike the Double figures passed per account.
    ''' </summary>
    Property MaxLeverage() As Single

End Interface
#End Region

#Region "Positions Classes"
<Guid("190F78C3-2498-401C-A887-9B204F79A773")> _
Public Interface IPeriod
    ''' <summary>
    ''' Periodicity and Compression have Base counterparts; all four, plus Intraday, TimeBased,
    ''' Calculated and Parameters, are read-only, while only the descriptions and NumBarsToLoad can
    ''' be set.
    ''' </summary>
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Int16
    ReadOnly Property BasePeriodicity() As enuPeriodicity
    ReadOnly Property BaseCompression() As Int16

    ReadOnly Property Intraday() As Boolean
    ReadOnly Property TimeBased() As Boolean
    ReadOnly Property Calculated() As Boolean
    ReadOnly Property Parameters() As String

    ''' <summary>
    ''' Each description comes in a plain and a TL variant at three lengths: full, short and extra
    ''' short.
    ''' </summary>
    Property Description() As String
    Property DescriptionTL() As String
    Property ShortDescription() As String
    Property ShortDescriptionTL() As String
    Property XShortDescription() As String
    Property XShortDescriptionTL() As String
    Property NumBarsToLoad() As Integer

End Interface

<Guid("6064508E-9AA8-4958-988E-FA9C4DF25E27")> _
Public Interface IPosition
    Inherits IComparable

    ''' <summary>
    ''' The nested structure carries its own Guid so it can cross the COM boundary as a typed
    ''' record.
    ''' </summary>
    <Guid("5F2B1CA6-29B9-4FFB-B9A3-CF8BDB0D9C16")> _
    Structure TypePositionTransaction
        ''' <summary>
        ''' MarshalAs BStr sends the order number to COM as a BSTR string.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Public sOrderNumber As String
        Public dTransDate As DateTime
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        ''' <summary>
        ''' Quantity is Single while price, commission, fees and amount are Double, the same split
        ''' AddTransaction uses.
        ''' </summary>
        Public fQuantity As Single
        Public dPrice As Double
        Public dCommission As Double
        Public dFees As Double
        Public dAmount As Double
    End Structure

    ' Persistance Interfaces ===========================================================================================
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' BinaryReader carries no field markers, so FromBinary must read fields in exactly the order
    ''' and types ToBinary wrote them; any change to one side needs the same change to the other.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)
    ''' <summary>
    ''' Clone yields a new IPosition, while CopyProperties takes a source position and applies it to
    ''' an existing object.
    ''' </summary>
    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ' Posi Specific ==================================================================================================
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As DateTime, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    ''' <summary>
    ''' Addresses a transaction by nTransNumber; DeleteTransaction uses the same number to remove
    ''' one.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As DateTime, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    ' Non vba exposed properties
    Property AccountName As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' The four Underlyer properties mirror the symbol key, letting a position refer to the
    ''' instrument it derives from; IPositionHistCollection can filter by that key.
    ''' </summary>
    Property UnderlyerSymbol As String
    Property UnderlyerCountry As String
    Property UnderlyerExchange As String
    Property UnderlyerSymbolType As enuSymbolType
    Property ManagerID() As String
    ''' <summary>
    ''' Holds an IOption contract for option positions.
    ''' </summary>
    Property OptionContract() As IOption
    Property PriceFactor() As Double
    Property Margin() As Double
    Property Advisor() As Integer
    Property Memo() As String

    'exposed through Position
    Property Periodicity() As enuPeriodicity
    Property Compression() As Int16
    Property EntryDate() As DateTime
    Property ExitDate() As DateTime
    Property EntryPrice() As Double
    Property ExitPrice() As Double
    Property BarEntryDate() As DateTime
    Property BarExitDate() As DateTime
    Property LastPrice() As Double
    ''' <summary>
    ''' Aggregate, closeable and pending buy and sell quantities are Single, matching transaction
    ''' quantities.
    ''' </summary>
    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single
    Property BarsInTrade() As Integer
    ''' <summary>
    ''' CurrentPL and RealizedPL are separate Doubles, so open and closed results can be read
    ''' independently.
    ''' </summary>
    Property CurrentPL() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double

    '======== Property Array ==============================
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Returns a Structure, a value type, so the caller gets a copy; changing its fields does not
    ''' alter the stored transaction, which is why EditTransaction exists.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ''' <summary>
    ''' Array form of the transactions, usable from COM, alongside the indexed default property.
    ''' </summary>
    ReadOnly Property Transactions() As TypePositionTransaction()
End Interface

<Guid("404FF86B-A1AB-49E5-8AC1-42BA034A1D24")> _
Public Interface IPositionCollection
    Sub ClearPositions()
    ''' <summary>
    ''' Removal takes the IPositionManager itself, while lookup accepts either the five-part key or
    ''' a string ID.
    ''' </summary>
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' NumActive and NumPending count per account rather than across the whole collection.
    ''' </summary>
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' Fills four ByRef arrays, one per key part, and returns an Integer alongside them.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Visual Basic allows overloaded default properties distinguished by parameter list, so
    ''' col(id) and col(acct, sym, ctry, exch, symType) both resolve here.
    ''' </summary>
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Default Property Position(ByVal sID As String) As IPositionManager
    ''' <summary>
    ''' Positions holds managers; SubPositions flattens to the IPosition objects they hold.
    ''' </summary>
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ''' <summary>
    ''' The VB6 variants return arrays because generic List types cannot be exposed through COM to
    ''' VB6 clients.
    ''' </summary>
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface

<Guid("254544AF-D2A8-41AD-95FA-E6D67D113EAC")> _
Public Interface IPositionEventsNotify
    ''' <summary>
    ''' Six callbacks: three for live positions and three for history, each receiving the affected
    ''' IPosition.
    ''' </summary>
    Sub PositionAdded(ByVal oPosition As IPosition)
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)
    ReadOnly Property Name As String
End Interface

''' <summary>
''' Unlike IPositionCollection, history is addressed only by string ID, with no five-part key
''' overload.
''' </summary>
<Guid("2759379F-DF2F-4DE6-8968-DEF799D10946")> _
Public Interface IPositionHistCollection
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ''' <summary>
    ''' Filters history by the underlyer's five-part key; the overload below adds a start date to
    ''' narrow the result.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As DateTime) As List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface

''' <summary>
''' A manager groups IPosition objects under one ID and account, addressed inside it by symbol and
''' symbol type.
''' </summary>
<Guid("764B5D28-A407-4764-ACC7-972821A30D6F")> _
Public Interface IPositionManager
    Inherits IComparable

    ' Persistance Interfaces ===========================================================================================
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    ' Posi Specific ==================================================================================================
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer
    ''' <summary>
    ''' All, long and short valuations take the same two helper objects, which the caller must
    ''' supply on every call.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    ''' <summary>
    ''' Two ByRef arrays here, symbols and symbol types, since country and exchange are held at the
    ''' manager level.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' position array
    Property ID As String
    Property AccountName As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String
    ''' <summary>
    ''' Default property keyed by symbol and symbol type, so mgr(sym, symType) reaches one contained
    ''' position.
    ''' </summary>
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As List(Of IPosition)

    ' ================================================================================================================
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface
#End Region

<Guid("1B08D7B4-22C3-406E-97BC-CF5077347B19")> _
Public Interface IPairTraderModuleBase
    ''' <summary>
    ''' Receives a parent window handle as an Integer plus a flag choosing whether settings load at
    ''' start-up.
    ''' </summary>
    Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
    Sub ShowUI()
    ''' <summary>
    ''' Dispose is declared directly on the interface, so callers invoke it through this contract
    ''' rather than through IDisposable.
    ''' </summary>
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)
    Sub SetNumBarsDisplayed(ByVal nNumBars As Integer)
End Interface

<Guid("295EE741-FA30-43CE-BC9D-01AEDB8B8AA4")> _
Public Interface ISeasonalityModuleBase
    ''' <summary>
    ''' Unlike the pair trader, settings loading is a separate LoadSettings call instead of an
    ''' Initialize flag.
    ''' </summary>
    Sub Initialize(ByVal nParentHandle As Integer)
    Sub LoadSettings()
    ''' <summary>
    ''' ShowUI here takes the five-part symbol identity, while the pair trader's ShowUI takes none.
    ''' </summary>
    Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Dispose()
    Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

    Property MarketRelative() As Boolean
    Property ReferenceSymbol() As String

End Interface

<Guid("49E3FB6F-E4EC-480B-A4D8-185A137989C3")> _
Public Interface IRTManagerEvents
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    ''' <summary>
    ''' An existing comment limits state changes to disconnected clients; the error code says why
    ''' the link dropped.
    ''' </summary>
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)  'Only disconnected clients should change state
    Sub OnConnect()
    ''' <summary>
    ''' Symbols are identified by an Integer handle in data callbacks, not by the symbol key.
    ''' </summary>
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
    ''' <summary>
    ''' Bars arrive as nNumRecs with seven arrays for dates, open, high, low, close, volume and open
    ''' interest, prices in Single; bEndOfData and bCorrection flag the batch.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime As DateTime(), ByVal afOpen As Single(), ByVal afHigh As Single(), ByVal afLow As Single(), ByVal afClose As Single(), ByVal afVolume As Single(), ByVal afOpenInt As Single(), ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    ''' <summary>
    ''' Field changes come as a Short count with an enuField array and an Object array, so each
    ''' value can hold any type.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields As enuField(), ByVal avValues As Object(), ByVal bCorrection As Boolean)
    ''' <summary>
    ''' Batches changes as t_RTFieldChange structures with an Integer count, which exceeds the 32767
    ''' ceiling of the Short count in OnFieldChange.
    ''' </summary>
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    ''' <summary>
    ''' Identifies the corrected series by symbol key and period rather than by handle.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
End Interface

<Guid("0AFDE520-C59E-413E-B5C8-8A57FDCF1FEB")> _
Public Interface ITradeCondition

    <Guid("C3E99E08-1095-47CB-B619-7C672F3C0C3C")> _
    Enum enuConditionType
        enuUndefined
        enuVirtual
        enuOrder
        enuBoth
    End Enum

    <Guid("D874E27C-FC88-49FF-ACE1-E85F99A5077D")> _
    Enum enuVirtualType
        ''' <summary>
        ''' enuNone is set to -1 so that zero means enuStop; a field of this type left at its
        ''' default value of 0 reads as enuStop, not enuNone.
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

    <Guid("D6120D51-6D3B-4E38-8072-8DB8210BF6D1")> _
    Structure TypeStopInfo

        ''' <summary>
        ''' Dim inside a Structure declares public fields; the two arrays are reference types, so
        ''' copying the structure shares them rather than duplicating them.
        ''' </summary>
        Dim sName As String
        Dim nNumParams As Integer
        Dim asParamNames() As String
        Dim afParamValues() As Single
        ''' <summary>
        ''' Uses an enumeration nested in INSStops to choose how the entry is calculated.
        ''' </summary>
        Dim nEntryCalcOption As INSStops.enuEntryCalcOptions
        Dim bUseClosePrice As Boolean
        Dim nUnit As enuPriceUnit

    End Structure

    ' Persistance Interfaces ===========================================================================================
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Reading needs the same stops collection and utility object that Clone takes, so both must be
    ''' available whenever a condition is restored.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    ' ================================================================================================================
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    ''' <summary>
    ''' An overload distinct from IComparable, taking a flag that asks for VBA formulae to be
    ''' compared in inverted form.
    ''' </summary>
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' Returns Boolean and reports through ByRef the exit record, current and next stop levels,
    ''' active flag, threshold, exit code and direction; bActive comes before fThreshold here.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' Adds dCurrentClose and a ByRef nActiveBar, and takes fThreshold before bActive, the reverse
    ''' of TestStop, so positional arguments must follow each signature.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' This overload takes an entry record and reports an exit record, returning one Boolean; the
    ''' next takes neither and returns a Boolean array.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16, ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Int16, ByVal anShortScore() As Int16) As Boolean()

    Function ConditionSummary() As String
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' Returns whether the condition is valid and passes an explanation back through the ByRef
    ''' sError.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByVal bCustom As Boolean, ByRef sError As String) As Boolean

    Sub RefreshStopInfo()
    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean

    ''' <summary>
    ''' Orders are looked up by number or by token; the two remove methods use the same two keys.
    ''' </summary>
    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
    Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)

    Function SubmittedOrders() As List(Of ITradePlanOrder)
    Function ExecutedOrders() As List(Of ITradePlanOrder)
    Function LegOrders(ByVal nLegID As Integer) As List(Of ITradePlanOrder)

    Function Orders() As List(Of ITradePlanOrder)
    Function OrdersCopy() As List(Of ITradePlanOrder)

    Sub Clean()

    Property ConditionType() As enuConditionType
    Property VirtualType() As enuVirtualType

    ''' <summary>
    ''' DateModified and ModifiedEntry each have a Prior counterpart, so a previous value can be
    ''' kept beside the current one.
    ''' </summary>
    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    Property DateSatisfied() As DateTime
    Property DateModified() As DateTime
    Property PriorDateModified() As DateTime
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property ModifiedEntry() As Double
    Property PriorModifiedEntry() As Double

    ''' <summary>
    ''' Stop is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    Property [Stop]() As CStopBase
    ''' <summary>
    ''' Returns a Structure copy; assigning to a field of the returned value does not update the
    ''' condition, so the whole structure must be assigned back.
    ''' </summary>
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String

    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean
    Property TestStopDuringTradingSession() As Boolean

    Property Saved() As Boolean

End Interface

<Guid("66FB3626-B88A-4E8E-817B-C8DC26CB50CC")> _
Public Interface IRouteCollection
    Sub ClearRoutes()
    ''' <summary>
    ''' Routes are addressed by name string for removal, lookup and the default indexer.
    ''' </summary>
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean

    ''' <summary>
    ''' The name is passed separately from the IRoute, which also has its own Name property.
    ''' </summary>
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)
    Default Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute As IRoute
    ReadOnly Property Routes() As IRoute()

    ReadOnly Property NumRoutes() As Integer
End Interface

<Guid("33E3683A-2D7C-469A-85C3-B4A5A7706782")> _
Public Interface IProfitData

    ' FXStuff
    Property CurrencyIndicator As enuGlobalCurrencyIndicator
    Property DefaultMargin As Double
    Property DefaultExchangeRate As Double

    Property PriceFactor() As Double
    ReadOnly Property PriceAdjustment As Single
    Property Leverage As Double
    Property Pip As Double
    Property Spread As Double
    Property SymbolType() As enuSymbolType

    ' Getters and Setters
    ReadOnly Property Margin() As Double
    ''' <summary>
    ''' Margin and ExchangeRate are read-only; the members here that accept margin or exchange-rate
    ''' values are SetCalculatedFields, Calculate, SetMargin and SetExchangeRate.
    ''' </summary>
    ReadOnly Property ExchangeRate() As Double
    Function IsValid() As Boolean
    ReadOnly Property IsMarginValid() As Boolean

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
    ''' <summary>
    ''' Takes a record index with a price for margin and a separate record index with a price for
    ''' the exchange rate.
    ''' </summary>
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    ''' <summary>
    ''' Overloaded by record index or by date, each returning a Boolean result.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As DateTime, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Follows the same index-or-date overload pattern as SetMargin.
    ''' </summary>
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As DateTime, ByVal dExchangeRate As Double) As Boolean

    Sub CalculateAdjustments(ByVal fClose As Single)

End Interface

Public Interface IStoreEngine
    ''' <summary>
    ''' A bare pair of parameterless lifecycle calls with no Guid attribute.
    ''' </summary>
    Sub Initialize()
    Sub Terminate()
End Interface
