' Manages fulcrums across symbols. It creates one from a chart, symbol and data source, then
' edits, deletes, clears and lists them. AnalyzeFulcrum yields an order action for a fulcrum,
' given its activation record and the current record, and returns a cushion level by reference.
' Armed, CalculateFulcrumLevels and EstablishFulcrumLevels are exposed as separate evaluation
' steps. Edit sessions are tracked per symbol key and can be closed singly or all at once. It
' inherits IDisposable, so owners must dispose it.
Imports System.Runtime.InteropServices

<Guid("0291A89A-5BCA-4DA7-9BD6-536574EA10A1")> _
Public Interface IFulcrumManager
    Inherits System.IDisposable

    ' Tools menu items
    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
    Sub BringEditorToFront()

    ' Analysis & Calculations
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ' Edit, delete, and create new Fulcrum objects
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' The fulcrum, template, entry type and both position strings are ByRef, so edits flow back to
    ''' the caller through them.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
    Function InitializeFulcrum() As IFulcrum
    ''' <summary>
    ''' nActivatedRec and nCurrentRec are record indices into oDP; fOrderCushionLevel is an output.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    ' Functions used to evaluate Fulcrums
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
    ''' <summary>
    ''' oFulcrum is ByRef, so the callee may replace the caller's reference, not just change its
    ''' levels.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    ' Remove and clear Fulcrums
    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    Sub ShowFulcrumList()

    ' Current State of Fulcrum Editing GUI
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean

    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ' Testing functions
    Function Fulcrums() As System.Collections.SortedList

End Interface
