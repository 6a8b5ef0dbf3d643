' Declares a price series for one symbol and bar size. Its open, high, low, close, volume, date,
' TBO and open-interest values are exposed both as whole arrays and record by record. Initialize
' connects it to its timeframe, trading calendar, manager and auxiliary data. Bars are then added
' through AddBar, AddBarsToDP or the Set methods. Attached calculations are refreshed by
' UpdateCalculations from a start record. The GetDP family returns related series, either by
' confirmation type or for another symbol and aggregation.
Option Strict Off
Option Explicit On 

''' <summary>
''' Summary of INSDP.
''' </summary>
<Runtime.InteropServices.Guid("20D4A50A-4A0F-4A4A-9720-701794554815")> _
Public Interface IOTDP

    ''' <summary>
    ''' Initialize receives the trading calendar and the manager as objects, and TradePeriodPC later
    ''' exposes that calendar again as a read-only property.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)

    ' Properties of data programming object
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ReadOnly Property LastUpdated() As Date
    ''' <summary>
    ''' InitialSize is the only settable property in this group.
    ''' </summary>
    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC

    ' Arrays of data
    ReadOnly Property NumRec() As Integer
    ''' <summary>
    ''' The Arr properties return whole arrays, while the indexed properties below return a single
    ''' value for record lRec.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()

    ' Each array, working one record at a time
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ''' <summary>
    ''' Open is the default property, so dp(lRec) reads the open price of that record.
    ''' </summary>
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TBO is the only per-record property with a setter; SetArrTBO takes a whole TBO array
    ''' instead.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property ProfitData() As IProfitData
    ReadOnly Property Dirty() As Boolean

    ' TBOs and Dates
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    ''' <summary>
    ''' Records can be found by date or by TBO, and both return an Integer record. The two
    ''' conversion functions take an explicit periodicity and compression rather than this object's
    ''' own.
    ''' </summary>
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ' Calculations
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    ''' <summary>
    ''' Calculations are INSCalculations objects, looked up by an identifier string in
    ''' CalculationExist and GetCalculation. UpdateCalculations takes a start record.
    ''' </summary>
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    Sub UpdateCalculations(ByVal lStartRec As Integer)

    ' DP indicators
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations

    ''' <summary>
    ''' Copy is overloaded; the second form takes a record count.
    ''' </summary>
    Function Copy() As IOTDP
    Function Copy(ByVal nNumRec As Integer) As IOTDP


    ' Bar filling
    Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    ''' <summary>
    ''' AddBar adds one bar and takes a bLastBar flag. AddBarsToDP takes parallel ByRef arrays for
    ''' nNumBars bars, plus flags for daily adjustment and raw data, and returns an Integer.
    ''' </summary>
    Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer

    ' Manage Value Line Aggregation
    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' These match the manager's GetDPEx and GetDPExEx without the tSymbol and bUselDP arguments;
    ''' the ExEx form adds bKeepReference.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP

    ' Setting data from another DP object
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    ''' <summary>
    ''' SetPriceArr takes every price array at once, while SetPrice and SetDate take one record's
    ''' values together with lNumRec.
    ''' </summary>
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)
    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)

    ' Symbol Object
    Function GetSymbolObject() As INSSymbol
    ''' <summary>
    ''' SetSymbol takes the four identity values. GetSymbolObject returns an INSSymbol, which
    ''' IOTDPMgr can also return for a given IOTDP.
    ''' </summary>
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    ' Pivot Point
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

    ' Fundamentals, date based
    Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single()

End Interface
