' Holds group trading and correlation options as one value type. Its field attributes fix how each
' member crosses interop.
Imports System.Runtime.InteropServices

<Guid("72A41DBA-8B3E-47D7-897A-A25EA8D44716")>
Public Structure TypeGroupTraderSettings
    ' group trading options
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    ''' <summary>
    ''' These fields carry no MarshalAs attribute and so use the default marshaling for their types.
    ''' </summary>
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod
    Public fPercentage As Single
    ''' <summary>
    ''' Bool marshals as a 4-byte Win32 BOOL, not VARIANT_BOOL.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean

    ' correlation settings
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer

End Structure
