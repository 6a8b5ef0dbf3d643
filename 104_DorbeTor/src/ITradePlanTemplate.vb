' A template holds a long plan and a short plan, with CopyLong beside them, plus a target market
' kind, an options class and a strategy-based flag. FromBinary needs the full trade identity,
' stops and utility as well as the reader, so a template is tied to a symbol when read;
' SetTradeInfo sets the same fields later. Both validation calls report an enum error and text
' through ByRef.
Imports System.Runtime.InteropServices

<Guid("81CB30CA-1FD1-424E-A87B-18EA63146952")> _
Public Interface ITradePlanTemplate
    <Guid("39921260-7B00-4322-984A-379B075EFA60")> _
    Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
    End Enum

    ' delineates descriptions for option templates
    <Guid("6A8A50FB-72E5-4F62-96DE-A237D3F86BE7")> _
    Enum enuOptionsClass
        ''' <summary>
        ''' enuBullishBearish is 0 and enuNeutral is 1.
        ''' </summary>
        enuBullishBearish
        enuNeutral
    End Enum

    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    ''' <summary>
    ''' Here the reader is the last parameter, whereas ITradeCondition.FromBinary takes it first.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, _
                   ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short, _
                   ByVal sTPExchange As String, _
                   ByVal colStops As SortedList, _
                   ByVal oOTUtility As IOTUtility, _
                   ByVal oReader As System.IO.BinaryReader)

    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer
    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)
    ''' <summary>
    ''' bOptionOrderTemplate is ByRef, so validation can also report whether the template places
    ''' option orders.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Passes back four ByRef flags: whether entries and exits use MOO or MOC orders.
    ''' </summary>
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

#Region "Properties"
    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan
    Property TemplateName() As String
    Property CopyLong() As Boolean
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property StrategyBased() As Boolean
#End Region

End Interface
