' Receives commands. ProcessGeneralCommand takes a command ID with an untyped payload.
' PerformSymbolCommand runs work for one symbol identified by list, group, symbol, country,
' exchange, type, periodicity and compression. Each of its flags switches one stage on or off,
' such as download, analysis, strategy and pattern runs, group statistics, caching and column
' calculations.
Imports System.Runtime.InteropServices

<Guid("5A1A5E2F-9B03-4310-A852-0B54FD95D16F")>
Public Interface ICommandProcessor
    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
    ''' <summary>
    ''' The many positional flags share a type, so a swapped argument still compiles; named
    ''' arguments at call sites make the order explicit.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcSystemColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)

End Interface
