' Defines the trade plan contracts. The first is a state object that tracks steps, orders and
' stops through counters, indexed read-only views and Add methods. The second is a trade step that
' holds conditions and start and completion data. The third is a template that pairs a long and a
' short ITradePlan for a target market. Steps and templates both serialize through BinaryWriter
' and BinaryReader. Clone and FromBinary take the same stops SortedList and IOTUtility pair to
' rebuild them. Validation reports pass or fail as a Boolean, with the message in a ByRef string.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO

#Region "ITradePlanState interface"
<Guid("77FB7630-BBEF-40A8-8BC1-501FC3646140")> Public Interface ITradePlanState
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
    ''' Because this is the Default property, indexing an ITradePlanState directly as state(i) reads
    ''' OrderAbbrev(i).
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
    ReadOnly Property OrderSteps(ByVal nIndex As Integer) As Integer
    ReadOnly Property StopSteps(ByVal nIndex As Integer) As Integer
    Sub AddStepRecord(ByVal nRec As Integer)
    ''' <summary>
    ''' fStopLevel is a Single while StopLevel reads back as a Double, so a stop level arrives at
    ''' Single precision. AddOrder, by contrast, takes its level as a Double.
    ''' </summary>
    Sub AddStop(ByVal nStopIndex As Integer, ByVal nStopStep As Integer, ByVal sStopAbbrev As String, ByVal fStopLevel As Single, ByVal bPriceBased As Boolean, ByVal bStopLossType As Boolean)
    Sub AddOrder(ByVal nOrderIndex As Integer, ByVal nOrderStep As Integer, ByVal sOrderAbbrev As String, ByVal dOrderLevel As Double, ByVal bOrderError As Boolean, ByVal bOrderLossType As Boolean)
    Sub Terminate()
End Interface
#End Region

#Region "ITradeStep interface"
<Guid("EEE32462-1935-4275-9F2B-80A6971574ED")> Public Interface ITradeStep
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
    Property UnderlyerClose() As Single
    ''' <summary>
    ''' ReadOnly only fixes the list reference. Callers can still add or remove conditions in the
    ''' returned List.
    ''' </summary>
    ReadOnly Property Conditions() As List(Of ITradeCondition)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' BinaryReader has no field markers, so FromBinary must read the fields in exactly the order
    ''' that ToBinary writes them.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)

    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    ''' <summary>
    ''' bInvertVBAFormulae is passed into the comparison along with the other step, so the same pair
    ''' of steps can compare differently depending on the flag.
    ''' </summary>
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer

    Sub Clean()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' Both ByRef arguments are outputs the implementation can set alongside its Boolean result.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean

    ''' <summary>
    ''' Every argument except sError is an input. The Boolean gives pass or fail, and any message
    ''' comes back through the ByRef sError.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean
End Interface
#End Region

#Region "ITradePlanTemplate interface"
<Guid("21C7655D-D104-4E68-B83C-E6C06554EB13")> Public Interface ITradePlanTemplate
    ''' <summary>
    ''' Because it is nested in the interface, code names it ITradePlanTemplate.enuOptionsClass.
    ''' Implicit numbering makes enuBullishBearish 0 and enuNeutral 1.
    ''' </summary>
    <Guid("6B1B791E-3FC6-47C0-BE55-471E569993F0")> Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum

    ''' <summary>
    ''' Implicit numbering gives enuStocksFutures 0, enuOptions 1 and enuSpreads 2, so an unset
    ''' Target reads as enuStocksFutures.
    ''' </summary>
    <Guid("4B419178-EB77-45A3-A0E2-294F65EF225F")> Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
    End Enum

    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean 'This property is only valid for paper based trading symbols. 
    Property StrategyBased() As Boolean 'This property is only valid to define stocks and futures trade plans.
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' sTPExchange has no ByVal keyword, which in Visual Basic .NET still passes it by value. The
    ''' reader comes last here, while ToBinary takes its writer alone.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, _
                   ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, sTPExchange As String, _
                   ByVal colStops As SortedList, _
                   ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer

    ''' <summary>
    ''' Takes the same symbol, periodicity, compression and sTPExchange arguments as FromBinary,
    ''' plus fInitialQuantity, but no reader, stops list or utility.
    ''' </summary>
    Sub SetTradeInfo(ByVal sAccountName As String, _
                     ByVal fInitialQuantity As Single, _
                     ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, sTPExchange As String)

    ''' <summary>
    ''' Returns pass or fail, and hands back three ByRef outputs: bOptionOrderTemplate, an
    ''' ITradePlan.enuValidationError code and the message text.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Reports four order-type flags through ByRef arguments and returns nothing itself.
    ''' </summary>
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)
End Interface
#End Region
