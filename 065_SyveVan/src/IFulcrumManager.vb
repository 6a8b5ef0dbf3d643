' Declares the manager that owns a set of fulcrums, reached either by integer ID or by symbol,
' country, exchange and symbol type. Some calls pair a fulcrum with a CNSDPBase data series and
' record indices to compute levels, test arming and pick an order action. Other members open, edit
' and close editor sessions and refresh graphs. Because it inherits IDisposable, holders are
' expected to dispose it.
Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Secret interface between OTBase and FulcrumEditor2
''' </summary>
<Guid("335AFD52-0667-4FAD-8C9A-74446F336BF1")> Public Interface IFulcrumManager
    Inherits IDisposable

#Region "Fulcrum Management"
    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As SyveVan.INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
    Sub BringEditorToFront()
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As SyveVan.IOTGraph) As Boolean
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As SyveVan.INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' Every fulcrum-related argument is ByRef, so the editor can hand a changed fulcrum, template,
    ''' entry type and long and short position strings back to the caller.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum

    ''' <summary>
    ''' Besides the returned order action, the order's cushion level comes back through the ByRef
    ''' fOrderCushionLevel. nActivatedRec and nCurrentRec index records in oDP.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction
    Function Armed(ByVal oFulcrum As SyveVan.IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
    Function CalculateFulcrumLevels(ByVal oFulcrum As SyveVan.IFulcrum, ByVal oDP As SyveVan.CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
    ''' <summary>
    ''' oFulcrum is ByRef, so the caller's reference itself may be replaced, not just its
    ''' properties.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As SyveVan.CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As SyveVan.IFulcrum)

    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    Sub ShowFulcrumList()
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
    Function UpdateGraph(ByVal oDP As SyveVan.CNSDPBase, ByVal oGraph As SyveVan.IOTGraph) As Boolean
    Function Fulcrums() As SortedList
#End Region

End Interface
