' Declares one step of a trade plan: an ordered list of ITradeCondition objects plus start and
' completion flags and dates. It also provides serialization, cloning, comparison, cleanup,
' order-status queries and validation.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Collections.Generic

<Guid("E4523E71-C32A-4BE6-8D11-4A69CFD1245D")> Public Interface ITradeStep

	ReadOnly Property Conditions() As List(Of OTBase2021.ITradeCondition)
	Property Started() As Boolean
	Property Completed() As Boolean
	Property StartDate() As Date
	Property CompletedDate() As Date

	Property UnderlyerClose() As Single

	Sub ToBinary(ByVal oWriter As BinaryWriter)
	Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As OTBase2021.IOTUtility)

	Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As OTBase2021.IOTUtility) As OTBase2021.ITradeStep
	Function CompareTo(ByVal oTradeStep As OTBase2021.ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer

	Sub Clean()
	Function HasFilledOrder() As Boolean
	Function HasSubmittedOrder() As Boolean
	''' <summary>
	''' Besides the Boolean, this returns the condition's index and its order's index through the
	''' two ByRef parameters.
	''' </summary>
	Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
       Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

   End Interface
