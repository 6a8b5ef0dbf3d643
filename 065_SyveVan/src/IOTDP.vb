' Declares the COM-visible contract for one price series. Initialize sets its symbol, timeframe
' and tick size, and its bars can then be read as whole arrays or one record at a time. Bars enter
' through AddBar, AddBarsToDP, or the SetPriceArr, SetArrTBO and SetNumRec group, and records can
' be found by date or TBO. Calculations attach by identifier, and GetDP, GetDPEx and GetDPExEx
' return other series by confirmation type or by symbol and timeframe.
Imports System.Runtime.InteropServices

'~~> GUID for the Interface ----> IOTDP
<Guid("7b277c99-5bcd-4055-9b3f-bede6b7a38fa")> Public Interface IOTDP

    ''' <summary>
    ''' Takes the collaborators the series is built with: an IPeriod timeframe, an INSTradePeriodPC,
    ''' the IOTDPMgr, and COT and seasonality data objects.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData)

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Short

    ReadOnly Property TickSize() As Double
    Property InitialSize() As Integer
    ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    ReadOnly Property NumRec() As Integer
    ''' <summary>
    ''' These return arrays, which are reference types, so a caller that writes into a returned
    ''' array writes into whatever array the implementation handed out.
    ''' </summary>
    ReadOnly Property ArrOpen() As Single()
    ReadOnly Property ArrHigh() As Single()
    ReadOnly Property ArrLow() As Single()
    ReadOnly Property ArrClose() As Single()
    ReadOnly Property ArrVolume() As Single()
    ReadOnly Property ArrDate() As Date()
    ReadOnly Property ArrTBO() As Integer()
    ReadOnly Property ArrOpenInt() As Single()

    ''' <summary>
    ''' Each per-record accessor takes an Integer record index, and TBO is the only one that is
    ''' read-write.
    ''' </summary>
    ReadOnly Property Open(ByVal lRec As Integer) As Single
    ReadOnly Property High(ByVal lRec As Integer) As Single
    ReadOnly Property Low(ByVal lRec As Integer) As Single
    ReadOnly Property Close(ByVal lRec As Integer) As Single
    ReadOnly Property Volume(ByVal lRec As Integer) As Single
    ReadOnly Property [Date](ByVal lRec As Integer) As Date
    Property TBO(ByVal lRec As Integer) As Integer
    ReadOnly Property OpenInt(ByVal lRec As Integer) As Single

    Property ProfitData() As IProfitData

    ReadOnly Property Dirty() As Boolean

    ''' <summary>
    ''' Both finders return an Integer record index suited to the per-record accessors.
    ''' </summary>
    Function FindRecordByDate(ByVal dDate As Date) As Integer
    Function FindRecordByTBO(ByVal lTBO As Integer) As Integer

    ''' <summary>
    ''' These take an explicit periodicity and compression, so a caller can convert for a timeframe
    ''' other than the series' own.
    ''' </summary>
    Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer

    Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date

    Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
    Sub AddCalculation(ByVal oCalculations As INSCalculations)
    Function CalculationExist(ByVal sIdentifier As String) As Boolean
    Function GetCalculation(ByVal sIdentifier As String) As INSCalculations
    Sub RemoveCalculation(ByVal oCalculations As INSCalculations)
    Sub UpdateCalculations(ByVal lStartRec As Integer)
    ''' <summary>
    ''' afParam is ByRef, so the implementation can read the caller's parameter array and also
    ''' replace it.
    ''' </summary>
    Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations

    ''' <summary>
    ''' Overloaded on nNumRec; both forms return an IOTDP.
    ''' </summary>
    Function Copy() As IOTDP
    Function Copy(ByVal nNumRec As Integer) As IOTDP

    Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
    ''' <summary>
    ''' Batch form of AddBar. Its arrays are ByRef, an Integer result comes back, and no TBO array
    ''' is taken here.
    ''' </summary>
    Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen As Single(), ByRef afHigh As Single(), ByRef afLow As Single(), ByRef afClose As Single(), ByRef afVolume As Single(), ByRef adDate As Date(), ByRef afOpenInt As Single()) As Integer

    'TradePeriod

    Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    'DataMgr
    Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP
    ''' <summary>
    ''' Same arguments as GetDPEx plus bKeepReference.
    ''' </summary>
    Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As IOTDP

    ' used for media providers
    Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen As Single(), ByRef afHigh As Single(), ByRef afLow As Single(), ByRef afClose As Single(), ByRef afVolume As Single(), ByRef adDate As Date(), ByRef afOpenInt As Single())
    ''' <summary>
    ''' SetPriceArr takes no TBO array, so TBO values are supplied through SetArrTBO and the record
    ''' count through SetNumRec.
    ''' </summary>
    Sub SetArrTBO(ByRef alTBO() As Integer)
    Sub SetNumRec(ByVal lNumRec As Integer)

    Sub SetPrice(ByVal lNumRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
    Sub SetDate(ByVal lNumRec As Integer, ByRef dDate As Date)

    ''' <summary>
    ''' GetSymbolObject and SetSymbol read and replace the identity that Initialize first set.
    ''' </summary>
    Function GetSymbolObject() As INSSymbol
    Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)

    'NSPivotPoints Level function
    Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer

End Interface
