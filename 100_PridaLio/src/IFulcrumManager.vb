' Manages fulcrums, which are symbol-bound objects with price levels, cushions and a state.
' Callers add, edit, update, analyze and delete fulcrums, and the manager works out their levels
' from a data provider and a record. It also drives the editor and list UI. It inherits
' IDisposable, so whoever holds an implementation must dispose it.
Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes this interface's COM identity; changing it breaks any COM client built against
''' the old value.
''' </summary>
<GuidAttribute("85CBF8A6-B6D3-4F6D-BEF4-0DD51BF71D86")> _
Public Interface IFulcrumManager
    Inherits IDisposable

    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)
    Sub BringEditorToFront()
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
    ''' <summary>
    ''' The fulcrum, template, entry type and both position strings are ByRef, so the caller's
    ''' variables can be replaced. The delegate parameter is a
    ''' CStrategyBlockBase.DelegateAddStrategyFinderParameter callback handed in by the caller.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, _
                                 ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, _
                                 ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
                                 ByVal bBlockReadOnly As Boolean) As Boolean
    Function InitializeFulcrum() As IFulcrum
    '    nVoidRec is the record at which the order was placed.
    '    nStartRec is the record to start processing from 
    '    nCurrentRec is the record to stop processing at.
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, _
                            ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction
    ''' <summary>
    ''' The cushion levels are passed in explicitly rather than read from the fulcrum's own cushion
    ''' properties, and bLong selects the direction tested against fPrice.
    ''' </summary>
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean
    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
    ''' <summary>
    ''' Unlike CalculateFulcrumLevels, which takes a date and returns a Boolean, this writes into
    ''' the ByRef fulcrum from one record and the long and short position values.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)
    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    'Added for Fulcrum List box
    Sub ShowFulcrumList()
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Returns a non-generic SortedList, so entries come back as Object and need casting, and are
    ''' ordered by key.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface
