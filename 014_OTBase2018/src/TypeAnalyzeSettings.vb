' Bundles the analysis settings that IWorld.GetAnalyzeSettings fills. These are market and
' statistics dates, backtest and forward-test windows, the update timeframe, commissions, strategy
' selection and dynamic-scan options. Many flags carry MarshalAs Bool, so they cross interop as
' 4-byte Win32 BOOL values.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("FECD185B-987A-422E-92C8-59880FF2D96D")> _
Public Structure TypeAnalyzeSettings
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
    ''' This is a nested structure, so assigning a TypeAnalyzeSettings copies these commission
    ''' values along with it.
    ''' </summary>
    Public tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeFormingBars As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzePriorBarCompletion As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' Arrays are references, so copying this structure shares asStrategies rather than duplicating
    ''' its elements.
    ''' </summary>
    Public asStrategies() As String
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Public nDynamicConfirmId As Integer
    <MarshalAs(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDSSEnabled As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicScans As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public sDynamicScansList As String
    ''' <summary>
    ''' Typed as Object, so calls on it are late-bound and its real type is known only at run time.
    ''' </summary>
    Public colDynamicScansSymbols As Object
    Public nSecondsPriorBarCompletion As Integer
    Public nFormingBarsEODFrequency As Integer
    Public nFormingBarsIntradayFrequency As Integer
End Structure
