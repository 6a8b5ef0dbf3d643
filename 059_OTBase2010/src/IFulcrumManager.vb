Imports System.Runtime.InteropServices
Imports System.Collections

''' <summary>
''' The Guid is fixed for COM. This interface inherits IDisposable, so the owner ends its lifetime
''' with Dispose.
''' </summary>
<Guid("D642D661-1FE6-4E60-A279-2B963BBA46A7")> _
Public Interface IFulcrumManager
    Inherits IDisposable

	''' <summary>
	''' Symbol, country, exchange and symbol type together name one instrument, as they do in the
	''' other lookups here.
	''' </summary>
	Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)

    Sub BringEditorToFront()

    'Update the DP with the Fulcrum L/H
    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    'Edit Fulcrum parameters
    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean

    'If a strategy block wishes to edit the fulcrum, make sure that the fulcrum being edited is the one passed in and that it is not detached.
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, _
                                             ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
                                             ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum

    ''' <summary>
    ''' The order action is the return value. fOrderCushionLevel is ByRef, so the cushion level also
    ''' comes back through it and needs a variable, not an expression.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, _
                                        ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    ''' <summary>
    ''' The cushion levels are passed separately from oFulcrum, so the caller decides which band
    ''' fPrice is tested against. bLong selects the side.
    ''' </summary>
    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, _
                          ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean

    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean

    ''' <summary>
    ''' oFulcrum is ByRef, so the implementation may replace the caller's reference as well as
    ''' change its levels.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, _
                                           ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean

    Function ClearFulcrums() As Boolean

    'Show question form only when new Fulcrum created before removing it from collection
    Sub ShowFulcrumList()

    ''' <summary>
    ''' Limited to the instrument named by the four keys; CloseAnyEditSession has no filter.
    ''' </summary>
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Sub CloseAnyEditSession()

    'returns if active Fulcrum is Armed/Triggered, or blank if not or no velcro Fulcrum found
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)

    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean

    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' A SortedList returns its entries ordered by key.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface
