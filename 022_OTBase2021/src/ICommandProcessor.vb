' Contract for running commands. ProcessGeneralCommand takes a command ID with untyped data, and
' PerformSymbolCommand runs one symbol through the steps its Boolean switches turn on.
Imports System.Runtime.InteropServices
<GuidAttribute("E03E11B2-67EA-498B-9146-4FFF81E934EA")> _
Public Interface ICommandProcessor

    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
    ''' <summary>
    ''' The switches are all positional Booleans, so a caller passing them in order must keep each
    ''' one in its slot. dDownloadOptionChain is a Boolean despite its prefix.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
        ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, _
        ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcSystemColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)

End Interface
