' Declares a reusable trade plan template that holds a long and a short ITradePlan, a target and
' an options class, with serialization, cloning, comparison and validation. A template is bound to
' a concrete account, symbol, periodicity and exchange either by SetTradeInfo or while FromBinary
' reads it, and both take the same context.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Collections.Generic

<Guid("7BA93981-9253-4E69-B268-0BD719535BF1")> Public Interface ITradePlanTemplate

	''' <summary>
	''' With no explicit values, enuStocksFutures is 0, enuOptions 1 and enuSpreads 2, so reordering
	''' members renumbers them.
	''' </summary>
	<Guid("7E2D120C-18C3-4503-BEF4-F6E5D0095E2B")> Enum enuTemplateTarget
		enuStocksFutures
		enuOptions
		enuSpreads
	End Enum
	<Guid("FF5D20AB-7BD1-43F5-A072-747D527FA78E")> Enum enuOptionsClass
		enuBullishBearish
		enuNeutral
	End Enum
	Property TemplateName() As String
	Property Target() As enuTemplateTarget
	Property OptionsClass() As enuOptionsClass
       Property CopyLong() As Boolean
       Property StrategyBased() As Boolean
       Property LongPlan() As ITradePlan
       Property ShortPlan() As ITradePlan

	Sub ToBinary(ByVal oWriter As BinaryWriter)
	Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String, ByVal colStops As SortedList, ByVal oOTUtility As OTBase2021.IOTUtility, ByVal oReader As BinaryReader)
	Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As OTBase2021.IOTUtility) As OTBase2021.ITradePlanTemplate
	Function CompareTo(ByVal oTemplate As OTBase2021.ITradePlanTemplate) As Integer
       Sub SetTradeInfo(ByVal sAccountName As String, ByVal fInitialQuantity As Single, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sTPExchange As String)

	''' <summary>
	''' Besides the error code and text, Validate returns an extra Boolean through ByRef
	''' bOptionOrderTemplate.
	''' </summary>
	Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderTemplate As Boolean, ByRef nError As OTBase2021.ITradePlan.enuValidationError, ByRef sError As String) As Boolean
	Function ValidateForStrategies(ByRef nError As OTBase2021.ITradePlan.enuValidationError, ByRef sError As String) As Boolean

	Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

End Interface
