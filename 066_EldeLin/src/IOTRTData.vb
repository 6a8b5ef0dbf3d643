Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' With no Option Strict line, the project-level setting applies to this interface.
''' </summary>
<Guid("88960ACB-3959-4F80-9BC1-2BF443EDEAFB")> _
Public Interface IOTRTData
    ''adds field to the interest from within collectionclass
    Function AddFieldInterest(ByVal nField As enuField) As Int32

    ''get rtfield,fixed at top,top50,thursday high,etc.
    Function GetRTFieldDate(ByVal nField As enuField) As Date

    Function GetRTFieldString(ByVal nField As enuField) As String

    Function GetRTFieldDouble(ByVal nField As enuField) As Double

    Function GetRTStatistic(ByVal nField As enuField) As String

    ''' <summary>
    ''' The parameter name nPeriodidicty is spelled the same way across this interface.
    ''' Named-argument callers must use that spelling.
    ''' </summary>
    Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String

    Function GetMSFieldDouble(ByVal sGroup As String, ByVal nField As enuCysaTroField) As Double
    Sub SetMSFieldDouble(ByVal sGroup As String, ByVal nField As enuCysaTroField, ByVal dValue As Double)

    ''' <summary>
    ''' dTimeStamp is ByRef and is written back alongside the Single result.
    ''' </summary>
    Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As Date) As Single


    ''' ====================================================================
    ''' <summary>
    ''' Load the datafiles (not calculated distances)
    ''' </summary>
    ''' <param name="sPath">Path to the individual group files</param>
    ''' <remarks></remarks>
    ''' ====================================================================
    Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)

    ''' ====================================================================
    ''' <summary>
    ''' Forces an unload and reload of the data component from the source
    ''' </summary>
    ''' <remarks></remarks>
    ''' ====================================================================
    Sub ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)

    ''' ====================================================================
    ''' <summary>
    ''' Allows unneeded symbol arrays to free up system resources
    ''' </summary>
    ''' <remarks></remarks>
    ''' ====================================================================
    Sub SaveData()

    ''' <summary>
    ''' Release everything related to the RTData object
    ''' </summary>
    ''' <remarks></remarks>
    Sub Dispose()

    ' Members for property: Symbol
    Property Symbol() As String
    ' Members for property: Name
    Property Name() As String
    ' Members for property: Country
    Property Country() As String
    ' Members for property: Exchange
    Property Exchange() As String
    ' Members for property: ExchangeAll
    Property ExchangeAll() As String

    ' Members for property: SymbolType
    Property SymbolType() As enuSymbolType
    ' Members for property: Group
    Property Group() As String

    Property SymbolClass() As enuSymbolClass
    Property RelativeSymbol() As String

    ' Members for property: EarningsDate
    Property EarningsDate() As Date

    ' Members for property: ConsensusEstimate
    Property ConsensusEstimate() As Single
    Property AllSessions() As Boolean
    ReadOnly Property DataLoadDone() As Boolean

    ''' <summary>
    ''' As the default property, rtdata(periodicity, compression) reads the per-dataset load-done
    ''' flag.
    ''' </summary>
    Default ReadOnly Property DataLoadDonePC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ReadOnly Property InitialDataLoaded() As Boolean

    ReadOnly Property InitialDataLoadedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ReadOnly Property DataOutdated() As Boolean

    ''' <summary>
    ''' Each PC member takes periodicity and compression, giving one answer per dataset of the
    ''' symbol.
    ''' </summary>
    ReadOnly Property DataOutdatedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean

    ' multi dataset change
    ReadOnly Property DP(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ' add the date to strategy test
    ReadOnly Property TradePeriodPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ReadOnly Property ReferenceCount() As System.Int32

    ReadOnly Property StreamingData() As Boolean

    ReadOnly Property InvalidSymbol() As Boolean

    Sub RequestAllMissingData(ByVal bWaitComplete As Boolean, ByVal nTimeout As Int32, ByVal bDaily As Boolean, ByVal bIntraday As Boolean)
End Interface
