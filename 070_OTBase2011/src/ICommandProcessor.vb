' Declares two entry points: a general command named by enuCommandId with an untyped data object,
' and a per-symbol command whose Boolean flags select the work for one symbol in a list and group
' at a given timeframe.
Option Strict Off
Option Explicit On 

<System.Runtime.InteropServices.Guid("F9B89746-1930-47A3-A800-E59C5427F769")> _
Public Interface ICommandProcessor

#Region " ICommandProcessor Methods "

    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, _
     ByVal oData As Object)

    ''' <summary>
    ''' The Boolean flags sit side by side, so passing them by name, such as bAnalyze:=True, keeps
    ''' each value tied to its flag if their order shifts.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, _
     ByVal sGroup As String, _
     ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByVal bCopyFields As Boolean, _
     ByVal bDataOnDemandOnly As Boolean, _
     ByVal bDataDownload As Boolean, _
     ByVal bAnalyze As Boolean, _
     ByVal bRTAnalyzeAsNeeded As Boolean, _
     ByVal bRunStrategies As Boolean, _
     ByVal bRunPatterns As Boolean, _
     ByVal bForceBT As Boolean, _
     ByVal bCalcGroupStats As Boolean, _
     ByVal bCacheData As Boolean, _
     ByVal bCalcIndicatorColumns As Boolean, _
     ByVal bCalcEasyColumns As Boolean, _
     ByVal dDownloadOptionChain As Boolean, _
     ByVal bDownloadModeledData As Boolean, _
     ByVal nTrainingPass As enuNeuralNetworkPass)

#End Region ' ICommandProcessor Methods

End Interface
