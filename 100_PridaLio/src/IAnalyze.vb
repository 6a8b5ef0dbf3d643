' Describes analysis results for one symbol: setup text per strategy and timeframe and
' dynamic-trend text per timeframe, each with a writable dirty flag, plus signal and pattern
' details returned through ByRef parameters and a backtest staleness flag.
Imports System.Runtime.InteropServices

<Guid("33BEA567-1E32-4954-A271-730BABC17943")>
Public Interface IAnalyze

  ReadOnly Property Symbol As String
  ReadOnly Property Country As String
  ReadOnly Property Exchange As String
  ReadOnly Property SymbolType As enuSymbolType
  ReadOnly Property BacktestOutOfDate As Boolean

  ''' <summary>
  ''' The Default property is indexed by strategy, periodicity and compression, so
  ''' oAnalyze(sStrategy, nPeriodicity, nCompression) reads it; DirtySetup takes the same three
  ''' keys.
  ''' </summary>
  Default ReadOnly Property SetupData(ByVal sStrategy As String,
                                      ByVal nPeriodicity As enuPeriodicity,
                                      ByVal nCompression As Int16) As String

  Property DirtySetup(ByVal sStrategy As String,
                      ByVal nPeriodicity As enuPeriodicity,
                      ByVal nCompression As Int16) As Boolean

  ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity,
                                     ByVal nCompression As Int16) As String
  Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity,
                             ByVal nCompression As Int16) As Boolean

  ''' <summary>
  ''' Every result is a ByRef parameter, ten in all, covering current and previous-bar signals both
  ''' as Integer and as enuSignals, so callers must supply a variable for each.
  ''' </summary>
  Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity,
                    ByVal nCompression As Int16,
                    ByVal bDSS As Boolean,
                    ByRef lSignalCurrent As Integer,
                    ByRef nCurrentAdv As Int16,
                    ByRef lBarsInTrade As Integer,
                    ByRef lSignalPreviousBar As Integer,
                    ByRef nPreviousAdv As Int16,
                    ByRef nSignalCurrentUnMasked As Integer,
                    ByRef nSignalPreviousUnMasked As Integer,
                    ByRef sStrategy As String,
                    ByRef nEnumSignalCurrent As enuSignals,
                    ByRef nEnumSignalpreviousBar As enuSignals)

  ''' <summary>
  ''' Short is the VB alias of Int16, so nCompression here and in CurrentSignal matches the Int16
  ''' used by the other members.
  ''' </summary>
  Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity,
                     ByVal nCompression As Short,
                     ByRef oPatternInfo() As TypePatternInfo)

  '*************************************************************************************************
  '* Function Name: CurrentSignal                                                                  *
  '* Purpose: Get the current streaming signal                                                     *
  '* Returns: The current streaming signal value                                                   *
  '*************************************************************************************************
  Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity,
                         ByVal nCompression As Short) As Integer

End Interface
