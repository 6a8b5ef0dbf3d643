' Holds the group-trader options that IWorld loads and saves ByRef, keyed by its bETF flag. They
' include sort and calculation fields, chart counts, voting method and weighting, plotting
' switches, and correlation, beta and relative-strength periods.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("623D9FD3-5489-4F8F-B4F4-45FDD88DAB81")> _
Public Structure TypeGroupTraderSettings
    ''' <summary>
    ''' BStr marshals these field names as COM BSTR strings.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    ''' <summary>
    ''' I4 fixes these period counts as 32-bit signed integers on the unmanaged side.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer

    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer
End Structure
