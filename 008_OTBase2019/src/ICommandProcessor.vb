' Dispatches general commands by ID with untyped data. It also runs a symbol command whose scope
' comes from the list, group and symbol arguments and whose steps are chosen by Boolean flags.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("F95AF1A4-1554-49CC-9C41-505D68B8D016")> _
Public Interface ICommandProcessor

    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
    ''' <summary>
    ''' The Boolean flags select which steps are requested: downloading, analysis, strategies,
    ''' patterns, caching, option-chain and modeled data, and column calculations.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcSystemColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)

End Interface
