' COM-visible entry point for commands. ProcessGeneralCommand takes a command ID with untyped
' data, and PerformSymbolCommand runs work for one symbol, identified by list, group, symbol key
' and bar periodicity.
Imports System.Runtime.InteropServices
<Guid("234E778B-A5CC-45D9-929F-BFBA9E8DFEB7")> _
Public Interface ICommandProcessor

#Region " Properties and Methods "

    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
    ''' <summary>
    ''' The trailing parameters are a long run of positional ByVal Booleans ending in a
    ''' training-pass enum. Swapping two of the flags still compiles, so named arguments make calls
    ''' easier to check.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short,
                             ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean,
                             ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcSystemColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)

#End Region

End Interface
