' Holds group-trading settings: sort and calculation fields, chart counts, voting method and
' percentage, plotting switches, and period counts for correlation, beta and relative strength.
' Strings marshal as BSTR, flags as a 4-byte BOOL and the period counts as 32-bit integers.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("92C66D18-2F21-40CD-B12A-159068F28D90")> Public Structure TypeGroupTraderSettings
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    ''' <summary>
    ''' Dim inside a Structure declares a Public field, so nLoopBack is as visible as its
    ''' neighbours.
    ''' </summary>
    Dim nLoopBack As Integer
    Public nVotingMethod As OTBase2017.enuGroupVotingMethod
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer
End Structure
