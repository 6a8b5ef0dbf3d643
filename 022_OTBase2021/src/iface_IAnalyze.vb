' Declares three analysis contracts. IAnalyze is the per-symbol view: dirty flags and stored setup
' and trend strings per strategy and timeframe, signal and pattern lookups, and analysis runs.
' IAnalyzeManager adds and removes INSAnalyzeNotify listeners and is disposable. IAnalyzeServer
' runs analysis for everything, either directly or queued by command.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<GuidAttribute("9CB288EE-B8EA-4461-BACC-B8AE1136C3AD")> _
Public Interface IAnalyze

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean

    ''' <summary>
    ''' DirtySetup and DirtyDynamicTrend are parameterized properties, read and written with the
    ''' same strategy and timeframe arguments.
    ''' </summary>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ''' <summary>
    ''' As the default property, SetupData can be read as oAnalyze(sStrategy, nPeriodicity,
    ''' nCompression).
    ''' </summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    ''' <summary>
    ''' Every parameter after dHistoricalDate is a ByRef output: the current and previous-bar
    ''' signals, nCurrentAdv and nPreviousAdv, their unmasked and enum forms, the bars in trade and
    ''' the strategy name.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As Date, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, _
       ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, _
        ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, _
        ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)

    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)

    ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    Sub GetDataObject()
    Function ReleaseDataObject() As Boolean
    Sub RunAnalysis(ByVal bForce As Boolean, ByVal bForceOptimize As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, bCalcGroupStats As Boolean)
    Sub RunAnalysisAsNeeded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface

<GuidAttribute("97756D4C-D212-4E4E-B698-2D585B4F6C2B")> _
Public Interface IAnalyzeManager
    Inherits IDisposable
    Sub Notify(ByVal oNotify As INSAnalyzeNotify)
    Sub UnNotify(ByVal oNotify As INSAnalyzeNotify)
End Interface

<GuidAttribute("46A7D337-894F-403A-9F82-6C071ECF52B7")> _
Public Interface IAnalyzeServer
    Sub RunAllAnalysis()
    Sub RunAllAnalysisQueued(ByVal nAnalysisCommand As enuSymbolCommand)
End Interface
