Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' An analysis unit is identified by the four symbol attributes below. SetupData and DirtySetup are
''' also keyed by strategy name and timeframe, so one strategy has a separate entry for each
''' periodicity and compression. GetSignalInfo returns everything through ByRef arguments whose
''' order COM clients rely on. Its bDSS flag includes or leaves out intraday signals. CurrentSignal
''' uses the sign rule: 0 means none, positive means buy, negative means sell. Values of magnitude 2
''' are not produced for proprietary systems.
''' </summary>
<Guid("2149B5A3-3ED6-4B49-B709-A17E04D0FDC6")> Public Interface IAnalyze

    'Symbol attributes defining this analysis unit
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property BacktestOutOfDate() As Boolean

    '''<summary>
    ''' Provides the setup of a strategy.
    '''</summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String

    '''<summary>
    ''' Checks if a strategy is outdated, meaning not yet analyzed.
    '''</summary>
    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean

    '-----------------------------------------------------------------------------
    'Purp: Provides the following information on the current signal state of this
    ' Analyze object for the given periodicity and compression (source bar period)
    'Inputs: nPeriodicity - periodicity (None, Intraday, Daily, Weekly, Monthly)
    '        nCompression - compression within the periodicity (0, 1, 5, 15, 30, 60, 90, 120, ...)
    '        bDSS - whether or not intraday signals should be included here
    'Ouputs: lSignalCurrent - current bar signal
    '        nCurrentAdv - current bar signal advice alert label
    '        lBarsInTrade - numaber of bars in trade
    '        lPreviousBar - previous bar signal
    '        nPreviousAdv - previous bar signal advice alert label
    '        nSignalCurrentUnMasked - signal value on current bar with no masking from oter Analyses and Strategies in effect
    '        nSignalPreviousUnMasked - signal value on previous bar with no masking from oter Analyses and Strategies in effect
    '        sAnalysisType - type of analysis that generated signal. Possible values:
    '           <Proprietary System> - proprietary system
    '           <Manual SignalSetups> - manual signal setups
    '-----------------------------------------------------------------------------
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent as enuSignals, ByRef nEnumSignalpreviousBar as enuSignals)
    ' ----------------------------------------------------------------
    ' Purp: Retrieves the list of patterns and their current state
    '  for the given timeframe
    ' Inputs: oPatternInfo - array of recognizers
    ' ----------------------------------------------------------------
    '  nPeriodicity - Periodicity (None, Intraday, Daily, Weekly, Monthly)
    '  nCompression - Compression within the periodicity (0, 1, 5, 15, 30, 60, 90, 120, ... )
    '  oPatternInfo() - Output array of recognizers (see TypePatternInfo)
    ' ----------------------------------------------------------------
    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef oPatternInfo() As TypePatternInfo)
    ' ----------------------------------------------------------------
    ' Purp: Provides the current signal of the analysis
    ' Input: nPeriodicity - Periodicity (None, Intraday, Daily, Weekly, Monthly)
    '        nCompression - Compression within the periodicity (0, 1, 5, 15, 30, 60, 90, 120, ... )
    ' Return: =0 - NoSignal, >0 - buy signal, <0 - selll signal
    '        -2, 2: <not implemented for proprietary systems>
    ' ----------------------------------------------------------------
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

End Interface
