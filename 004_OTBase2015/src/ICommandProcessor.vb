' Runs application commands: general commands selected by enuCommandId with untyped data, and
' symbol commands that target a list, group or single symbol at one periodicity and compression.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("B7FBEE73-2CBE-47B4-A5D5-BA218E8B8B81")> Public Interface ICommandProcessor
    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
    ''' <summary>
    ''' The Boolean flags name individual steps such as download, analysis, strategies, patterns,
    ''' forced backtest, caching and column calculation; dDownloadOptionChain is a Boolean despite
    ''' its d prefix, and nTrainingPass selects the neural network pass.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String,
                             ByVal sGroup As String,
                             ByVal sSymbol As String,
                             ByVal sCountry As String,
                             ByVal sExchange As String,
                             ByVal nSymbolType As enuSymbolType,
                             ByVal nPeriodicity As enuPeriodicity,
                             ByVal nCompression As Short,
                             ByVal bCopyFields As Boolean,
                             ByVal bDataOnDemandOnly As Boolean,
                             ByVal bDataDownload As Boolean,
                             ByVal bAnalyze As Boolean,
                             ByVal bRTAnalyzeAsNeeded As Boolean,
                             ByVal bRunStrategies As Boolean,
                             ByVal bRunPatterns As Boolean,
                             ByVal bForceBT As Boolean,
                             ByVal bCalcGroupStats As Boolean,
                             ByVal bCacheData As Boolean,
                             ByVal bCalcIndicatorColumns As Boolean,
                             ByVal bCalcEasyColumns As Boolean,
                             ByVal dDownloadOptionChain As Boolean,
                             ByVal bDownloadModeledData As Boolean,
                             ByVal nTrainingPass As enuNeuralNetworkPass
                             )
End Interface
