' Defines the trade-plan, alert and manual-order contracts shared across the program, plus the
' plain data carriers they pass around. ITradePlan describes a plan of steps and orders grouped
' under integer leg IDs, and its GetStateInfo returns a TypeTradePlanState snapshot whose nested
' virtual, order and fulcrum arrays grow by one element per Add call. IAlertManager creates and
' edits alerts, IAlert holds one alert's settings, and IAlertNotify receives fired alerts.
' CTypePlaceOrderDetails bundles the inputs for an order placed without an IOrder object. Option
' Strict On turns implicit narrowing conversions and late binding into compile errors.
Option Strict On

Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Diagnostics.Debug
Imports System.Windows.Forms.Application
Imports OTBase2021.IAlertNotify

''' <summary>
''' Steps are addressed by index and individual orders by a step, condition and order index triple,
''' as in FirstOrder and SetLegDirection; orders across steps are grouped under integer leg IDs.
''' </summary>
<Guid("AECD56A9-DC96-4052-9DA3-BA9827CE69D0")> Public Interface ITradePlan
    ''' <summary>
    ''' Bit flags: enuLongs is 1 and enuShorts is 2, so enuBoth is 1 Or 2 = 3, and (value And
    ''' enuLongs) &lt;&gt; 0 is true for both enuLongs and enuBoth. New members need unused powers
    ''' of two to keep combinations distinct.
    ''' </summary>
    <Guid("1D49F124-AFB8-4803-BA79-39E9BD835E28")> Enum enuEntryType
        enuLongs = &H1
        enuShorts = &H2
        enuBoth = enuLongs Or enuShorts
    End Enum

    ''' <summary>
    ''' enuNoError is 1, not 0, so an uninitialised variable of this type holds 0 and matches no
    ''' member until a Validate method fills it through its ByRef argument.
    ''' </summary>
    <Guid("10DD67C7-EF00-4F29-932C-73E28790AB6C")> Enum enuValidationError
        enuNoError = 1
        enuConditionError = 2
        enuOrderError = 3
        enuNextStepError = 4
        enuNoStepsError = 5
        enuTradePlanError = 6
    End Enum

    ''' <summary>
    ''' Each array is paired with a count (anStepRecs with nNumSteps, atVirtuals with nNumVirtuals,
    ''' atOrders with nNumOrders, atFulcrums with nNumFulcrums), and the Add methods below keep each
    ''' pair in step. Because this is a structure, assigning it copies the array and list
    ''' references, not their contents: two copies share the same arrays until an Add on one copy
    ''' reallocates that copy's array, after which they diverge.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), Guid("29652EE4-4575-49D7-A49B-953EC0437836")> Structure TypeTradePlanState
        Dim tSymbolInfo As tSymbol
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bInPosition As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bOptionsOnly As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bFulcrum As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPosition As Boolean
        Dim fUnderlyerLevel As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCompleted As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPending As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEditMode As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bProfitCurve As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLossCurve As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHasSpreadPlan As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsPercent As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsPoints As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsTotalGain As Boolean
        Dim fProfitCurve As Single
        Dim fLossCurve As Single
        Dim fCurveCommissions As Single
        Dim fEntryLevel As Single
        <MarshalAs(UnmanagedType.BStr)> Dim sTPExchange As String
        <MarshalAs(UnmanagedType.BStr)> Dim sAccountName As String
        Dim nCurrentStep As Integer
        Dim nNumSteps As Integer
        Dim nNumVirtuals As Integer
        Dim nNumOrders As Integer
        Dim nNumFulcrums As Integer
        Dim anStepRecs() As Integer
        Dim colPositions As List(Of CPositionInfo)
        Dim atVirtuals() As TypeTradePlanStateVirtual
        Dim atOrders() As TypeTradePlanStateOrder
        Dim atFulcrums() As TypeTradePlanStateFulcrum
        Dim dMultiplierDate As Date
        Dim nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify

        ''' <summary>
        ''' ReDim Preserve raises the upper bound to the current count, making room for exactly one
        ''' more slot, then the count advances. Example: with nNumSteps = 2 and entries at 0 and 1,
        ''' the array becomes 0..2, nRec lands at index 2 and nNumSteps becomes 3. From a default
        ''' structure the array is Nothing and the count 0, and ReDim Preserve creates a one-element
        ''' array. Each call copies the whole array, so n appends cost work proportional to n
        ''' squared.
        ''' </summary>
        Sub AddStepRecord(ByVal nRec As Integer)
            ReDim Preserve anStepRecs(nNumSteps)
            anStepRecs(nNumSteps) = nRec
            nNumSteps += 1
        End Sub

        ''' <summary>
        ''' Same append pattern as AddStepRecord. These Subs mutate the structure itself, so they
        ''' must be called on a variable or field; called on a value returned from a function or
        ''' property they change a temporary copy and the append is lost.
        ''' </summary>
        Sub AddVirtual(ByVal tVirtual As TypeTradePlanStateVirtual)
            ReDim Preserve atVirtuals(nNumVirtuals)
            atVirtuals(nNumVirtuals) = tVirtual
            nNumVirtuals += 1
        End Sub

        Sub AddOrder(ByVal tOrder As TypeTradePlanStateOrder)
            ReDim Preserve atOrders(nNumOrders)
            atOrders(nNumOrders) = tOrder
            nNumOrders += 1
        End Sub

        Sub AddFulcrum(ByVal tFulcrum As TypeTradePlanStateFulcrum)
            ReDim Preserve atFulcrums(nNumFulcrums)
            atFulcrums(nNumFulcrums) = tFulcrum
            nNumFulcrums += 1
        End Sub
    End Structure

    ''' <summary>
    ''' Like the other nested records, strings marshal as BSTR and Booleans as 16-bit VARIANT_BOOL
    ''' values (-1 for True), keeping the layout readable by COM clients.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), Guid("13F40CD5-8BE2-4A3B-815F-1D7307BB2217")> Structure TypeTradePlanStateVirtual
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim fCurrentLevel As Single
        Dim fNextLevel As Single
        Dim fCurrentThreshold As Single
        Dim fNextThreshold As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bLossType As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHideFlag As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bHasOrderTie As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bSaved As Boolean
    End Structure

    ''' <summary>
    ''' Stop and limit levels are Single here, so this snapshot holds prices at single precision,
    ''' while CTypePlaceOrderDetails carries prices as Double.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), Guid("2A48E885-557D-4E4E-AA13-C1DDEFA10E52")> Structure TypeTradePlanStateOrder
        <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim nOrderType As IOrder.enuOrderType
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        Dim nOrderIndex As Integer
        Dim fStopLevel As Single
        Dim fLimitLevel As Single
        <MarshalAs(UnmanagedType.VariantBool)> Dim bSubmitted As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bFilled As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEntry As Boolean
    End Structure

    ''' <summary>
    ''' Records its own periodicity and compression separately from the plan-level fields in
    ''' TypeTradePlanState.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), Guid("D69FD701-975A-4650-A03F-0EED8E1BD6A1")> Structure TypeTradePlanStateFulcrum
        Dim nID As Integer              'Fulcrum ID
        <MarshalAs(UnmanagedType.VariantBool)> Dim bEditing As Boolean
        <MarshalAs(UnmanagedType.VariantBool)> Dim bArmed As Boolean
        Dim nArmedCondition As IFulcrum.enuFulcrumTradeCondition
        Dim nTradeCondition As IFulcrum.enuFulcrumTradeCondition
        Dim fLevel As Single
        Dim fUpperTradingLevel As Single
        Dim fLowerTradingLevel As Single
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        Dim dDateActivated As Date
    End Structure

    ''' <summary>
    ''' FromBinary receives account, symbol, country, exchange, symbol type, periodicity,
    ''' compression and TP exchange as arguments beside the reader, so a caller restoring a plan
    ''' must already know them; colStops and oOTUtility are the same pair that Clone and
    ''' EnsureConditions take.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As System.IO.BinaryReader)
    Sub AddTradeStep(ByVal oTradeStep As ITradeStep)
    Sub InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep)
    Sub RemoveTradeStep(ByVal nIndex As Integer)
    Function LegOrders(ByVal nLegID As Integer, ByVal bAll As Boolean, ByVal bSubmitted As Boolean, bExecuted As Boolean) As List(Of ITradePlanOrder)
    ''' <summary>
    ''' Besides returning the order, it reports where that order sits through the three ByRef index
    ''' arguments.
    ''' </summary>
    Function FirstOrder(ByVal nLegID As Integer, ByRef nStepIndex As Integer, ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As ITradePlanOrder
    Function FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean
    Sub IdentifyLegs()
    Function GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer
    Sub UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer)
    Function GetReferenceCount(ByVal nNextStep As Integer) As Integer
    Function UnderlyerLegID() As Integer
    Function GetStepSummary(ByVal nStep As Integer) As String
    Function GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo) 'Dictionary key is the Leg ID, and the value is a OrderClassInfo spec for a given leg.
    Function GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single
    Function GetOptionFromPriorLegOrder(ByVal nLegID As Integer) As IOption
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan
    ''' <summary>
    ''' ITradePlan does not inherit IComparable, so List.Sort or Array.Sort cannot use this
    ''' two-argument CompareTo on their own; a sorting caller needs a comparer that calls it and
    ''' picks bInvertVBAFormulae.
    ''' </summary>
    Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' The result is a structure, so the caller receives its own copy, though the arrays and
    ''' position list inside it are shared references.
    ''' </summary>
    Function GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal colPositions As List(Of CPositionInfo), ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As TypeTradePlanState
    Function LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder 'returns the last executed order for a given leg id, or nothing if that leg has no executed orders
    Function GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double
    Sub SetPlanDirection(ByVal nAction As IOrder.enuOrderAction)
    Sub SetLegDirection(ByVal nAction As IOrder.enuOrderAction, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer)
    Function EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean 'If there are any virtual levels whose retracements are undefined reference an unexecutable condition, iterate through those and fix those references
    ''' <summary>
    ''' Validation reports through the Boolean result plus an enuValidationError code and message in
    ''' sError, both ByRef, and a separate option-order warning flag; ValidateCondition reports the
    ''' same way for a single step and condition.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The overloads differ only by the trailing ITradeCondition, and resolution goes by argument
    ''' count, so passing Nothing as a third argument still selects the second overload.
    ''' </summary>
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean
    Function IsBeingAdjusted() As Boolean
    Sub InvertVBA()
    Sub SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer)
    Sub CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder)
    Sub ApplySpreadRatio(ByVal fRatio As Single)
    Sub ExtendPlan(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal bPopulateOrder As Boolean, ByVal oOption As IOption)
    Sub Clean()
    Function DetermineInitialQuantity(ByVal fNewQuantity As Single) As Single
    Function HasOptionOrders() As Boolean
    Function HasOrdersToSubmit() As Boolean 'returns true if there are any orders that have not been submitted yet
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

    Property TemplateTarget As ITradePlanTemplate.enuTemplateTarget
    Property OptionsClass As ITradePlanTemplate.enuOptionsClass
    Property AccountName() As String
    Property Symbol() As String       'contains the underlyer symbol if the platform is options, NOT the options contract symbol
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property TPExchange() As String
    Property LongSide() As Boolean
    ReadOnly Property CustomPlan() As Boolean
    Property CloseAllOnComplete() As Boolean
    Property Started() As Boolean
    Property StartDate() As Date
    Property Completed() As Boolean
    Property CompletedDate() As Date        'The date of evaluation that the plan was completed
    Property ProcessedDate() As Date        'Date that the bars of the last step are evaluated
    Property InitialQuantity As Single
    Property CurrentStep As Integer
    Property PreviousStep As Integer
    ReadOnly Property Steps() As List(Of ITradeStep)
    ReadOnly Property LegCount() As Integer
    Property TradePlanBase() As String
    Property UpdateInDB() As Boolean        'True if plan instance needs to be saved in DB
    Property ReProcess() As Boolean
    Property OptionFinderSettings() As IOptionFinderSettings
    Property OptionSearchSettings() As IOptionSearchSettings
    Property Source() As String
End Interface

''' <summary>
''' Inheriting IDisposable means an implementation must supply Dispose, and holders can scope a
''' manager with a Using block.
''' </summary>
<Guid("D63BE7D9-6496-4EE4-812E-0D98336649CB")> Public Interface IAlertManager
    Inherits IDisposable
    ''' <summary>
    ''' Each member has an explicit value, so declaration order is irrelevant: ALERT_rtTradeSize is
    ''' 10 although it is listed after 11 and 12, and adding a member never shifts the others.
    ''' Positive values sit beside quote fields, negative values from -1 to -9 beside signal,
    ''' pattern and indicator alerts.
    ''' </summary>
    <Guid("222DB455-BBF7-47E9-9DDB-BEF5B249ADB3")> Enum enuAlertType
        ALERT_rtOpen = 1
        ALERT_rtHigh = 2
        ALERT_rtLow = 3
        ALERT_rtLast = 4
        ALERT_rtPrevClose = 5
        ALERT_rtBid = 6
        ALERT_rtAsk = 7
        ALERT_rtVolume = 8
        ALERT_rtOpenInt = 9
        ALERT_rtBidSize = 11
        ALERT_rtAskSize = 12
        ALERT_rtTradeSize = 10
        ALERT_rt52WeekHigh = 16
        ALERT_rt52WeekLow = 17
        ALERT_rtNet = 18
        ALERT_rtNetPct = 19
        ALERT_NewSignal = -1
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewPattern = -3
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternByGroup = -6
        ALERT_Indicator = -7
        ALERT_IndicatorAnySymbol = -8
        ALERT_IndicatorByGroup = -9
    End Enum 'ENUM: enuAlertType  values defined for both Active and Executed alerts

    ''' <summary>
    ''' Unlike the other enums here, the members have no explicit values, so Alert_Active is 0,
    ''' Alert_Triggered 1 and Alert_Expired 2; a default-initialised status reads as Active, and
    ''' inserting a member before the end renumbers those after it.
    ''' </summary>
    <Guid("F884A521-6CD6-49A0-B894-4D5144796307")> Enum enuAlertStatus
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum 'ENUM: enuAlertStatus  State of the alert

    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' The symbol, country, exchange and symbol-type arrays are parallel: element i of each
    ''' describes the same symbol, so they need matching lengths and order.
    ''' </summary>
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' Unlike AddTrendlineAlert, which takes an INSSymbol and passes results back ByRef, this
    ''' variant takes the symbol as separate strings and a type, returns an Integer, and hands back
    ''' the alert band and price-above flag ByRef.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
End Interface

<Guid("564360EF-1021-427D-A49C-A0F9CEF47B68")> Public Interface IAlert
    ''' <summary>
    ''' Clone returns a separate IAlert, while CopyProperties overwrites the receiving alert from a
    ''' source.
    ''' </summary>
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)
    Sub Compile()
    Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean

    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Limit() As Single
    Property DirectionBelow() As Boolean
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean
    Property Timeout() As Integer
    Property ShowChart() As Boolean
    Property DateCreated() As Date
    Property AlertType() As Integer
    Property WAVPath() As String
    Property PlayTimes() As Integer
    Property DateHit() As Date
    Property RTValueHit() As Single
    Property Trendline() As Boolean
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
    Property AlertPatterns() As String()
    Property Strategy() As String
    Property LongIndicator() As String
    Property ShortIndicator() As String
End Interface

<Guid("4DB5B557-BC66-4FDC-8D86-0194219ACF2E")> Public Interface IAlertNotify
    ReadOnly Property Name As String    'Name of notified object. For tracking purposes only
    Sub AlertFired(ByVal oAlert As IAlert)
End Interface

''' <summary>
''' A plain field bag with no constructor or methods: each reference field, including the arrays,
''' the option contract and the allocation dictionary, is Nothing until assigned, and numeric and
''' Boolean fields start at zero or False.
''' </summary>
Public Class CTypePlaceOrderDetails     'This class is used to capture all info necessary to place a manual order without using a IOrder object
    Public sSymbol As String
    Public sCountry As String
    Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public OptionContract As IOption    'Set these properties for option orders
    Public nOrderAction As IOrder.enuOrderAction
    Public nOrderType As IOrder.enuOrderType
    Public nOrderTIF As IOrder.enuTimeInForce
    Public sOrderRoute As String
    Public fQuantity As Single
    Public dStopPrice As Double
    Public dLimitPrice As Double
    Public dTrailOffset As Double
    Public dLastPrice As Double
    Public bTimeTrigger As Boolean
    Public dTriggerTime As Date
    Public sAccountName As String
    Public bAllOrNone As Boolean
    Public bStopLoss As Boolean     'not an order property, used to pass stoploss or profit target info to managed order object
    Public bPctChange As Boolean    '... pct change or price indicator
    Public bFuturesAutoTrade As Boolean 'True if this is an order that is being tied to an auto trade directive
    Public bMultiLeg As Boolean     'True if this is a multi-leg order
    ''' <summary>
    ''' No code here ties nNumLegs to the arrays: the caller sizes asMultiLegSymbols through
    ''' adMultiLegLastPrices to the leg count and fills index i of each for leg i, so symbol, type,
    ''' action, quantity, contract and last price of the second leg all sit at index 1.
    ''' </summary>
    Public nNumLegs As Integer      'Length of the following 4 arrays
    Public asMultiLegSymbols() As String    'There are just for multi-leg options
    Public anMutliLegSymbolTypes() As enuSymbolType
    Public anMultiLegOrderActions() As IOrder.enuOrderAction
    Public afMultiLegQuantities() As Single
    Public aoMultiLegOptionContracts() As IOption
    Public adMultiLegLastPrices() As Double
    ''' <summary>
    ''' Must be assigned a new Dictionary before entries are added; keys follow Dictionary rules, so
    ''' each sub-account name appears once and adding a duplicate throws.
    ''' </summary>
    Public colSubAccountAllocation As Dictionary(Of String, Integer)    'Record is a subaccount sub.account name, int is the number of lots, will result in multiple orders in the clientdll
    Public sAlgoDefinition As String
End Class

Public Class CStopsPlotInfo
    ''' <summary>
    ''' Starts as Nothing, so callers create the list before adding CStopPlotInfo items.
    ''' </summary>
    Public Stops As List(Of CStopPlotInfo)
End Class

''' <summary>
''' Follows the .NET sender-and-arguments event pattern, so it can type an Event and handlers attach
''' with AddHandler or Handles.
''' </summary>
Public Delegate Sub ColumnSizeEventHandler(ByVal sender As Object, ByVal e As ColumnSizeEventArgs)
