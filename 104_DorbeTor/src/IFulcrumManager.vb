' Creates, edits, analyses and deletes fulcrums. It also computes their levels from a data
' processor and keeps the chart graph in step with them. Fulcrums are addressed by FulcrumID or by
' a symbol key, and Fulcrums returns the whole set as a SortedList. The manager inherits
' IDisposable, so its owner calls Dispose when finished with it.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Collections

<Guid("A166B44E-0296-49BF-8F7D-CA19228CAB62")>
Public Interface IFulcrumManager
    Inherits IDisposable

    ''' <summary>
    ''' With bActiveOnly set, the existence check is narrowed to active fulcrums.
    ''' </summary>
    Function FulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean) As Boolean

    ''' <summary>
    ''' AddFulcrum takes a graph, symbol, data processor, creation date and profile name.
    ''' </summary>
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)

    Sub BringEditorToFront()

    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean

    ''' <summary>
    ''' The fulcrum, template, entry type and both position strings are ByRef, so this edit can hand
    ''' back changed or new values in any of them. delAddParam is a strategy-block delegate passed
    ''' through.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String,
                                 ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter,
                                 ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum

    ''' <summary>
    ''' AnalyzeFulcrum works between the record where the fulcrum was activated and the current
    ''' record. It returns an IOrder.enuOrderAction and writes the order cushion level through the
    ''' ByRef fOrderCushionLevel.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer,
                            ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    ' This function was moved from private (ModCodeGeneration) to public since we need it in Usage.vb from Graph.ocx
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single,
                   ByVal bLong As Boolean) As Boolean

    ''' <summary>
    ''' CalculateFulcrumLevels is keyed by a calculation date and the activation record, whereas
    ''' EstablishFulcrumLevels below is keyed by one record and long and short positions.
    ''' </summary>
    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean

    'CalculateFulcrumLevels calls EstablishFulcrumLevels indirectly; CalculateFulcrumLevels certain does more stuff
    ' than EstablishFulcrumLevels. Both global in code gen.
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single,
                               ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean

    Function ClearFulcrums() As Boolean

    'The methods below are needed only for OT UI implementation of the Fulcrum feature.
    Sub ShowFulcrumList()

    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub CloseAnyEditSession()

    ''' <summary>
    ''' The state is written into the ByRef ITradePlan.TypeTradePlanState structure rather than
    ''' returned.
    ''' </summary>
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean, ByRef tStateInfo As ITradePlan.TypeTradePlanState)

    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean

    ''' <summary>
    ''' UpdateGraph has the same signature as UpdateFulcrum.
    ''' </summary>
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' The result is a non-generic SortedList, so its keys and values come back as Object and
    ''' callers must cast them.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface
