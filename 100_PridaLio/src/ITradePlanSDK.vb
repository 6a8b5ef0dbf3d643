' Declares the interfaces for a trade plan's pieces: a chart-facing state snapshot, steps, orders
' and templates, plus the window information that ITradePlanManager.ShowOptionChain hands back.
' Steps hold lists of ITradeCondition, and templates hold a long and a short ITradePlan. Steps,
' orders and templates each write themselves with ToBinary, rebuild with FromBinary and copy with
' Clone; for steps and templates both rebuild paths also receive a non-generic SortedList of stops
' and an IOTUtility from the caller. Every interface carries a fixed Guid for COM identity.
Imports System.Runtime.InteropServices

''' -----------------------------------------------------------------------------
''' Interface ITradePlanState
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Trade Plan Interface
''' </summary>
''' -----------------------------------------------------------------------------
<Guid("420A2BF8-DCCE-41F3-8318-359996C4FBDF")> _
Public Interface ITradePlanState

    ''' <summary>
    ''' Default property: oState(i) returns the order abbreviation at index i. AddOrder's six
    ''' arguments line up by name and type with the six per-order indexed readers: OrderIndexes,
    ''' OrderSteps, OrderAbbrev, OrderLevel, OrderError and OrderLossType.
    ''' </summary>
    Default ReadOnly Property OrderAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property OrderIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property OrderLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property OrderError(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' The per-stop readers likewise line up with AddStop's arguments, except that AddStop takes
    ''' the level as Single while StopLevel returns Double; a Single 1.1 widened to Double reads
    ''' back as about 1.10000002384186.
    ''' </summary>
    ReadOnly Property StopAbbrev(ByVal nIndex As Integer) As String
    ReadOnly Property StopIndexes(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopLevel(ByVal nIndex As Integer) As Double
    ReadOnly Property StopLossType(ByVal nIndex As Integer) As Boolean
    ReadOnly Property PriceBased(ByVal nIndex As Integer) As Boolean

    ''' <summary>
    ''' StepRecs pairs with AddStepRecord, which takes one record number per call.
    ''' </summary>
    ReadOnly Property StepRecs(ByVal nIndex As Integer) As Integer
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    Property LastEntryPrice() As Double
    Property LastOrderAbbrev() As String
    Property InitialError() As Boolean

    ''' <summary>
    ''' NumSteps, NumOrders and NumStops are read-write, so this interface does not tie them to the
    ''' number of Add calls made.
    ''' </summary>
    Property NumSteps() As Integer
    Property NumOrders() As Integer
    Property NumStops() As Integer
    Property IsLong() As Boolean
    Property Active() As Boolean
    Property Exists() As Boolean
    Property EditMode() As Boolean
    Property CurrentStep() As Integer
    Property CurrentCondition() As Integer

    Sub AddStepRecord(ByVal nRec As Integer)

    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)

    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)

    Sub Terminate()

End Interface

''' -----------------------------------------------------------------------------
''' Interface ITradeStep
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Trade plan step interface
''' </summary>
''' -----------------------------------------------------------------------------
<Guid("34BB9A31-F672-4197-AF11-82231627FA55")> _
Public Interface ITradeStep

    ''' <summary>
    ''' ToBinary and FromBinary must stay symmetrical: the reader has to consume fields in the order
    ''' the writer emitted them, or every later read in the stream is shifted.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    ''' <summary>
    ''' Clone takes the same colStops and IOTUtility as FromBinary, so a copied step is built
    ''' against a stops collection the caller supplies.
    ''' </summary>
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep

    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer

    Sub Clean()

    Function HasFilledOrder() As Boolean

    Function HasSubmittedOrder() As Boolean

    ''' <summary>
    ''' Returns a Boolean plus two ByRef indexes naming a condition and an order, giving callers the
    ''' position without a second search through Conditions.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean

    ''' <summary>
    ''' Validation needs context from outside the step: its position nCurrentStep out of
    ''' nTotalSteps, the started, custom and paper flags, and the symbol and exchange; failure text
    ''' comes back in sError.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' The property is ReadOnly but returns the List itself, so callers can still add, remove or
    ''' reorder conditions through the returned reference.
    ''' </summary>
    ReadOnly Property Conditions() As List(Of ITradeCondition)

    ''' <summary>
    ''' Started, Completed and their dates are independent settable properties; nothing in this
    ''' interface keeps a date in step with its flag.
    ''' </summary>
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
    Property UnderlyerClose() As Single
End Interface


''' -----------------------------------------------------------------------------
''' Interface ITradePlanOrder
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Order interface in trade plan
''' </summary>
''' -----------------------------------------------------------------------------
<Guid("48E1FE3F-F852-449C-977F-618CCDF5CEB5")> _
Public Interface ITradePlanOrder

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
    ''' Quantity and QuantityPercent are separate Single properties that can both hold values at
    ''' once.
    ''' </summary>
    Property Quantity() As Single
    Property QuantityPercent() As Single
    Property OptionRoll() As Integer
    Property OptionExpiration() As Integer
    Property OptionITM() As Boolean

    Property OptionOffset() As IOptionable.enuMoneyOffset
    Property OptionOffsetAmount() As Single

    Property UseWeeklyOptions() As Boolean
    Property OptionContract() As IOption

    Property StopOffsetDirection() As IOrder.enuOffsetDirection
    Property StopOffsetUnit() As IOrder.enuOffsetUnit
    Property LimitOffsetDirection() As IOrder.enuOffsetDirection
    Property LimitOffsetUnit() As IOrder.enuOffsetUnit
    ''' <summary>
    ''' StopOffset and LimitOffset are Doubles read together with the matching Direction and Unit
    ''' enum properties above.
    ''' </summary>
    Property StopOffset() As Double
    Property LimitOffset() As Double
    Property ATRPeriods() As Integer


    Property DateSubmitted() As Date
    Property DateExecuted() As Date

    Property SubmittedPrice() As Double
    Property SubmittedStopPrice() As Double
    Property ExecutedPrice() As Double

    Property TimeLimit() As Integer

    Property Adjusting() As Boolean
    Property AdjustedOffset() As Double

    Property TriggerAtTime() As Boolean
    Property AllorNone() As Boolean
    Property TriggerTime() As Date

    Property StopTriggered() As Boolean

    Property ContractKey() As String
    Property PositionKey() As String

    ''' <summary>
    ''' Unlike steps and templates, an order reads and clones itself with no stops collection or
    ''' IOTUtility.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''' <summary>
    ''' Building the summary needs a CNSDPBase and a record number as well as the order's own
    ''' fields.
    ''' </summary>
    Function OrderSummary(ByVal bInTrade As Boolean, ByVal fInitialQuantity As Single, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal bShortHand As Boolean) As String

    Function OrderSymbol(ByVal nRec As Integer, ByVal oDP As CNSDPBase) As String

    Function Clone() As ITradePlanOrder

    Function CompareTo(ByVal oTPOrder As ITradePlanOrder) As Integer

    Sub CopyOrderDetails(ByVal oTradePlanOrder As ITradePlanOrder)

    ''' <summary>
    ''' Validation is told the order's place (step, condition, total steps) and returns failure text
    ''' through sError.
    ''' </summary>
    Function ValidateOrder(ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nTotalSteps As Integer, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Returns an IOption for the given record, separate from the settable OptionContract property,
    ''' so the two can differ.
    ''' </summary>
    Function GetOptionContract(ByVal oDP As CNSDPBase, ByVal nRec As Integer) As IOption

End Interface

''' -----------------------------------------------------------------------------
''' Interface ITradePlanTemplate
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Template interface for trade plans
''' </summary>
''' -----------------------------------------------------------------------------
<Guid("24D3C23F-50A4-47B1-BFF8-832B88CDB155")> _
Public Interface ITradePlanTemplate

    Property TemplateName() As String

    ''' <summary>
    ''' Implicit values: enuStocksFutures = 0, enuOptions = 1, enuSpreads = 2; ITradePlanManager
    ''' takes this value in CreateTemplate, TemplateNames and Templates, so reordering changes what
    ''' stored numbers mean.
    ''' </summary>
    <Guid("9E099578-036D-41FD-B2F1-3EE31EB4A8AD")> _
    Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
    End Enum

    ''' <summary>
    ''' Implicit values: enuBullishBearish = 0, enuNeutral = 1.
    ''' </summary>
    <Guid("8F8E8D6D-4262-4BC0-984A-C56513F9C27C")> _
    Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum

    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass

    Property CopyLong() As Boolean

    Property StrategyBased() As Boolean

    ''' <summary>
    ''' A template carries one plan for each direction, with CopyLong stored as a separate flag
    ''' beside them.
    ''' </summary>
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    ''' <summary>
    ''' Unlike the other FromBinary members, the reader comes last, after the full trade identity of
    ''' account, symbol, country, exchange, symbol type, periodicity, compression and sTPExchange.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As System.IO.BinaryReader)

    Function Clone(ByVal colStops As System.Collections.SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate

    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer

    ''' <summary>
    ''' Takes the same identity fields as FromBinary, without the stream, stops and utility
    ''' arguments, plus fInitialQuantity.
    ''' </summary>
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)

    ''' <summary>
    ''' Besides the Boolean and error outputs, Validate sets ByRef bOptionOrderTemplate as a second
    ''' result; ValidateForStrategies reports through the same code-and-text pair without an
    ''' IOrderSupport.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
End Interface

''' -----------------------------------------------------------------------------
''' Interface IWindowInfo
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Window Information Class
''' </summary>
''' -----------------------------------------------------------------------------
<Guid("36DB27C1-843B-450D-90AC-21473ECDD034")> _
Public Interface IWindowInfo

    ''' <summary>
    ''' The position and size values are all read-only, so MoveIt is the member that changes them.
    ''' </summary>
    ReadOnly Property Handle() As Integer
    ReadOnly Property Left() As Integer
    ReadOnly Property Top() As Integer
    ReadOnly Property Width() As Integer
    ReadOnly Property Height() As Integer
    ReadOnly Property ScaleLeft() As Integer
    ReadOnly Property ScaleTop() As Integer
    ReadOnly Property ScaleWidth() As Integer
    ReadOnly Property ScaleHeight() As Integer

    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()

    ''' <summary>
    ''' WindowState and WindowID are Short, not Integer, and settable.
    ''' </summary>
    Property WindowState() As Short
    Property WindowID() As Short
    ReadOnly Property IsFormClosed() As Boolean

End Interface
