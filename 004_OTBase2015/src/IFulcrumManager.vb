' Declares the fulcrum manager and a notification contract that receives an IFulcrum. The manager
' addresses fulcrums in two ways: by integer FulcrumID in EditFulcrum, DeleteFulcrum and
' FulcrumLoaded, and by the four-part key of symbol, country, exchange and symbol type in
' ActiveFulcrumExists, CloseEditSession and FulcrumState. The analysis and level methods take an
' IFulcrum together with a CNSDPBase and record numbers or a date. The manager inherits
' IDisposable.
Imports System.Collections.Generic
Imports System.Collections
Imports System.Runtime.InteropServices

Imports COPPlugins
Imports OpenTick

<Guid("F193F0A7-720A-4CA5-B208-3CB95CB82CFD")> _
Public Interface IFulcrumManager
    Inherits IDisposable


    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)

    Sub BringEditorToFront()

    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean

    ''' <summary>
    ''' Four outputs are ByRef, including the IFulcrum and the template, so the callee can hand back
    ''' different objects. delAddParam passes in a CStrategyBlockBase delegate.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum
    ''' <summary>
    ''' The order action is the return value, and the cushion level comes back through
    ''' fOrderCushionLevel.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean

    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean

    ''' <summary>
    ''' oFulcrum is ByRef, so the implementation may replace the caller's reference, not only change
    ''' the object it points to.
    ''' </summary>
    Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean
    Function ClearFulcrums() As Boolean
    Sub ShowFulcrumList()
    Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub CloseAnyEditSession()
    Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)
    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean
    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean
    ''' <summary>
    ''' Returns the non-generic SortedList, so keys and values arrive as Object and need casting.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface

<Guid("08F0D774-7955-4286-A8C3-6AE7E86D50FC")> _
Public Interface IFulcrumNotify

    ReadOnly Property Name() As String
    Sub FulcrumFired(ByVal oFulcrum As IFulcrum)

End Interface
