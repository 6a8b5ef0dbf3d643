' Declares the COM contract for a trade plan template that holds a long and a short ITradePlan and
' targets stocks/futures, options or spreads. ToBinary writes a template. FromBinary and Clone
' rebuild one, and both take a stops SortedList and an IOTUtility. SetTradeInfo binds the template
' to an account, a symbol and a periodicity with compression. Validate and ValidateForStrategies
' return a Boolean and pass the detailed outcome back through ByRef ITradePlan.enuValidationError
' and message arguments.
Imports System.Runtime.InteropServices

<Guid("B87C0810-34A1-4C16-A405-DB7615580815")>
Public Interface ITradePlanTemplate
    ''' <summary>
    ''' The enum carries its own Guid, separate from the interface's Guid, and its unvalued members
    ''' run 0 to 2.
    ''' </summary>
    <Guid("9F91C3DE-376A-4AC0-9B0A-F70EFD63E2B0")>
    Enum enuTemplateTarget
        enuStocksFutures
        enuOptions
        enuSpreads
    End Enum
    <Guid("2E4F1772-C2E2-4C23-98DD-E79934390889")>
    Enum enuOptionsClass
        enuBullishBearish
        enuNeutral
    End Enum

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                      ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String,
                      ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As System.IO.BinaryReader)

    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlanTemplate
    ''' <summary>
    ''' Returns an Integer, so the result can express an ordering as well as equality.
    ''' </summary>
    Function CompareTo(ByVal oTemplate As ITradePlanTemplate) As Integer

    Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single,
                        ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType,
                          ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)

    Function Validate(ByVal oOrderSupport As IOrderSupport,
                             ByRef bOptionOrderTemplate As Boolean,
                             ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForStrategies(ByRef nError As ITradePlan.enuValidationError, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Returns nothing directly; it fills four ByRef Boolean flags, two for entry orders and two
    ''' for exit orders.
    ''' </summary>
    Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

    Property TemplateName() As String
    Property Target() As enuTemplateTarget
    Property OptionsClass() As enuOptionsClass
    Property CopyLong() As Boolean
    Property StrategyBased() As Boolean


    Property LongPlan() As ITradePlan
    Property ShortPlan() As ITradePlan

End Interface
