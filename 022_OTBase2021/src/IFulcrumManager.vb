Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes the COM identity. Keep the member order stable and add new members at the end.
''' </summary>
<GuidAttribute("8B2337FC-F370-481B-9847-3A2979B871E4")> _
    Public Interface IFulcrumManager
        Inherits System.IDisposable

        ''' <summary>
        ''' A symbol is identified by symbol, country, exchange and type together, the same four
        ''' keys FulcrumState and CloseEditSession take.
        ''' </summary>
        Function FulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean) As Boolean

        ' Method to add a Fulcrum to an Open Trade plan, on a given symbol, must supply a date to establish the 1st Pivot Date
        Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)

        Sub BringEditorToFront()

        ' Method to update a fulcrum created on a graph using the Drag and drop Lines approach
        Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
        ''' <summary>
        ''' A fulcrum is addressed here by its integer ID, the same key DeleteFulcrum and
        ''' FulcrumLoaded use.
        ''' </summary>
        Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean
        ''' <summary>
        ''' Every ByRef argument may be reassigned by the implementation, so callers must pass
        ''' variables and read them back afterwards.
        ''' </summary>
        Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean
        Function InitializeFulcrum() As IFulcrum

        ' Method to check to see if a Fulcrum has been armed and it's time to trade
        Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

        ' Methods to determine if the currently open position have an active fulcrum
        Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean


        Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean
        ''' <summary>
        ''' oFulcrum is ByRef, so the implementation can replace the caller's reference itself, not
        ''' only set its properties.
        ''' </summary>
        Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)


        ' Method to Delete an existing Fulcrum
        Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean

        ' Method to Clear all the Fulcrums
        Function ClearFulcrums() As Boolean

        ' Method to show a dialog listing all the Fulcrums 
        Sub ShowFulcrumList()

        ' Function to close FA editing session for a given symbol/country/exchange
        Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

        ''' <summary>
        ''' Unlike CloseEditSession, this takes no symbol key.
        ''' </summary>
        Sub CloseAnyEditSession()

        ' Function to retrieve current state for a symbol 
        ' Buy, short, both, none
        Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bActiveOnly As Boolean, ByRef tStateInfo As ITradePlan.TypeTradePlanState)

        ' Function to query if a Fulcrum is loaded or not
        Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean


        ' Function to draw a fulcrum on a Graph
        Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

        ' Function to return the list of Fulcrums
        Function Fulcrums() As Collections.SortedList


    End Interface
