''' <summary>
''' Bars for the tests: one daily bar per record from 2020-01-01, TBO = record number. Members the
''' tests do not reach throw NotSupportedException.
''' </summary>
Friend Class CTestDP
    Inherits COTDPBase

    ''' <summary>
    ''' START is the date of record 0. Date, ConvertTBOToDate, FindRecordByDate and ConvertDateToTBO
    ''' all count whole days from it, so records fall on consecutive calendar days with no weekend
    ''' gaps.
    ''' </summary>
    Private Shared ReadOnly START As Date = #1/1/2020#
    ''' <summary>
    ''' All four arrays have the length of the close array given to New. NumRec and ArrTBO read that
    ''' length from mafHigh.
    ''' </summary>
    Private ReadOnly mafHigh(), mafLow(), mafClose(), mafVolume() As Single

    ''' <summary>
    ''' The caller's array becomes mafClose itself, not a copy, so later changes the test makes to
    ''' it show up in Close and ArrClose. The other arrays are derived once and do not follow such
    ''' changes. Passing Nothing throws from Select. An empty array gives NumRec 0.
    ''' </summary>
    Public Sub New(ByVal afClose() As Single)
        mafClose = afClose
        ' Each high is its close plus 1 and each low its close minus 1. For example, closes {10,
        ' 12} give highs {11, 13} and lows {9, 11}.
        mafHigh = afClose.Select(Function(f) f + 1).ToArray()
        mafLow = afClose.Select(Function(f) f - 1).ToArray()
        ' The lambda ignores its argument, so every bar's volume is 1000.
        mafVolume = afClose.Select(Function(f) 1000.0F).ToArray()
    End Sub

    ''' <summary>
    ''' The symbol is fixed. Country, Exchange and SymbolType throw, so code that needs them cannot
    ''' run on this data.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return "TEST"
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' Periodicity, Compression and Period all describe daily bars with compression 1. Period
    ''' builds a new CPeriod on each read.
    ''' </summary>
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return enuPeriodicity.enuPeriodDaily
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Return 1
        End Get
    End Property
    Public Overrides ReadOnly Property Period() As IPeriod
        Get
            Return New OSUtility.CPeriod(enuPeriodicity.enuPeriodDaily, 1)
        End Get
    End Property
    Public Overrides ReadOnly Property TickSize() As Double
        Get
            Return 0.01
        End Get
    End Property
    Public Overrides ReadOnly Property OHLC() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' NumRec is the length of the close array given to New.
    ''' </summary>
    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Return mafHigh.Length
        End Get
    End Property
    ''' <summary>
    ''' Opening prices are not available: Open, ArrOpen, OpenInt and ArrOpenInt all throw
    ''' NotSupportedException.
    ''' </summary>
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' There is no range check. An index below 0 or at NumRec or above throws
    ''' IndexOutOfRangeException from the array. The same holds for Low, Close and Volume.
    ''' </summary>
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Return mafHigh(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Return mafLow(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Return mafClose(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property Volume(ByVal nRec As Integer) As Single
        Get
            Return mafVolume(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property OpenInt(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' Record n is START plus n days; record 3, for example, is three days after START. A negative
    ''' nRec gives a date before START.
    ''' </summary>
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return START.AddDays(nRec)
        End Get
    End Property
    ''' <summary>
    ''' Only Date works. CloseDate, ArrDate and FindRecordByCloseDate throw, so dates can be read
    ''' only one record at a time.
    ''' </summary>
    Public Overrides ReadOnly Property CloseDate(ByVal nRec As Integer) As Date
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' ATR and ATREx throw, so any code that needs average true range cannot use this data.
    ''' </summary>
    Public Overrides ReadOnly Property ATR(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property ATREx(ByVal nRec As Integer, ByVal lPeriods As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Function ArrOpen() As Single()
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' ArrHigh, ArrLow, ArrClose and ArrVolume return the stored arrays themselves. Writing into a
    ''' returned array changes what High, Low, Close and Volume return afterwards.
    ''' </summary>
    Public Overrides Function ArrHigh() As Single()
        Return mafHigh
    End Function
    Public Overrides Function ArrLow() As Single()
        Return mafLow
    End Function
    Public Overrides Function ArrClose() As Single()
        Return mafClose
    End Function
    Public Overrides Function ArrVolume() As Single()
        Return mafVolume
    End Function
    Public Overrides Function ArrDate() As Date()
        Throw New NotSupportedException()
    End Function
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' A new array 0..NumRec-1 is built on each read; three records give {0, 1, 2}. This matches
    ''' TBO(n) = n.
    ''' </summary>
    Public Overrides ReadOnly Property ArrTBO() As Integer()
        Get
            Return Enumerable.Range(0, mafHigh.Length).ToArray()
        End Get
    End Property
    ''' <summary>
    ''' A bar's TBO is its record number. The setter discards the value, so TBO(n) still returns n
    ''' after it is set.
    ''' </summary>
    Public Overrides Property TBO(ByVal nRec As Integer) As Integer
        Get
            Return nRec
        End Get
        Set(value As Integer) : End Set
    End Property
    ''' <summary>
    ''' Each read returns a new CTestTradePeriod. TradePeriod with a periodicity argument throws
    ''' instead.
    ''' </summary>
    Public Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
        Get
            Return New CTestTradePeriod()
        End Get
    End Property
    Public Overrides ReadOnly Property LastUpdated() As Date
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' The result is the number of days from START, rounded by CInt. START plus 2 days gives 2.
    ''' Noon on that day gives 2.5, which banker's rounding turns into 2. Dates outside the data
    ''' give indexes below 0 or past NumRec-1, with no check.
    ''' </summary>
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Return CInt((dDate - START).TotalDays)
    End Function
    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' GetDP, GetDPEx and GetDPExEx throw, so no other timeframe or symbol can be obtained from
    ''' this object.
    ''' </summary>
    Public Overrides Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' OptionData, MarketDate, IsPairTrader, SpreadOperation and PairDP1/PairDP2 discard whatever
    ''' is set, and their getters throw.
    ''' </summary>
    Public Overrides Property OptionData() As IOptionable
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As IOptionable) : End Set
    End Property
    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Property MarketDate() As Date
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Date) : End Set
    End Property
    Public Overrides Property IsPairTrader() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Boolean) : End Set
    End Property
    Public Overrides Property SpreadOperation() As enuSpreadOperation
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As enuSpreadOperation) : End Set
    End Property
    Public Overrides Property PairDP1() As IOTDP
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As IOTDP) : End Set
    End Property
    Public Overrides Property PairDP2() As IOTDP
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As IOTDP) : End Set
    End Property
    ''' <summary>
    ''' Pair prices, pair weights and ArrPairRatio throw, so spread or pair logic cannot run on this
    ''' data.
    ''' </summary>
    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    Public Overrides Function ArrPairRatio() As Single()
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Fundamentals are not available; both array methods throw.
    ''' </summary>
    Public Overrides Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single()
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ArrFundamentalsDate(ByVal nFundamental As enuFundamentalHistoricalField) As Date()
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' The bars are fixed at construction. AddBar, AddBarsToDP, SetPrice, SetPriceArr, SetDate,
    ''' SetNumRec and SetArrTBO all throw.
    ''' </summary>
    Public Overrides Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Calculations cannot be attached, looked up or removed here. Every calculation member throws,
    ''' including CalculationExist.
    ''' </summary>
    Public Overrides Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Uses the same day count as FindRecordByDate and ignores periodicity and compression. Because
    ''' a TBO equals a record number, TBO and record lookups agree.
    ''' </summary>
    Public Overrides Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Return CInt((dDate - START).TotalDays)
    End Function
    ''' <summary>
    ''' The inverse of ConvertDateToTBO for whole days: ConvertDateToTBO(ConvertTBOToDate(5, ...),
    ''' ...) gives 5 back.
    ''' </summary>
    Public Overrides Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Return START.AddDays(lTBO)
    End Function
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Throw New NotSupportedException()
        End Get
    End Property
    ''' <summary>
    ''' Neither Copy overload is supported; a caller cannot clone the data through this object.
    ''' </summary>
    Public Overrides Function Copy() As IOTDP
        Throw New NotSupportedException()
    End Function
    Public Overrides Function Copy(ByVal nNumRec As Integer) As IOTDP
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' TBO and record number are the same here, so the lookup returns its argument. Values outside
    ''' 0..NumRec-1 are returned unchanged.
    ''' </summary>
    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Return lTBO
    End Function
    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Initialize throws; New sets the object up completely.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub UpdateCalculations(ByVal lStartRec As Integer)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' ProcessDP throws, so the TBOs cannot be recomputed or the bars validated this way.
    ''' </summary>
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
        Throw New NotSupportedException()
    End Sub
    ''' <summary>
    ''' COT, seasonality, symbol object, pivot points and the DP manager are all unavailable, and
    ''' each accessor throws.
    ''' </summary>
    Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function SeasonalityData() As CSeasonalityBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetSymbolObject() As INSSymbol
        Throw New NotSupportedException()
    End Function
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
        Throw New NotSupportedException()
    End Function
    Public Overrides Function GetDPMgr() As IOTDPMgr
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Price adjustment and trimming by start or end date throw, so the bar count stays as given to
    ''' New.
    ''' </summary>
    Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
        Throw New NotSupportedException()
    End Sub
    Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
        Throw New NotSupportedException()
    End Function
    Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' Child or aligned higher-timeframe DPs cannot be made from this data; both methods throw.
    ''' </summary>
    Public Overrides Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    Public Overrides Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMode As enuHigherTimeframesMethod) As CNSDPBase
        Throw New NotSupportedException()
    End Function
    ''' <summary>
    ''' The InitialSize setter discards its value, and the getter throws.
    ''' </summary>
    Public Overrides Property InitialSize() As Integer
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Integer) : End Set
    End Property
End Class
