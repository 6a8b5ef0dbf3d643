' Declares a reusable trade plan template that holds a separate LongPlan and ShortPlan, tagged
' with a target and an options class. SetTradeInfo and FromBinary take the same account, symbol,
' periodicity, compression and exchange details, which bind a template to a concrete instrument.
' Like ITradeCondition, FromBinary and Clone also need the shared stops list and utility object.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.IO

<Guid("1C64414F-96FC-434B-8993-C01693C2D139")> _
Public Interface ITradePlanTemplate

#Region "Enums - Public"

    ''' <summary>
    ''' The options class is either bullish-bearish (0) or neutral (1).
    ''' </summary>
    <Guid("AB031E75-4584-48B1-AB4F-0CC0B3CB25F4")> _
    Enum enuOptionsClass
        enuBullishBearish = 0
        enuNeutral = 1
    End Enum

    ''' <summary>
    ''' The explicit numbers fix what each target stores.
    ''' </summary>
    <Guid("0078AD87-0807-46F0-B326-54198EC1934F")> _
    Enum enuTemplateTarget
        enuStocksFutures = 0
        enuOptions = 1
        enuSpreads = 2
    End Enum

#End Region

#Region "Methods - Public"

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
    ''' <summary>
    ''' Besides the Boolean result, Validate returns a validation error code, its text, and whether
    ''' the template holds option orders.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' The four ByRef flags report market-on-open and market-on-close use, each for entry and for
    ''' exit.
    ''' </summary>
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

#End Region

#Region "Properties - Public"

    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean
    Property StrategyBased() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

#End Region

End Interface
