' Groups the settings returned by reference from IWorld.GetAnalyzeSettings. These cover market and
' statistics dates, backtest and forward-test windows (floating or fixed), the update timeframe,
' commissions, forming-bar options, signal status, strategy selection and dynamic scan inputs.
Imports System.Runtime.InteropServices

<Guid("655263FB-1CC4-4B51-83BF-6C04897731C2")> _
Public Structure TypeAnalyzeSettings
    Public bFixedMarketDate As Boolean
    Public dMarketDate As Date
    Public dStatsDate As Date
    Public bStatsAtLastBar As Boolean

    '  Backtesting
    Public dLastOptimized As Date
    Public dBTEndDate As Date
    Public dBTRunDate As Date
    ''' <summary>
    ''' UnmanagedType.Bool marshals this field as a 4-byte BOOL, unlike the VariantBool fields used
    ''' by some other structures of this library.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Public bFloatingBacktest As Boolean
    Public dBTFixedStartDate As Date
    Public dBTFixedEndDate As Date
    Public nLenBT As Integer

    ' ForwardTesting
    Public nLenFT As Integer
    Public bFloatingForwadTest As Boolean
    Public dFTFixedStartDate As Date
    Public dFTFixedEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date

    Public nUpdatePeriodicity As enuPeriodicity
    Public nUpdateCompression As Short

    ' NN stuff
    Public nPass As enuNeuralNetworkPass

    ' Trade commissions
    Public tCommissions As TypeTradeCommissions

    ' Signal side
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzeFormingBars As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bAnalyzePriorBarCompletion As Boolean

    ' signal status
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean

    ' signals backtesting info
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date

    ' strategy templates
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' Like every array field of a Structure, asStrategies starts as Nothing until it is assigned.
    ''' </summary>
    Public asStrategies() As String

    <MarshalAs(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Public nDynamicConfirmId As Integer

    <MarshalAs(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean

    <MarshalAs(UnmanagedType.Bool)> Public bDSSEnabled As Boolean

    <MarshalAs(UnmanagedType.Bool)> Public bDynamicScans As Boolean
    ''' <summary>
    ''' BStr marshals this string as a COM BSTR.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sDynamicScansList As String
    ''' <summary>
    ''' Declared As Object, so any access to its contents is late-bound.
    ''' </summary>
    Public colDynamicScansSymbols As Object

    Public nSecondsPriorBarCompletion As Integer

    Public nFormingBarsEODFrequency As Integer
    Public nFormingBarsIntradayFrequency As Integer

End Structure
