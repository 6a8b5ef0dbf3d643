' Holds the analysis, backtest and forward-test dates and modes that IWorld.GetAnalyzeSettings
' fills through a ByRef argument. Date fields start as Date.MinValue and asStrategies as Nothing
' until set.
Imports System.Runtime.InteropServices

<Guid("BDA8E9B8-B222-4CAB-A764-C5D2AAA35258")>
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
    ''' tCommissions is a nested structure, copied by value along with the rest.
    ''' </summary>
    Public tCommissions As TypeTradeCommissions
    <MarshalAs(UnmanagedType.Bool)> Public bOptimized As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bFullRun As Boolean
    Public dSymBTStartDate As Date
    Public dSymBTEndDate As Date
    <MarshalAs(UnmanagedType.Bool)> Public bOptimizeAsNeeded As Boolean
    Public nAnalyzedStrategies As enuAnalyzedStrategies
    ''' <summary>
    ''' asStrategies is an array reference shared by any copy of the structure.
    ''' </summary>
    Public asStrategies() As String
    <MarshalAs(UnmanagedType.Bool)> Public bDynamicBacktest As Boolean
    Public nDynamicConfirmId As Integer
    <MarshalAs(UnmanagedType.Bool)> Public bForceFullOptimization As Boolean
    <MarshalAs(UnmanagedType.Bool)> Public bDSSEnabled As Boolean
End Structure
