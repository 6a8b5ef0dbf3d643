' Contract for two command entry points: a general command with an untyped Object payload, and a
' symbol command driven by a long set of Boolean switches.
Imports System.Runtime.InteropServices

<Guid("C041DFC1-DF9D-4A76-9D9C-1317FC9B54FE")> _
Public Interface ICommandProcessor
    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)

    ''' <summary>
    ''' Each step is chosen by a positional Boolean argument, so swapping two adjacent Boolean
    ''' arguments still compiles but selects different steps.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcSystemColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)
End Interface
