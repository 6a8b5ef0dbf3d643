' Offers two command entry points. One is a general command identified by enuCommandId with an
' untyped payload. The other is a symbol command that takes a list, group and symbol key, a
' timeframe, and a long row of flags selecting which work to perform.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("9180D2A8-F74E-401B-8FF2-87FB3D896A69")>
Public Interface ICommandProcessor

    ''' <summary>
    ''' oData is typed Object, so the handler for each command must cast it to whatever that command
    ''' carries.
    ''' </summary>
    Sub ProcessGeneralCommand(ByVal nCommand As enuCommandId, ByVal oData As Object)

    ''' <summary>
    ''' Every flag after nCompression is passed by position, and all of them are Boolean. Two
    ''' swapped arguments therefore still compile, and named arguments at call sites make the
    ''' mapping visible.
    ''' </summary>
    Sub PerformSymbolCommand(ByVal sList As String, ByVal sGroup As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String,
                             ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bCopyFields As Boolean,
                             ByVal bDataOnDemandOnly As Boolean, ByVal bDataDownload As Boolean, ByVal bAnalyze As Boolean, ByVal bRTAnalyzeAsNeeded As Boolean,
                             ByVal bRunStrategies As Boolean, ByVal bRunPatterns As Boolean, ByVal bForceBT As Boolean, ByVal bCalcGroupStats As Boolean, ByVal bCacheData As Boolean,
                             ByVal bCalcIndicatorColumns As Boolean, ByVal bCalcSystemColumns As Boolean, ByVal bCalcEasyColumns As Boolean, ByVal dDownloadOptionChain As Boolean,
                             ByVal bDownloadModeledData As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass)

End Interface
