' Command entry point. ProcessGeneralCommand takes an enuCommandId with untyped data.
' PerformSymbolCommand takes a list, a group, one symbol key and a timeframe, plus a long run of
' Boolean flags naming steps such as download, analysis, strategies and patterns. Option Strict On
' applies here, unlike most neighbouring files.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("CCCAE220-7678-4312-BF14-13CD767C7EA1")> _
Public Interface ICommandProcessor
    Sub ProcessGeneralCommand(ByVal nCommand As OTBase2010.enuCommandId, ByVal oData As Object)
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As OTBase2010.enuSymbolType, ByVal nPeriodicity As OTBase2010.enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)
End Interface
