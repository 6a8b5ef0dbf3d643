' Describes the command entry point: a general command chosen by enuCommandId with an untyped
' payload, and a symbol command that targets a list, group or symbol at one timeframe with Boolean
' switches for download, analysis, strategy, pattern, caching and column steps.
Option Explicit On

Imports System.Runtime.InteropServices

<Runtime.InteropServices.Guid("E2292B52-6884-4970-9BAD-1B03F021F429")>
Public Interface ICommandProcessor
  ''' <summary>
  ''' oData is Object, so its real type is not fixed by the signature and caller and implementation
  ''' must agree on it for each command.
  ''' </summary>
  Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
  ''' <summary>
  ''' Fourteen of its 23 parameters are positional Booleans, dDownloadOptionChain among them, so
  ''' named arguments keep calls readable.
  ''' </summary>
  Sub PerformSymbolCommand(ByVal sList As String,
                           ByVal sGroup As String,
                           ByVal sSymbol As String,
                           ByVal sCountry As String,
                           ByVal sExchange As String,
                           ByVal nSymbolType As enuSymbolType,
                           ByVal nPeriodicity As enuPeriodicity,
                           ByVal nCompression As Int16,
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
                           ByVal nTrainingPass As enuNeuralNetworkPass)
End Interface
