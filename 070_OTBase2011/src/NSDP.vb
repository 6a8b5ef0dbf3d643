' Declares the COM-visible contracts for position collections and managers, position and real-time
' event callbacks, margin and exchange-rate data, order routes, a seasonality module, a store
' engine, and the trade-plan model of templates, steps, conditions, orders and display state. The
' containment runs from a position collection to IPositionManager objects, each holding IPosition
' entries; in trade plans, a template holds long and short ITradePlan objects, a step holds
' ITradeCondition objects, and a condition holds ITradePlanOrder objects. Persistence follows
' ToBinary/FromBinary pairs over BinaryWriter/BinaryReader. Condition, step and template reads and
' clones also need the stops SortedList and an IOTUtility. Many lookups come in pairs: a generic
' List for .NET callers and a plain array for COM callers.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

''' <summary>
''' The Guid fixes the interface ID that COM clients bind to. For COM, members are laid out in
''' declaration order, so inserting or reordering members here changes the binary contract, even
''' when the .NET signatures stay the same.
''' </summary>
<Guid("3CF67C18-9F57-4CBD-A78C-A7A100537AE7")> _
Public Interface IPositionCollection

    'Methods
    Sub ClearPositions()
    ''' <summary>
    ''' Removal takes the manager object rather than a key, so a caller first needs a reference from
    ''' Position, Positions or PositionsByAccount.
    ''' </summary>
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' A manager can be addressed in two ways: by the five-part identity (account, symbol, country,
    ''' exchange, symbol type) or by its ID string. The overloaded Position default property mirrors
    ''' this same pair.
    ''' </summary>
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' Active and pending counts are requested per account and are separate members from
    ''' NumPositionsByAccount, so the three counts need not agree.
    ''' </summary>
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The four arrays are ByRef, so the implementation may replace them with new arrays. Callers
    ''' should read them only after the call returns, together with the Integer result.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    'Properties
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' Because Position is the Default property and takes parameters, VB callers can write
    ''' coll(sID) or coll(account, symbol, country, exchange, type) instead of naming the property.
    ''' </summary>
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As System.Collections.Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As System.Collections.Generic.List(Of IPosition)
    ''' <summary>
    ''' Generic List(Of T) is not exposed to COM, so each VB6-suffixed member returns a plain
    ''' IPosition array for COM callers, alongside the List form used from .NET.
    ''' </summary>
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface

'------------------------------------------------------------------------------------------------------
'' event interface for data class
<Guid("801870D9-B0A0-4D50-AC15-EE6222D0107F")> _
Public Interface IPositionEventsNotify
    ' event sent when a position is added
    Sub PositionAdded(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Each callback receives the affected IPosition. Live positions and position history use
    ''' separate Added, Removed and Updated callbacks, so a listener must implement all six even if
    ''' it only cares about one set.
    ''' </summary>
    Sub PositionRemoved(ByVal oPosition As IPosition)
    Sub PositionUpdated(ByVal oPosition As IPosition)
    Sub PositionHistoryAdded(ByVal oPosition As IPosition)
    Sub PositionHistoryRemoved(ByVal oPosition As IPosition)
    Sub PositionHistoryUpdated(ByVal oPosition As IPosition)
    ReadOnly Property Name() As String
End Interface

''' <summary>
''' This has the same shape as IPositionCollection, with two differences: lookups go only by ID
''' string, with no five-part identity overload, and it has no NumActive or NumPending counts.
''' </summary>
<Guid("4BB233BE-26C0-44F5-95D7-90B4335CC97E")> _
Public Interface IPositionHistCollection

    'Methods
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    'Properties
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As System.Collections.Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As System.Collections.Generic.List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As System.Collections.Generic.List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer

End Interface

''' <summary>
''' Inheriting IComparable lets a List(Of IPositionManager) be ordered with Sort() and the default
''' comparer, with no explicit comparer supplied.
''' </summary>
<Guid("7E6B39A2-82DF-487D-AFCD-8DEB231C4B8F")> _
Public Interface IPositionManager
    Inherits IComparable

    ' Public methods

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' FromBinary must read fields in exactly the order and types ToBinary wrote them. BinaryReader
    ''' carries no field markers, so any mismatch shifts every later read.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IPositionManager
    ''' <summary>
    ''' Clone returns a new manager, while CopyProperties writes the source's values into an
    ''' existing instance. Code that already holds a reference to the target keeps seeing that same
    ''' object.
    ''' </summary>
    Sub CopyProperties(ByVal oSource As IPositionManager)
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Inside a manager, entries are keyed only by symbol and symbol type. Country and exchange
    ''' belong to the manager itself through its Country and Exchange properties.
    ''' </summary>
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As System.Collections.Generic.List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer
    ''' <summary>
    ''' All three valuation functions take the same two dependencies per call, rather than holding
    ''' them, so one manager can be valued against different utility instances.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    ''' <summary>
    ''' Unlike the collection-level GetSymbols, this one returns only symbols and symbol types,
    ''' through ByRef arrays the implementation may replace.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Properties
    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    ''' <summary>
    ''' The Default property's key is symbol plus symbol type, the same pair ContainsPosition takes.
    ''' </summary>
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As System.Collections.Generic.List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer


End Interface

''' <summary>
''' Margin and ExchangeRate are read-only here. Through this interface they change only via
''' SetCalculatedFields, Calculate, SetMargin or SetExchangeRate, while DefaultMargin and
''' DefaultExchangeRate are directly settable.
''' </summary>
<Guid("4CC931BC-29DE-4E54-B691-F81F1E6ADCC3")> _
Public Interface IProfitData

  Property CurrencyIndicator() As enuGlobalCurrencyIndicator
  Property DefaultMargin() As Double
  Property DefaultExchangeRate() As Double

  Property PriceFactor() As Double

    ''' <summary>
    ''' PriceAdjustment is a Single, matching the Single close passed to CalculateAdjustments, while
    ''' most other price fields here are Double.
    ''' </summary>
    ReadOnly Property PriceAdjustment() As Single

    Property Leverage() As Double
  Property Pip() As Double
  Property Spread() As Double

  Property SymbolType() As enuSymbolType

  ReadOnly Property Margin() As Double
  ReadOnly Property ExchangeRate() As Double

  ''' <summary>
  ''' Two checks are declared: IsValid as a function and IsMarginValid as a read-only property, so
  ''' callers cannot assume one implies the other.
  ''' </summary>
  Function IsValid() As Boolean
  ReadOnly Property IsMarginValid() As Boolean

  Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
  Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)
  ''' <summary>
  ''' SetMargin and SetExchangeRate each take a bar either by Int32 record number or by DateTime.
  ''' Both overloads return Boolean to report whether the value was set.
  ''' </summary>
  Function SetMargin(ByVal nRecord As System.Int32, ByVal dExchangeRate As Double) As Boolean
  Function SetMargin(ByVal dDate As DateTime, ByVal dExchangeRate As Double) As Boolean
  Function SetExchangeRate(ByVal nRecord As System.Int32, ByVal dExchangeRate As Double) As Boolean
  Function SetExchangeRate(ByVal dDate As DateTime, ByVal dExchangeRate As Double) As Boolean
    Sub CalculateAdjustments(ByVal fClose As Single)

End Interface

'------------------------------------------------------------------------------------------------------
<Guid("DCAEA380-1149-42EB-9070-1BB6738B9417")> _
Public Interface IRTManagerEvents
    ''' <summary>
    ''' The real-time source calls back into whoever implements this interface. Most symbol-level
    ''' events carry the Integer lSymbolHandle rather than the symbol text, so implementers must
    ''' keep their own map from handle to symbol.
    ''' </summary>
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)
    ''' <summary>
    ''' The bar arrays are passed ByVal, but arrays are reference types, so the implementer gets the
    ''' caller's array instances. nNumRecs gives the count to read, and changing elements would
    ''' change the sender's data.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As DateTime, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
    ''' <summary>
    ''' anFields and avValues are paired by index: the field at position i goes with the Object
    ''' value at position i. nNumFields is a Short count.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)
    ''' <summary>
    ''' A server correction names a whole series by symbol identity plus periodicity and
    ''' compression, rather than by a symbol handle.
    ''' </summary>
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface

<Guid("7478CAEE-D05D-48EB-BE37-C123371D5B5A")> _
Public Interface IRoute

  ' Public methods
  Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
  Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

  ' Properties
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
''' Routes are keyed by name. AddRoute takes the name separately from the IRoute, even though IRoute
''' has its own Name property.
''' </summary>
<Guid("38438C28-610E-4216-AD09-62BA844E1501")> _
Public Interface IRouteCollection

  ' Public methods
  Sub ClearRoutes()
  Sub RemoveRoute(ByVal sRouteName As String)
  Function ContainsRoute(ByVal sRouteName As String) As Boolean
  Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

  ' Properties
  Default Property Route(ByVal sRouteName As String) As IRoute

  ReadOnly Property DefaultRoute() As IRoute
  ''' <summary>
  ''' Routes returns an array rather than a List, so it is usable from COM without a VB6 twin.
  ''' </summary>
  ReadOnly Property Routes() As IRoute()
  ReadOnly Property NumRoutes() As Integer

End Interface

<Guid("3E0265AB-FF87-4A16-93C9-3729893D0DAD")> _
Public Interface ISeasonalityModuleBase

  ' Public methods
  Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean)
  Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
  ''' <summary>
  ''' Dispose is declared as an ordinary Sub and the interface does not inherit IDisposable, so a
  ''' Using block cannot be used with it and callers must call Dispose explicitly.
  ''' </summary>
  Sub Dispose()

  ''' <summary>
  ''' bReloadData lets the caller choose between reusing loaded data and fetching it again for the
  ''' given symbol identity.
  ''' </summary>
  Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

  Property MarketRelative() As Boolean
  Property ReferenceSymbol() As String

End Interface

''' <summary>
''' This is the only interface here with no Guid attribute, so its COM interface ID is generated by
''' the runtime from the type rather than fixed.
''' </summary>
Public Interface IStoreEngine
    Sub Initialize()
    Sub Terminate()
End Interface

<Guid("7AF5218F-0AEA-4D7B-B0AF-563B8A106E2B")> _
Public Interface ITradeCondition


    ' Enumerations

    <Guid("C48EC26E-0E60-4A82-AFE4-764865D89E06")> _
    Enum enuConditionType
        ''' <summary>
        ''' enuBoth is 3, which numerically equals enuVirtual Or enuOrder (1 Or 2).
        ''' </summary>
        enuUndefined = 0
        enuVirtual = 1
        enuOrder = 2
        enuBoth = 3
    End Enum

    <Guid("94249500-B7F8-4BC2-ADDD-50C4872EEE8C")> _
    Enum enuVirtualType
        ''' <summary>
        ''' enuNone is -1, so a field of this enum that is never assigned holds 0, which reads as
        ''' enuStop rather than enuNone.
        ''' </summary>
        enuNone = -1
        enuStop = 0
        enuIndicator = 1
        enuSystem = 2
        enuVBA = 3
    End Enum

    ' Public methods

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Reading and cloning both take the stops SortedList and the IOTUtility, so a condition cannot
    ''' be rebuilt from a stream or cloned without them.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oSystemPlot As CSystemPlotBase, ByVal oDisplaySettings As INSDisplaySettings, ByVal anLongScore() As Short, ByVal anShortScore() As Short)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeCondition
    ''' <summary>
    ''' This CompareTo takes an extra bInvertVBAFormulae flag and the interface does not inherit
    ''' IComparable, so conditions cannot be sorted with the default comparer.
    ''' </summary>
    Function CompareTo(ByVal oTradeCondition As ITradeCondition, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' Results come back through the ByRef parameters as well as the Boolean. Note the order: here
    ''' bActive comes before fThreshold, while TestTickStop takes fThreshold before bActive, so
    ''' positional callers must follow each signature.
    ''' </summary>
    Function TestStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef bActive As Boolean, ByRef fThreshold As Single, ByRef nExitCode As Integer, ByRef bDirection As Boolean) As Boolean
    ''' <summary>
    ''' This is the tick-level variant. It adds dCurrentClose and a ByRef nActiveBar, and it has no
    ''' nExitCode or bDirection outputs.
    ''' </summary>
    Function TestTickStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, ByVal dRecentOrderLevel As Double, ByVal dCurrentClose As Double, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal aoPositions() As CPositionInfo, ByRef nExitRec As Integer, ByRef dCurrentStopLevel As Double, ByRef dNextStopLevel As Double, ByRef fThreshold As Single, ByRef bActive As Boolean, ByRef nActiveBar As Integer) As Boolean
    Function TestVBA(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nMode As enuMode, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nEntryRec As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, ByRef nExitRec As Integer) As Boolean
    ''' <summary>
    ''' This overload drops nEntryRec and the ByRef nExitRec and returns a Boolean array instead of
    ''' a single Boolean. Overload resolution picks it by the shorter parameter list.
    ''' </summary>
    Function TestVBA_Strategy(ByVal sStrategyName As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short) As Boolean()
    Function ConditionSummary() As String
    Function OrdersSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    ''' <summary>
    ''' Validation reports through the Boolean result and the ByRef sError text. The step, condition
    ''' and total-step numbers place the condition within its plan.
    ''' </summary>
    Function ValidateCondition(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Sub RefreshStopInfo()

    Function NeedsCurrentData() As Boolean
    Function HasAdjustableOrders() As Boolean

    Function OrderByNumber(ByVal sOrderNumber As String) As ITradePlanOrder
  ''' <summary>
  ''' Orders are looked up either by order number or by order token, matching ITradePlanOrder's
  ''' OrderNumber and OrderToken properties. Each lookup has a matching removal.
  ''' </summary>
  Function OrderByToken(ByVal sOrderNumber As String) As ITradePlanOrder
    Sub RemoveOrderByNumber(ByVal sOrderNumber As String)
    Sub RemoveOrderByToken(ByVal sOrderToken As String)
    Function SubmittedOrders() As System.Collections.Generic.List(Of ITradePlanOrder)
    Function ExecutedOrders() As System.Collections.Generic.List(Of ITradePlanOrder)
    ''' <summary>
    ''' The nLegID argument is an Integer, the same type as ITradePlanOrder.LegID.
    ''' </summary>
    Function LegOrders(ByVal nLegID As Integer) As System.Collections.Generic.List(Of ITradePlanOrder)
    Function Orders() As System.Collections.Generic.List(Of ITradePlanOrder)
    Function OrdersCopy() As System.Collections.Generic.List(Of ITradePlanOrder)

    ' Properties
    Property ConditionType() As ITradeCondition.enuConditionType
    Property VirtualType() As ITradeCondition.enuVirtualType
    Property ConditionMet() As Boolean
    Property Satisfied() As Boolean
    Property DateSatisfied() As Date
    Property DateModified() As Date
    ''' <summary>
    ''' The two modification dates are both settable, so keeping PriorDateModified as the previous
    ''' DateModified depends on the code that assigns them.
    ''' </summary>
    Property PriorDateModified() As Date
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double
    Property CurrentLevel() As Double
    Property NextLevel() As Double

    ''' <summary>
    ''' Stop is a VB keyword, so the property name must be bracketed here and may need brackets at
    ''' call sites.
    ''' </summary>
    Property [Stop]() As CStopBase
    Property StopInfo() As TypeStopInfo
    Property NextStep() As Integer
    Property VBARule() As String

    Property StopAlwaysActive() As Boolean
    Property SimBasedTesting() As Boolean

    ''' <summary>
    ''' This is a Structure, so reading StopInfo returns a copy. Assigning to a field of that copy
    ''' does not change the condition, and VB rejects it as assigning to a value. The two arrays are
    ''' still references, so copies share their elements.
    ''' </summary>
    <Guid("46149D2F-1D75-4011-9CFB-D247F1D66DC0")> _
    Structure TypeStopInfo
        Public sName As String
        ''' <summary>
        ''' nNumParams is stored next to the two parameter arrays. Code that builds this structure
        ''' must keep it consistent with their lengths.
        ''' </summary>
        Public nNumParams As Integer
        Public asParamNames() As String
        Public afParamValues() As Single
        Public nEntryCalcOption As INSStops.enuEntryCalcOptions
        Public bUseClosePrice As Boolean
        Public nUnit As enuPriceUnit
    End Structure

End Interface

''' <summary>
''' Inheriting IDisposable makes this manager usable in a Using block, unlike
''' ISeasonalityModuleBase.
''' </summary>
<Guid("FB71EEB1-4B34-4523-916C-022E385F5E89")> _
Public Interface ITradePlanManager
    Inherits IDisposable


    ''' <summary>
    ''' HasActiveTradePlan takes no account name, while ActiveTradePlan and its clone variant below
    ''' require one.
    ''' </summary>
    Function HasActiveTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function NumActiveTradeplans(ByVal sAccountName As String) As Integer
    Function ActiveTradeplanSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function ActiveTradePlan(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' This mirrors ActiveTradePlan but returns a clone, so callers can change the result without
    ''' touching the live plan.
    ''' </summary>
    Function ActiveTradePlanClone(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    Function TradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    Function TradePlanState(ByVal oDP As CNSDPBase, ByVal fAdjuster As Single) As ITradePlan.TypeTradePlanState

    ''' <summary>
    ''' Every creation variant returns Boolean and reports failure through ByRef sError, so callers
    ''' should read sError only when the result is False.
    ''' </summary>
    Function CreateTradePlan(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal nOrderAction As IOrder.enuOrderAction, ByVal sProfile As String, ByVal bDragging As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAuto(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bApplyToPosition As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanFromFulcrum(ByVal oDP As CNSDPBase, ByVal nEntryRec As Integer, ByVal dEntryPrice As Double, ByVal sProfile As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByVal bEdit As Boolean, ByRef sError As String) As Boolean
    Function CreateTradePlanAutoEx(ByVal sProfile As String, ByVal sTemplate As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sAccountName As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function EditTradePlan(ByVal oDP As CNSDPBase, ByVal dCurrentPrice As Double, ByRef sError As String) As Boolean

    Sub ClearCompletedPlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)


    ''' <summary>
    ''' Edit sessions can be closed for one symbol identity or, through CloseAnyEditSession, without
    ''' naming one.
    ''' </summary>
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()

    ''' <summary>
    ''' The ByRef array is filled for the account, and the Integer result is returned alongside it.
    ''' </summary>
    Function CompletedPlans(ByVal sAccountName As String, ByRef aoTradePlans() As ITradePlan) As Integer
    Function UnapplyTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccount As String, ByRef sError As String) As Boolean
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    Function EmptyTemplate() As ITradePlanTemplate
    Function CreateTemplate(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget, ByRef sError As String) As Boolean
    Function EditTemplate(ByVal sTemplate As String, ByVal bFulcrum As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' With ByRef oTemplate, the implementation may replace the caller's template reference with a
    ''' different object, not just modify it.
    ''' </summary>
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByVal bFulcrum As Boolean) As Boolean
    ''' <summary>
    ''' The third overload adds a ByRef entry type, a strategy name, a delegate declared in
    ''' CStrategyBlockBase and a read-only flag for the block.
    ''' </summary>
    Function EditTemplate(ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByVal sStrategyName As String, ByVal bFulcrum As Boolean, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function SaveTemplate(ByVal oTemplate As ITradePlanTemplate, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Template access goes through a cache, and UpdateTemplateInCache replaces one entry by name.
    ''' Templates saved elsewhere show up in TemplateNames and Templates only after the cache is
    ''' refreshed.
    ''' </summary>
    Sub CacheTemplates()
    Sub UpdateTemplateInCache(ByVal sTemplateName As String, ByVal oTemplate As ITradePlanTemplate)
    Function TemplateNames() As System.Collections.Generic.List(Of String)
    Function TemplateNames(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As System.Collections.Generic.List(Of String)
    Function Templates() As System.Collections.Generic.List(Of ITradePlanTemplate)
    Function Templates(ByVal nTarget As ITradePlanTemplate.enuTemplateTarget) As System.Collections.Generic.List(Of ITradePlanTemplate)

    ''' <summary>
    ''' Each Adjust member is a Sub that returns nothing, while its Replace counterpart returns
    ''' Boolean with ByRef sError. The stop versions pass threshold and level ByRef as Single, so
    ''' the caller sees the final values.
    ''' </summary>
    Sub AdjustOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean)
    Function ReplaceOrder(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer, ByVal dLevel As Double, ByVal bStopPrice As Boolean, ByRef sError As String) As Boolean
    Sub AdjustStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single)
    Function ReplaceStop(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal bThreshold As Boolean, ByRef fThreshold As Single, ByRef fStopLevel As Single, ByRef sError As String) As Boolean

    Sub ShowStopDetails(ByVal oDP As CNSDPBase, ByVal nStep As Integer, ByVal nStopIndex As Integer)

    Function TradePlanTemplate(ByVal sTemplateName As String) As ITradePlanTemplate
    Function TemplateFromBinary(ByVal oBin As BinaryReader) As ITradePlanTemplate
    Function TradePlanFromBinary(ByVal oBin As BinaryReader) As ITradePlan
    ''' <summary>
    ''' This reader takes a version string identifying the layout being read, separate from
    ''' TradePlanFromBinary.
    ''' </summary>
    Function TradePlanFromPriorBinary(ByVal oBin As BinaryReader, ByVal sVersionFrom As String) As ITradePlan
    Function CloneTradePlan(ByVal oTradePlan As ITradePlan) As ITradePlan
    Function CloneTemplate(ByVal oTemplate As ITradePlanTemplate) As ITradePlanTemplate

    Sub RemovePlansByAccount(ByVal sAccountName As String)


    Function ManageTemplates(ByVal bModal As Boolean, ByRef sError As String) As Boolean

    Sub UpdateSDKCollections()
    ''' <summary>
    ''' The three plot members are all keyed by the same sChartID string.
    ''' </summary>
    Sub DrawIntoBuffers(ByVal oDP As CNSDPBase, ByVal oPlot As CSystemPlotBase, ByVal sChartID As String)
    Sub DrawBuffers(ByVal sChartID As String)
    Sub DestroyPlot(ByVal sChartID As String)

    Sub ProcessTradePlans(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub SynchTradePlans()
    Sub ClearVBAFolder()
    ''' <summary>
    ''' Failure is reported two ways: a ByRef enuValidationError code for programs and a ByRef
    ''' sError text.
    ''' </summary>
    Function ValidateTradePlan(ByVal oTradePlan As ITradePlan, ByVal oOrderSupport As IOrderSupport, ByVal bRequireBrokerStop As Boolean, _
      ByVal bValidateQuantity As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Sub TranslatePlan(ByRef oTradePlan As ITradePlan)

    Function ChevronAreaWidth(ByVal sChartID As String, ByVal oPicture As IOTPicture, ByVal oDP As CNSDPBase) As Integer
    Function GetPositionInfo(ByVal oTradePlan As ITradePlan, ByVal oDP As CNSDPBase) As CPositionInfo()

    ' Option Finder support
    Sub ShowOptionChain(ByVal oDP As COTDPBase, ByRef oWindowinfo As IWindowInfo)


    Function ShowOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
  Sub ShowTradeThrottle()
    Function UpdateOptionFinder(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Sub CloseOptionFinder(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    ''' <summary>
    ''' Trade IDs are Int64, wider than the Integer record and handle values used elsewhere.
    ''' </summary>
    Function TradeIDs() As System.Collections.Generic.List(Of System.Int64)
    Sub CreateSpreadPlan(ByVal oTradePlan As ITradePlan, ByVal bTemplateStyle As Boolean)


    ' Proprties
    WriteOnly Property BrokerageDB() As Object

    ReadOnly Property DefaultTemplate() As String

    ''' <summary>
    ''' The Default member is keyed by chart ID, so manager(sChartID) returns that chart's
    ''' CGraphBase.
    ''' </summary>
    Default ReadOnly Property [GraphObject](ByVal sChartID As String) As CGraphBase

    ReadOnly Property FulcrumManager() As IFulcrumManager

End Interface

''' <summary>
''' An order carries its configuration (type, TIF, route, quantity, option and offset settings)
''' together with its runtime status (submitted, filled, error, number, token) and simulation
''' results.
''' </summary>
<Guid("66165F2B-A827-45D9-95AF-58648A651040")> _
Public Interface ITradePlanOrder

    ' Public methods

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String
    Function Clone() As ITradePlanOrder
    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer
    ''' <summary>
    ''' CopyOrderDetails fills an existing order from another, while Clone returns a new one.
    ''' </summary>
    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

    ' Properties
    Property LegID() As Integer
    Property OrderClass() As IOrder.enuOrderClass
    Property OrderSubmitted() As Boolean
    Property OrderFilled() As Boolean
    Property OrderError() As Boolean
    Property OrderNumber() As String
    Property OrderToken() As String
    Property OrderEvent() As IOrder.enuOrderEvent
    Property OrderAction() As IOrder.enuOrderAction
    Property OrderType() As IOrder.enuOrderType
    Property OrderRoute() As String
    Property OrderTIF() As IOrder.enuTimeInForce
    ''' <summary>
    ''' Quantity and QuantityPercent are separate Singles, and both are settable.
    ''' </summary>
    Property Quantity() As Single
    Property QuantityPercent() As Single

    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean
    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single
    Property OptionContract() As IOption

    ''' <summary>
    ''' Stop and limit offsets each come as a direction, a unit and a Double amount that are set
    ''' independently.
    ''' </summary>
    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer


    ' Sim fields
    Property DateSubmitted() As Date
    Property DateExecuted() As Date
    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double


    Property TimeLimit() As Integer
    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double

    ''' <summary>
    ''' TriggerAtTime is a flag and TriggerTime holds the time it refers to, so a TriggerTime value
    ''' has effect only where an implementation checks the flag.
    ''' </summary>
    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date
    Property StopTriggered() As Boolean

End Interface

<Guid("A4E0547E-F867-454D-BCF8-9CF901CACE15")> _
Public Interface ITradePlanState
    ''' <summary>
    ''' Steps, stops and orders are recorded through the Add methods and read back through the
    ''' indexed read-only properties below. The Num counts are settable, so keeping them in step
    ''' with what was added depends on the caller.
    ''' </summary>
    Sub AddStepRecord(ByVal nRec As Integer)
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, _
      ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, _
      ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String
    Property InitialError() As Boolean

    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property NumStops() As Integer

    Property IsLong() As Boolean
    Property Active() As Boolean
    Property Exists() As Boolean
    Property EditMode() As Boolean

    Property CurrentStep() As Integer
    Property CurrentCondition() As Integer
    ''' <summary>
    ''' OrderAbbrev is the Default property, so state(i) returns an order abbreviation.
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' OrderSteps and StopSteps return the step recorded for each order or stop, as passed in
    ''' nOrderStep or nStopStep to AddOrder and AddStop.
    ''' </summary>
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer

End Interface

<Guid("653B6F13-1D47-4532-B68E-9843D3BE79CC")> _
Public Interface ITradePlanTemplate

    ''' <summary>
    ''' The template target separates stocks and futures, options, and spreads. It is exposed
    ''' through the Target property.
    ''' </summary>
    <Guid("524DE8B5-69A4-471C-8E4E-B414B7E5E618")> _
    Enum enuTemplateTarget
        enuStocksFutures = 0
        enuOptions = 1
        enuSpreads = 2
    End Enum

    <Guid("0FCCDFDE-E6FC-4418-A40A-C3F062B4FF23")> _
    Enum enuOptionsClass
        enuBullishBearish = 0
        enuNeutral = 1
    End Enum


    ' Public methods

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' Unlike the other FromBinary members, the reader comes last, after the full symbol and chart
    ''' identity and the stops list. The identity is supplied by the caller, not read from the
    ''' stream.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
      ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, _
      ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    ''' <summary>
    ''' SetTradeInfo takes the same identity fields as FromBinary, plus the account and an initial
    ''' quantity, so an existing template can be retargeted without reading it again.
    ''' </summary>
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, _
      ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, _
      ByVal nCompression As Short, ByVal sTPExchange As String)
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Templates have two validation paths: Validate needs an IOrderSupport, while
    ''' ValidateForStrategies does not.
    ''' </summary>
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    ' Properties
    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    ''' <summary>
    ''' CopyLong is a flag stored next to the separate LongPlan and ShortPlan properties.
    ''' </summary>
    Property CopyLong() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

End Interface

''' <summary>
''' A step owns an ordered list of conditions. Conditions can be removed by object, by index or all
''' at once, and the step tracks start and completion with flags and dates.
''' </summary>
<Guid("D830FD42-5366-4E3C-A19A-B7DC186B504F")> _
Public Interface ITradeStep
    ' Methods

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    ''' <summary>
    ''' As with conditions, this CompareTo takes bInvertVBAFormulae and is not
    ''' IComparable.CompareTo.
    ''' </summary>
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub AddCondition(ByVal oCondition As ITradeCondition)
    Sub RemoveCondition(ByVal oCondition As ITradeCondition)
    ''' <summary>
    ''' RemoveConditionByIndex indexes the same list that Conditions and ConditionByIndex expose.
    ''' </summary>
    Sub RemoveConditionByIndex(ByVal nIndex As Integer)
    Sub RemoveAllConditions()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' Validation takes the step's position, account-mode flags and the symbol and exchange, and
    ''' reports failure through ByRef sError.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bPaperBased As Boolean, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

    ' Properties

    ReadOnly Property NumConditions() As Integer
    ReadOnly Property Conditions() As System.Collections.Generic.List(Of ITradeCondition)
    ''' <summary>
    ''' ConditionByIndex is the Default property, so step(i) returns a condition.
    ''' </summary>
    Default ReadOnly Property ConditionByIndex(ByVal nIndex As Integer) As ITradeCondition
    ''' <summary>
    ''' Started, Completed and their dates are set independently, so keeping the dates consistent
    ''' with the flags depends on the code that sets them.
    ''' </summary>
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As DateTime
    Property CompletedDate() As DateTime

End Interface
