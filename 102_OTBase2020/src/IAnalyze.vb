' Holds per-symbol analysis results: setup text and a dirty flag for each strategy, periodicity
' and compression, and dynamic trend text with its own dirty flag for each periodicity and
' compression. It also provides signal and pattern details, calls that fetch or release the data
' object, and two ways to run the analysis.
Option Explicit On

<System.Runtime.InteropServices.Guid("E4D6F2F7-3B1C-4A51-ABEC-D7ABF650D75E")> Public Interface IAnalyze

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean


    ''' <summary>
    ''' Default property, so oAnalyze(sStrategy, nPeriodicity, nCompression) reads the setup text
    ''' for that combination.
    ''' </summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ''' <summary>
    ''' All results come back through ByRef parameters. dHistoricalDate is passed alongside
    ''' bHistorical, and the strategy name itself is one of the outputs.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As Date, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As Global.OTBase2020.TypePatternInfo)
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    ReadOnly Property SignalsPC(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals

    ''Just to force data object retrieval
    Sub GetDataObject()
    Function ReleaseDataObject() As Boolean
    ''' <summary>
    ''' The force, optimize, training-pass and group-statistics choices are passed on each call,
    ''' while RunAnalysisAsNeeded takes only a periodicity and compression.
    ''' </summary>
    Sub RunAnalysis(ByVal bForce As Boolean, ByVal bForceOptimize As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bCalcGroupStats As Boolean)
    Sub RunAnalysisAsNeeded(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
