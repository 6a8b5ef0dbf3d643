' Contract for managing fulcrums on charts: creating, editing, analyzing, arming and deleting
' them, reporting their state per symbol, and refreshing graphs. Fulcrums are addressed either by
' an Integer ID or by symbol, country, exchange and symbol type, and the full set comes back as a
' SortedList. The interface also inherits IDisposable.
Imports System.Runtime.InteropServices
Imports System.Collections

<Guid("FE865493-344C-4CC8-BBB9-4E232A5E9847")> _
Public Interface IFulcrumManager
    Inherits IDisposable

    Function FulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean) As Boolean
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
    Sub BringEditorToFront()
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' The fulcrum, template, entry type and both position strings are ByRef, so the callee may
    ''' replace all five; the delegate lets it add strategy finder parameters.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function InitializeFulcrum() As IFulcrum
    ''' <summary>
    ''' Returns an order action, plus a cushion level through ByRef fOrderCushionLevel, from the
    ''' activation and current record indexes into oDP.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction
    ''' <summary>
    ''' Armed takes one price, lower and upper cushion levels and a side flag, and answers with a
    ''' Boolean.
    ''' </summary>
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
    ''' <summary>
    ''' oFulcrum is ByRef, so the caller's reference may point to a different object afterward.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)
    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    Sub ShowFulcrumList()
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    ''' <summary>
    ''' FulcrumState fills a TypeTradePlanState structure by reference instead of returning it.
    ''' </summary>
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Fulcrums returns a non-generic SortedList, so callers cast keys and values themselves.
    ''' </summary>
    Function Fulcrums() As SortedList
End Interface
