Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity. GetColor takes a COTDPBase, not the CNSDPBase used by
''' IDynamicTrend.GetColors, and returns its two results ByRef.
''' </summary>
<Guid("E59D2535-403A-474E-AD4C-2A80F22D93CD")>
Public Interface IEasySetupColumn


#Region "Properties"

    ''' <summary>
    ''' Ordinal is settable, so it is separate from the column's position in its setup's Columns
    ''' list.
    ''' </summary>
    Property Ordinal() As Integer

    ''' <summary>
    ''' Integer timeframe, as in IDynamicTrend.Timeframe.
    ''' </summary>
    Property Timeframe() As Integer

#End Region

#Region "Methods"

    ''' <summary>
    ''' Generates a color number based on the same prerules used by Views module (Comparative and SI, plugins, rules, etc)
    ''' </summary>
    ''' <param name="oDP">Contains the data to analyze</param>
    ''' <param name="nRec">The bar number to analyze</param>
    ''' <param name="nRuleTriggered">The priority number of the rule triggered being zero the shaded squared</param>
    ''' <param name="nColorIndex">The index assigned to a color number</param>
    ''' <returns>False if the current bar isn't confirmed</returns>
    ''' <remarks></remarks>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

#End Region


End Interface
