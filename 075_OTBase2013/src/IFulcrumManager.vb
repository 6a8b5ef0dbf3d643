' Declares the manager that owns the fulcrums: it creates, edits, deletes and lists them, analyzes
' them against a CNSDPBase series, and reports their state for a symbol. A symbol is identified by
' symbol, country, exchange and symbol type, the same four keys that CloseEditSession and
' FulcrumState take. The interface inherits IDisposable, so holders must call Dispose when they
' are done with it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Collections.Generic

<Guid("8B788820-4F4C-4190-B492-6FDE15C7403E")> _
Public Interface IFulcrumManager
    Inherits System.IDisposable

    ' Methods
    Function ActiveFulcrumExists(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Sub AddFulcrum(ByVal oGraph As IOTGraph, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal dCreationDate As Date, ByVal sProfile As String)

    Sub BringEditorToFront()

    Function UpdateFulcrum(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    Function EditFulcrum(ByVal nFulcrumID As Integer, ByVal oSymbol As INSSymbol, ByVal oDP As CNSDPBase, ByVal sProfile As String) As Boolean

    ''' <summary>
    ''' Every argument except the last four is ByRef, so the editor can replace the fulcrum, the
    ''' template, the entry type and both position strings seen by the caller. The delegate lets the
    ''' editor register parameters through CStrategyBlockBase.
    ''' </summary>
    Function EditStrategyFulcrum(ByRef oFulcrum As IFulcrum, ByRef oTemplate As ITradePlanTemplate, ByRef nEntryType As ITradePlan.enuEntryType, ByRef sPositionLong As String, ByRef sPositionShort As String, ByVal sPath As String, ByVal sUniqueID As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal bBlockReadOnly As Boolean) As Boolean

    Function InitializeFulcrum() As IFulcrum

    ''' <summary>
    ''' The action to take comes back as the return value. A cushion level comes back separately
    ''' through the ByRef fOrderCushionLevel.
    ''' </summary>
    Function AnalyzeFulcrum(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal nActivatedRec As Integer, ByVal nCurrentRec As Integer, ByVal bStrategyBlock As Boolean, ByRef fOrderCushionLevel As Single) As IOrder.enuOrderAction

    Function Armed(ByVal oFulcrum As IFulcrum, ByVal fPrice As Single, ByVal fFulcrumLowerCushionLevel As Single, ByVal fFulcrumUpperCushionLevel As Single, ByVal bLong As Boolean) As Boolean

    Function CalculateFulcrumLevels(ByVal oFulcrum As IFulcrum, ByVal oDP As CNSDPBase, ByVal dCalcDate As Date, ByVal nActivatedRec As Integer) As Boolean

    Overloads Sub EstablishFulcrumLevels(ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal fPositionLong As Single, ByVal fPositionShort As Single, ByRef oFulcrum As IFulcrum)

    Function DeleteFulcrum(ByVal nFulcrumID As Integer) As Boolean

    Function ClearFulcrums() As Boolean

    Overloads Sub ShowFulcrumList()

    Overloads Sub CloseEditSession(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Overloads Sub CloseAnyEditSession()

    ''' <summary>
    ''' The result is written into the caller's ITradePlan.TypeTradePlanState through the ByRef
    ''' parameter, not returned.
    ''' </summary>
    Overloads Sub FulcrumState(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tStateInfo As ITradePlan.TypeTradePlanState)

    Function FulcrumLoaded(ByVal nFulcrumID As Integer) As Boolean

    Function UpdateGraph(ByVal oDP As CNSDPBase, ByVal oGraph As IOTGraph) As Boolean

    ''' <summary>
    ''' Returns the non-generic SortedList, so callers must cast the items they read from it.
    ''' </summary>
    Function Fulcrums() As SortedList

End Interface
