' Bundles the settings an analysis run reads. These are market and statistics dates, backtest and
' forward-test windows with fixed dates or lengths, update period, neural network pass,
' commissions, forming-bar options, optimization flags, strategy selection and dynamic scan
' inputs. IWorld.GetAnalyzeSettings fills it ByRef.
Option Strict Off

Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<Guid("66B9A6D5-92E0-47B4-8DC7-950A44543712")> _
Public Structure TypeAnalyzeSettings 'if new members are added to this structure check ChartsBase.AddTrade method 
    Public bFixedMarketDate As Boolean
    Public dMarketDate As Date
    Public dStatsDate As Date
    Public bStatsAtLastBar As Boolean
    Public dLastOptimized As Date
    Public dBTEndDate As Date
    Public dBTRunDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
    Public dBTFixedStartDate As Date
    Public dBTFixedEndDate As Date
    Public nLenBT As Integer
    Public nLenFT As Integer
    Public bFloatingForwadTest As Boolean
    Public dFTFixedStartDate As Date
    Public dFTFixedEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date
    Public nUpdatePeriodicity As enuPeriodicity
    Public nUpdateCompression As Short
    Public nPass As enuNeuralNetworkPass
    ''' <summary>
    ''' A nested value type, so copying these settings also copies the commission values.
    ''' </summary>
    Public tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeFormingBars As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzePriorBarCompletion As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean 'used just as helper and not saved
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' Arrays are reference types, so a copy of this structure shares the same strategy name array
    ''' instead of duplicating it.
    ''' </summary>
    Public asStrategies() As String
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Public nDynamicConfirmId As Integer
    <MarshalAs(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDSSEnabled As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicScans As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public sDynamicScansList As String
    ''' <summary>
    ''' These collections and the parent window are typed as Object. Option Strict Off at the top
    ''' lets code call members on them late-bound, without casts.
    ''' </summary>
    Public colDynamicScansSymbols As Object
    Public colStaticScansSymbols As Object
    Public nSecondsPriorBarCompletion As Integer
    Public nFormingBarsEODFrequency As Integer
    Public nFormingBarsIntradayFrequency As Integer
    Public oParentWindow As Object
    Public GAMaxTotalIterations As Integer
End Structure
