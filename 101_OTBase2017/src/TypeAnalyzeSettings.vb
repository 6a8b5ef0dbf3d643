' Bundles the inputs of one analysis run into a single value type: market and statistics dates,
' backtest and forward-test windows, update periodicity, commissions, neural-network pass,
' strategy selection and dynamic-scan options. Because it is a Structure, assignment copies each
' field. However, asStrategies and colDynamicScansSymbols are references, so copies share the same
' array and object.
Option Strict Off
Option Explicit On

''' <summary>
''' Sequential layout keeps fields in declaration order when marshaled, so adding, removing or
''' reordering fields changes the unmanaged layout that callers see.
''' </summary>
<Runtime.InteropServices.Guid("B4FD1BE9-6F3B-48D4-9196-A98F48FDB052"), _
Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure TypeAnalyzeSettings
    Dim bFixedMarketDate As Boolean
    Dim dMarketDate As Date
    Dim dStatsDate As Date
    Dim bStatsAtLastBar As Boolean
    Dim dLastOptimized As Date
    Dim dBTEndDate As Date
    Dim dBTRunDate As Date
    ''' <summary>
    ''' Marshaled explicitly as a 4-byte Win32 BOOL.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bFloatingBacktest As Boolean
    Dim dBTFixedStartDate As Date
    Dim dBTFixedEndDate As Date
    Dim nLenBT As Integer
    Dim nLenFT As Integer
    Dim bFloatingForwadTest As Boolean
    Dim dFTFixedStartDate As Date
    Dim dFTFixedEndDate As Date
    Dim dFTStartDate As Date
    Dim dFTEndDate As Date
    Dim nUpdatePeriodicity As enuPeriodicity
    Dim nUpdateCompression As Short
    Dim nPass As OTBase2017.enuNeuralNetworkPass
    ''' <summary>
    ''' A default tCommissions has calculation method 0, which is the net method, with zero slippage
    ''' and zero commissions.
    ''' </summary>
    Dim tCommissions As OTBase2017.TypeTradeCommissions
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bAnalyzeFormingBars As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bAnalyzePriorBarCompletion As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bOptimized As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bFullRun As Boolean
    Dim dSymBTStartDate As Date
    Dim dSymBTEndDate As Date
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bOptimizeAsNeeded As Boolean
    ''' <summary>
    ''' Defaults to 0, which is enuNone.
    ''' </summary>
    Dim nAnalyzedStrategies As OTBase2017.enuAnalyzedStrategies
    ''' <summary>
    ''' Stays Nothing until assigned, because an array field in a structure has no default size.
    ''' </summary>
    Dim asStrategies() As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bDynamicBacktest As Boolean
    Dim nDynamicConfirmId As Integer
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bForceFullOptimization As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bDSSEnabled As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Bool)> Dim bDynamicScans As Boolean
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Dim sDynamicScansList As String
    Dim colDynamicScansSymbols As Object
End Structure
