' Defines one price series for a symbol and timeframe. It provides bar arrays, per-record
' accessors, calculation management, copying, bar appending, write access and lookups of related
' series. Initialize supplies the symbol, tick size, timeframe, trade period, manager and extra
' data sources, and the read-only properties then expose those values. Bars are addressed by
' record number. FindRecordByDate and FindRecordByTBO turn a date or TBO into such a record. The
' write members replace whole arrays or change single records, and Dirty is documented as
' refreshed but not saved.
Option Strict On
Imports System.Math

<Runtime.InteropServices.Guid("EEE7082E-C89D-47BD-BEF8-151857F9566D")> Public Interface IOTDP

  Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                 ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, _
                 ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, _
                 ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)

  ReadOnly Property Symbol As String
  ReadOnly Property Country As String
  ReadOnly Property Exchange As String
  ReadOnly Property SymbolType As enuSymbolType
  ReadOnly Property Periodicity As enuPeriodicity
  ReadOnly Property Compression As Short
  ReadOnly Property TickSize As Double
  ReadOnly Property LastUpdated As DateTime
  ''' <summary>
  ''' InitialSize is the only plain descriptive property that callers can set.
  ''' </summary>
  Property InitialSize As Integer

  ReadOnly Property TradePeriodPC As INSTradePeriodPC

  ReadOnly Property NumRec() As Integer

  ''' <summary>
  ''' The Arr properties return whole arrays, Single for prices and DateTime for dates, while the
  ''' indexed properties below each read one record by lRec.
  ''' </summary>
  ReadOnly Property ArrOpen() As Single()
  ReadOnly Property ArrHigh() As Single()
  ReadOnly Property ArrLow() As Single()
  ReadOnly Property ArrClose() As Single()
  ReadOnly Property ArrVolume() As Single()
  ReadOnly Property ArrDate() As DateTime()
  ReadOnly Property ArrTBO() As Integer()
  ReadOnly Property ArrOpenInt() As Single()

  ''' <summary>
  ''' This is the Default property, so oDP(lRec) reads the open of that record.
  ''' </summary>
  Default ReadOnly Property Open(ByVal lRec As Integer) As Single
  ReadOnly Property High(ByVal lRec As Integer) As Single
  ReadOnly Property Low(ByVal lRec As Integer) As Single
  ReadOnly Property Close(ByVal lRec As Integer) As Single
  ReadOnly Property Volume(ByVal lRec As Integer) As Single
  ReadOnly Property [Date](ByVal lRec As Integer) As DateTime
  ''' <summary>
  ''' TBO is the only per-record property with a setter. SetArrTBO replaces the whole TBO array at
  ''' once.
  ''' </summary>
  Property TBO(ByVal lRec As Integer) As Integer
  ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

  Property ProfitData() As IProfitData

  ' has the dp been refreshed but not saved
  ReadOnly Property Dirty() As Boolean

  Function FindRecordByDate(ByVal dDate As DateTime) As Integer
  Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
  ''' <summary>
  ''' Unlike FindRecordByTBO, these conversions take an explicit periodicity and compression instead
  ''' of using the series' own.
  ''' </summary>
  Function ConvertDateToTBO(ByVal dDate As DateTime, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
  Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As DateTime
  Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
  Sub AddCalculation(ByVal oCalculations As INSCalculations)
  Function CalculationExist(sIdentifier As String) As Boolean
  Function GetCalculation(sIdentifier As String) As INSCalculations
  Sub RemoveCalculation(oCalculations As INSCalculations)
  Sub UpdateCalculations(ByVal lStartRec As Integer)
  ''' <summary>
  ''' afParam is ByRef, so the call may read or replace the caller's parameter array while it looks
  ''' up a calculation by type and term.
  ''' </summary>
  Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations

  ''' <summary>
  ''' Copy is overloaded by argument count, and the second form takes nNumRec.
  ''' </summary>
  Function Copy() As IOTDP
  Function Copy(ByVal nNumRec As Integer) As IOTDP
  ''' <summary>
  ''' A single bar is added with its date, TBO, prices, volume and open interest, plus a bLastBar
  ''' flag.
  ''' </summary>
  Sub AddBar(ByVal dDate As DateTime, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, bLastBar As Boolean)
  ''' <summary>
  ''' Every array is ByRef and the count is passed as nNumBars. Two flags cover daily adjustment and
  ''' raw data, and the function returns an Integer.
  ''' </summary>
  Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As DateTime, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer

  Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
  Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
  ''' <summary>
  ''' GetDPExEx has the same arguments as GetDPEx plus bKeepReference.
  ''' </summary>
  Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP

  'WRITE ACCESS
  Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As DateTime, ByRef afOpenInt() As Single)
  ''' <summary>
  ''' alTBO is ByRef, so the array itself could be replaced during the call.
  ''' </summary>
  Sub SetArrTBO(ByRef alTBO() As Integer)
  Sub SetNumRec(ByVal lNumRec As Integer)
  Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, _
               ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, _
               ByVal fOpenInt As Single)
  ''' <summary>
  ''' dDate is passed ByRef even though it is an input, so an implementation could change the
  ''' caller's variable.
  ''' </summary>
  Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As DateTime)

  Function GetSymbolObject() As INSSymbol
  Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                ByVal nSymbolType As enuSymbolType)

  Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
  ''' <summary>
  ''' This returns a Single array for one fundamental field and a count of quarters back.
  ''' </summary>
  Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single()

End Interface
