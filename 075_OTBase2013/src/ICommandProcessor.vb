Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

'-------------------------------------------------------------------------------
' ICommandProcessor
'-------------------------------------------------------------------------------
' This interface will be implemented by *all* interface implementations
' that accept commands from soft-buttons and icon/menus.  Soft-buttons 
' can be defined on forms in OTDialog.
'
' The commands are defined in CCommandConstants.vb:
'   ePerformCheck
'   ePerformDownload
'   ePerformEasyColumns
'   ePerformIndicatorColumns
'   ePerformStrategies
'   ePerformPatterns
'   etc...
'
'-------------------------------------------------------------------------------
<Guid("9B2CF22B-C2DD-4BBF-B574-D7873C72250D")> Public Interface ICommandProcessor

    '-------------------------------------------------------------------------------
    ' Support core command set
    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)
    ''' <summary>
    ''' There are fourteen Boolean flags in a row here. A flag passed in the wrong position still
    ''' compiles, so named arguments keep callers from shifting one by mistake. dDownloadOptionChain
    ''' is a Boolean despite its prefix.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean, ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean, ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean, ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean, ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)

End Interface
