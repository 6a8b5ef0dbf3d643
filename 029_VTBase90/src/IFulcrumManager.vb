' Defines the service that holds the set of fulcrums: it creates, edits, deletes and clears them,
' reports whether one is active or loaded, and exposes the whole set as a SortedList. Analysis
' goes through AnalyzeFulcrum, Armed, CalculateFulcrumLevels and EstablishFulcrumLevels, which
' take a fulcrum, a data provider and record indexes. Chart work goes through AddFulcrum,
' UpdateFulcrum and UpdateGraph with an IOTGraph. Inheriting IDisposable obliges each
' implementation to provide Dispose.
Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("AFF09D59-E547-4BF7-AFC7-AB69620D2128")> _
Public Interface IFulcrumManager
	Inherits System.IDisposable

	Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
	Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As VTBase90.INSSymbol, ByVal oDP As VTBase90.CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
	Sub BringEditorToFront()
	Function UpdateFulcrum(ByVal oDP As VTBase90.CNSDPBase, ByVal oGraph As VTBase90.IOTGraph) As Boolean
	Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As VTBase90.INSSymbol, ByVal oDP As VTBase90.CNSDPBase, ByVal sProfile As String) As Boolean
	''' <summary>
	''' Every parameter before sPath is ByRef, so the implementation can replace the fulcrum,
	''' template, entry type and both position strings the caller holds, separately from the Boolean
	''' result.
	''' </summary>
	Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
	Function InitializeFulcrum() As VTBase90.IFulcrum
	''' <summary>
	''' Returns an order action and also hands back a cushion level through ByRef
	''' fOrderCushionLevel, so callers read both.
	''' </summary>
	Function AnalyzeFulcrum(ByVal oFulcrum As VTBase90.IFulcrum, ByVal oDP As VTBase90.CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As VTBase90.IOrder.enuOrderAction
	Function Armed(ByVal oFulcrum As VTBase90.IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
	Function CalculateFulcrumLevels(ByVal oFulcrum As VTBase90.IFulcrum, ByVal oDP As VTBase90.CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
	''' <summary>
	''' Has no return value; its output reaches the caller only through ByRef oFulcrum.
	''' </summary>
	Sub EstablishFulcrumLevels(ByVal oDP As VTBase90.CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As VTBase90.IFulcrum)
	Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
	Function ClearFulcrums() As Boolean
	Sub ShowFulcrumList()
	Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub CloseAnyEditSession()
	Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
	Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
	Function UpdateGraph(ByVal oDP As VTBase90.CNSDPBase, ByVal oGraph As VTBase90.IOTGraph) As Boolean
	Function Fulcrums() As SortedList

End Interface
