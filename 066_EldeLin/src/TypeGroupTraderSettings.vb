' Group trader settings that IWorld loads and saves, selected by an ETF flag. They hold sort and
' calculation fields, chart counts, loop-back, a voting method with its percentage, plotting
' switches, and period lengths for correlation, beta and relative strength.
Imports System.Runtime.InteropServices

<Guid("31AFF48A-522E-4AB0-BAAE-48A486A14647")> _
Public Structure TypeGroupTraderSettings
    <MarshalAs(UnmanagedType.BStr)> Public sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Public sCalcField As String
    Public nChartsPlotted As Integer
    Public nTopCharts As Integer
    Public nLoopBack As Integer
    Public nVotingMethod As enuGroupVotingMethod 'enuNumber getting the maximum votes or enuNumberPercentage
    ''' <summary>
    ''' Goes with the percentage voting method named in the comment on nVotingMethod.
    ''' </summary>
    Public fPercentage As Single
    <MarshalAs(UnmanagedType.Bool)> Public bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bRunStrategiesOnGroupSymbols As Boolean
    ''' <summary>
    ''' The period counts are marshaled explicitly as 4-byte integers, matching the Integer field
    ''' type.
    ''' </summary>
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Public nRelativeStrengthPeriods As Integer

End Structure
