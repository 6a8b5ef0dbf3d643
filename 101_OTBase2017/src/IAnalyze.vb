Imports System.Runtime.InteropServices
<Guid("1E503286-180E-40B8-A5D9-E7C142B847CF")> _
Public Interface IAnalyze

#Region " Properties and Methods "

#Region " Symbol "
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property BacktestOutOfDate() As Boolean
#End Region

#Region " enuField Setup "
    ''' <summary>
    ''' Setup data is a String indexed by strategy, periodicity and compression. DirtySetup uses the
    ''' same three keys.
    ''' </summary>
    Default ReadOnly Property SetupData(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As String

    Property DirtySetup(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Boolean
#End Region 'SetUp

#Region " Trend Data "
    '=========================================================================
    'Dynamic Data
    'This data is intended to be re-calculated whenever the environment in
    'which the Setups operate changes.  i.e. updating End of Day Data while
    'running fulcrum from a 5 min bar chart.
    'Fields that get re-calculated will have a Property to get & set the data
    ReadOnly Property DynamicTrendData(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As String
    ''' <summary>
    ''' The dynamic trend flag is keyed only by periodicity and compression, so it is shared by
    ''' every strategy.
    ''' </summary>
    Property DirtyDynamicTrend(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Boolean
#End Region

#Region "Properties & Methods"

    ''' <summary>
    ''' Every output here is ByRef, including sStrategy. Masked and unmasked signals, plus enum
    ''' forms, are returned for both the current and previous bar.
    ''' </summary>
    Sub GetSignalInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bDSS As Boolean, ByVal bHistorical As Boolean, ByVal dHistoricalDate As Date, ByRef lSignalCurrent As Integer, ByRef nCurrentAdv As Short, ByRef lBarsInTrade As Integer, ByRef lSignalPreviousBar As Integer, ByRef nPreviousAdv As Short, ByRef nSignalCurrentUnMasked As Integer, ByRef nSignalPreviousUnMasked As Integer, ByRef sStrategy As String, ByRef nEnumSignalCurrent As enuSignals, ByRef nEnumSignalpreviousBar As enuSignals)
    'returns information about the current, and previous bar

    Sub GetPatternInfo(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByRef oPatternInfo() As TypePatternInfo)

#End Region

#Region " Methods "
    ''' <summary>
    ''' This returns a plain Integer, while GetSignalInfo also reports the signal as enuSignals.
    ''' </summary>
    Function CurrentSignal(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16) As Integer
#End Region

#End Region
End Interface
