' Declares a reusable trade plan template that holds a long plan and a short plan, a target
' category and an options class. SetTradeInfo and FromBinary bind a template to a concrete
' account, symbol and period. FromBinary and Clone both take a stops SortedList and an IOTUtility.
' Validate and ValidateForStrategies each report failure as an error code and as text.
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("FFF2C95D-6FD5-4E2F-A3B9-7887BC512B1D")> _
Public Interface ITradePlanTemplate
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As IO.BinaryReader)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
    ''' <summary>
    ''' bOptionOrderTemplate is ByRef, so validation also hands back a flag next to its Boolean
    ''' result.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    Property TemplateName() As String
    Property Target() As ITradePlanTemplate.enuTemplateTarget
    Property OptionsClass() As ITradePlanTemplate.enuOptionsClass
    Property CopyLong() As Boolean
    Property StrategyBased() As Boolean
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

    <Guid("C16008D4-692C-47BE-BC5B-C6E0F40580F5")> _
    Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum

    <Guid("67E337D1-2C46-439E-B5C9-C0FC88A0AE99")> _
    Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
    End Enum
End Interface
