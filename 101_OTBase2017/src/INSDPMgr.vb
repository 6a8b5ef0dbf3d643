' Declares the two contracts for price series, each with a fixed Guid. IOTDPMgr hands out and
' builds IOTDP series for a symbol identified by symbol, country, exchange and symbol type. IOTDP
' holds one series' bars, its trade period and its attached calculations. IOTDP.Initialize
' receives an IOTDPMgr, so each series can hold a link back to a manager. IOTDP repeats the
' manager's GetDPEx and GetDPExEx without the ByRef tDPSymbol and bUselDP arguments. When these
' interfaces are exposed to COM, their identity and member order form a binary contract, so
' reordering or inserting members breaks clients built against them.
Imports System.Runtime.InteropServices

<Guid("D60B5B5A-40C2-4881-A46F-B17247CB002C")> Public Interface IOTDPMgr

    ''' <summary>
    ''' tDPSymbol is passed ByRef, so the caller's structure may come back changed alongside the
    ''' returned series.
    ''' </summary>
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean) As IOTDP
    ''' <summary>
    ''' Takes the same arguments as GetDPEx plus bKeepReference, which is the only difference
    ''' between the two signatures.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByVal bKeepReference As Boolean) As IOTDP

    ''' <summary>
    ''' Returns the series and also writes an IOTRTData through oRTData. FreeDataReference is the
    ''' member that takes an IOTRTData back, so the object obtained here is the value to give it.
    ''' </summary>
    Function GetDataReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bUselDP As Boolean, ByRef oRTData As IOTRTData) As IOTDP
    Sub FreeDataReference(ByVal oRTData As IOTRTData)
    ''' <summary>
    ''' Takes periodicity and compression but no symbol type, so the trade period is requested by
    ''' symbol, country and exchange alone.
    ''' </summary>
    Function GetTradePeriod(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC

    ''' <summary>
    ''' The resulting symbol comes back through the four ByRef parameters rather than a return
    ''' value. The inputs are the sDP* values and the confirmation kind nType.
    ''' </summary>
    Sub GetConfirmingSymbolOT(ByVal nType As enuDPConfirmation, ByVal sDPSymbol As String, ByVal sDPCountry As String, ByVal sDPExchange As String, ByVal nDPSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String, ByRef nSymbolType As enuSymbolType)
    Function GetSymbolObject(ByVal oDP As IOTDP) As INSSymbol
    ''' <summary>
    ''' Unlike GetDPEx, the timeframe arrives as one IPeriod object instead of a periodicity and
    ''' compression pair.
    ''' </summary>
    Function CreateDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oTimeframe As IPeriod) As IOTDP
    ''' <summary>
    ''' All three structures are value types passed ByRef, so any of them can be written by the
    ''' implementation. The Boolean is the only other result.
    ''' </summary>
    Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean
    Function InList(ByVal sList As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' GetFundamentalsSingle and GetFundamentalsDate share one parameter list and differ only in
    ''' the element type of the returned array. nNumRec travels with adDates, so this contract does
    ''' not take the count from the array length.
    ''' </summary>
    Function GetFundamentalsSingle(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Single()
    Function GetFundamentalsDate(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nFundamental As enuFundamentalHistoricalField, ByVal adDates() As Date, ByVal nNumRec As Integer) As Date()

End Interface

<Guid("B0CD7B54-E57D-4ADB-B46E-8A049F6CEE0C")> Public Interface IOTDP

    ''' <summary>
    ''' Receives all its collaborators in one call, among them the trade period, the COT and
    ''' seasonality data objects, and an IOTDPMgr.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short
    ReadOnly Property TickSize() As Double
    ReadOnly Property LastUpdated() As Date
    ''' <summary>
    ''' InitialSize, TBO and ProfitData are the only writable properties on this interface.
    ''' </summary>
    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    ''' <summary>
    ''' NumRec is reported apart from the Arr* arrays, and SetNumRec and SetPriceArr take the count
    ''' separately. Array length and record count are therefore not tied together by this contract.
    ''' </summary>
    ReadOnly Property NumRec() As Integer
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()

    ''' <summary>
    ''' ArrTBO holds Integer values while the price arrays are Single. SetArrTBO replaces it through
    ''' a ByRef array.
    ''' </summary>
    ReadOnly Property ArrTBO() As Integer()

    ReadOnly Property ArrOpenInt() As Single()
    ''' <summary>
    ''' Marked Default, so oDP(n) is shorthand for oDP.Open(n).
    ''' </summary>
    Default ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    ''' <summary>
    ''' TBO is the one per-record property with a setter, so a single record's value can be changed
    ''' without calling SetArrTBO.
    ''' </summary>
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single
    Property ProfitData() As IProfitData
    ReadOnly Property Dirty() As Boolean
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
    ''' <summary>
    ''' These conversions take periodicity and compression explicitly, unlike the one-argument pair
    ''' on INSTradePeriodPC.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    ''' <summary>
    ''' Calculations are held by the series and looked up by string identifier. UpdateCalculations
    ''' takes a starting record, so a caller can limit the update to records from lStartRec onward.
    ''' </summary>
    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    Sub UpdateCalculations(ByVal lStartRec As Integer)

    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations
    Function Copy() As IOTDP
    ''' <summary>
    ''' Overloads Copy with a record count. COM has no overloading, so when exported, .NET gives one
    ''' of the pair a decorated name.
    ''' </summary>
    Function Copy(ByVal nNumRec As Integer) As IOTDP
    Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    ''' <summary>
    ''' Unlike AddBar, which takes one bar and a bLastBar flag, this takes whole ByRef arrays with a
    ''' count and returns an Integer.
    ''' </summary>
    Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer

    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
    Sub SetArrTBO(ByRef alTBO() As Integer)

    Sub SetNumRec(ByVal lNumRec As Integer)
    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)

    Function GetSymbolObject() As INSSymbol

    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

End Interface
