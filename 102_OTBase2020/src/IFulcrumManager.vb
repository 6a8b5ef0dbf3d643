Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


''' <summary>
''' The Guid fixes the COM identity. The interface inherits IDisposable, so holders call Dispose.
''' </summary>
<Guid("AA0B4491-ECE3-4C6D-938B-9E6B2A968993")>
Public Interface IFulcrumManager
    Inherits IDisposable

#Region "Methods"

    ''' <summary>
    ''' With bActiveOnly False, fulcrums in any state count.
    ''' </summary>
    Function FulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean) As Boolean

    ''' <summary>
    ''' Creates Fulcrum line at the current mouse position of an OTGraph object
    ''' </summary>
    ''' <param name="oGraph"></param>
    ''' <param name="oSymbol"></param>
    ''' <param name="oDP"></param>
    ''' <remarks></remarks>
    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As System.DateTime, ByVal sProfile As String)

    Sub BringEditorToFront()

    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' Loads the fulcrum for edition
    ''' </summary>
    ''' <param name="nFulcrumID"></param>
    ''' <param name="oSymbol"></param>
    ''' <param name="oDP"></param>
    ''' <param name="sProfile"></param>
    ''' <remarks></remarks>
    Function EditFulcrum(ByVal nFulcrumID As Integer, oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean

    ''' <summary>
    ''' Fulcrum, template, entry type and both position strings are ByRef, so the callee may replace
    ''' any of them. Positions are strings here but Single in EstablishFulcrumLevels.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType,
                                         ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum

    ''' <summary>
    ''' Returns the order action and the cushion level the order should be moved to
    ''' </summary>
    ''' <param name="oFulcrum"></param>
    ''' <param name="oDP"></param>
    ''' <param name="nActivatedRec"></param>
    ''' <param name="nCurrentRec"></param>
    ''' <param name="bStrategyBlock"></param>
    ''' <param name="fOrderCushionLevel"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    ''' <summary>
    ''' Takes the price and cushion levels as arguments instead of reading them from oFulcrum.
    ''' </summary>
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean

    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As DateTime, ByVal nActivatedRec As Integer) As Boolean

    ''' <summary>
    ''' oFulcrum is ByRef, so the caller's reference may be replaced, not only modified.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    'True -> successful delete. False -> Not found
    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean

    Function ClearFulcrums() As Boolean

    Sub ShowFulcrumList()

    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()

    ''' <summary>
    ''' Returns nothing directly. The state comes back through the ByRef structure.
    ''' </summary>
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean

    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' Non-generic SortedList, so keys and values are Object and need casting under Option Strict.
    ''' </summary>
    Function Fulcrums() As SortedList

#End Region

End Interface
