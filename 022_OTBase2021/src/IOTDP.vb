' Declares a price series for one symbol and timeframe. Initialize wires in a period, an
' INSTradePeriodPC, an IOTDPMgr, and commodity and seasonality data. Bars are read as whole arrays
' or one record at a time. They are written by adding bars or by setting arrays and counts
' directly. Calculation objects attach by identifier, and the GetDP members reach other series.
Imports System.Runtime.InteropServices
<Guid("B21F9A79-4C4F-463D-A278-8A6C317C70AC")> _
Public Interface IOTDP

    'Initialization
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)

    'Properties
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ReadOnly Property LastUpdated() As Date
    Property InitialSize() As Integer

    ReadOnly Property TradePeriodPC() As INSTradePeriodPC

    ReadOnly Property NumRec() As Integer
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()

    ''' <summary>
    ''' Default property, so dp(lRec) returns the open of that record; the other per-record
    ''' properties must be named.
    ''' </summary>
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TBO is the only per-record property with a setter; SetArrTBO takes a whole ByRef array.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property ProfitData() As IProfitData
    ReadOnly Property Dirty() As Boolean

    'Fast property access
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer

    ''' <summary>
    ''' Unlike the INSTradePeriodPC conversions of the same names, these take an explicit
    ''' periodicity and compression.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    'Calculations
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    ''' <summary>
    ''' Lookups go by an sIdentifier string, while AddCalculation and RemoveCalculation take the
    ''' object itself; UpdateCalculations takes only a start record.
    ''' </summary>
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    Sub UpdateCalculations(ByVal lStartRec As Integer)

    'DP Calculations
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations

    ''' <summary>
    ''' There are two overloads, one with no arguments and one taking nNumRec, and each returns an
    ''' IOTDP.
    ''' </summary>
    Function Copy() As IOTDP
    Function Copy(ByVal nNumRec As Integer) As IOTDP

    'Add individual teleminder bar to the dp
    Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    'Add bars to the dp
    Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer

    'DPMgr functions
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP

    ''' <summary>
    ''' SetPriceArr takes the same seven arrays as AddBarsToDP with a record count. SetPrice and
    ''' SetDate write one record given by lNumRec.
    ''' </summary>
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)
    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)

    Function GetSymbolObject() As INSSymbol
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

    '**************************************************************************************************
    '* Fundamental Indicators
    '**************************************************************************************************
    Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField) As Single()
End Interface
