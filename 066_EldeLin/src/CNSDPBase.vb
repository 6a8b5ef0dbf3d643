''' <summary>
''' Base of the bar data objects handed to plug-ins. The host's data provider (COTDPBase and its
''' subclasses) supplies the bars; INSDP is satisfied through Private adapters where the interface
''' shape differs (the Arr* members are Functions here, and GetDP* return CNSDPBase).
''' </summary>
Public MustInherit Class CNSDPBase
    Implements INSDP

    ''' <summary>
    ''' Backing field for ProfitData. It is the only state this base class keeps itself, and it
    ''' stays Nothing until a caller or subclass sets it.
    ''' </summary>
    Private moProfitData As IProfitData

#Region "Methods you must implement in your subclass"
    ''' <summary>
    ''' Every bar and symbol value comes from the subclass. Members marked Implements satisfy INSDP
    ''' directly. The rest are reached only through this class, or through the Private adapters
    ''' further down where INSDP declares a different shape.
    ''' </summary>
    Public MustOverride ReadOnly Property Symbol() As String Implements INSDP.Symbol
    Public MustOverride ReadOnly Property Country() As String
    Public MustOverride ReadOnly Property Exchange() As String
    Public MustOverride ReadOnly Property SymbolType() As enuSymbolType Implements INSDP.SymbolType
    Public MustOverride ReadOnly Property Periodicity() As enuPeriodicity
    Public MustOverride ReadOnly Property Compression() As Short
    Public MustOverride ReadOnly Property Period() As IPeriod Implements INSDP.Period
    Public MustOverride ReadOnly Property TickSize() As Double Implements INSDP.TickSize
    Public MustOverride ReadOnly Property OHLC() As Boolean
    Public MustOverride ReadOnly Property NumRec() As Integer Implements INSDP.NumRec
    ''' <summary>
    ''' Open has no INSDP mapping in this class, unlike High, Low and Close. A plug-in that holds
    ''' only the INSDP reference cannot reach it through this base.
    ''' </summary>
    Public MustOverride ReadOnly Property Open(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property High(ByVal nRec As Integer) As Single Implements INSDP.High
    Public MustOverride ReadOnly Property Low(ByVal nRec As Integer) As Single Implements INSDP.Low
    Public MustOverride ReadOnly Property Close(ByVal nRec As Integer) As Single Implements INSDP.Close
    Public MustOverride ReadOnly Property Volume(ByVal nRec As Integer) As Single Implements INSDP.Volume
    Public MustOverride ReadOnly Property OpenInt(ByVal nRec As Integer) As Single Implements INSDP.OpenInt
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date Implements INSDP.Date
    Public MustOverride ReadOnly Property CloseDate(ByVal nRec As Integer) As Date Implements INSDP.CloseDate
    Public MustOverride ReadOnly Property ATR(ByVal nRec As Integer) As Single Implements INSDP.ATR
    Public MustOverride ReadOnly Property ATREx(ByVal nRec As Integer, ByVal lPeriods As Integer) As Single Implements INSDP.ATREx
    ''' <summary>
    ''' These array accessors are Functions here, while INSDP declares them as ReadOnly properties.
    ''' The nsArr adapters bridge the two, so class callers and interface callers both land in the
    ''' same subclass override.
    ''' </summary>
    Public MustOverride Function ArrOpen() As Single()
    Public MustOverride Function ArrHigh() As Single()
    Public MustOverride Function ArrLow() As Single()
    Public MustOverride Function ArrClose() As Single()
    Public MustOverride Function ArrVolume() As Single()
    Public MustOverride Function ArrDate() As Date()
    Public MustOverride ReadOnly Property ArrOpenInt() As Single() Implements INSDP.ArrOpenInt
    Public MustOverride ReadOnly Property ArrTBO() As Integer()
    ''' <summary>
    ''' TBO is read and write per record and is not mapped to INSDP here. Only callers holding a
    ''' CNSDPBase can change it.
    ''' </summary>
    Public MustOverride Property TBO(ByVal nRec As Integer) As Integer
    Public MustOverride ReadOnly Property TradePeriodPC() As INSTradePeriodPC
    Public MustOverride ReadOnly Property LastUpdated() As Date
    Public MustOverride Function FindRecordByDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByDate
    Public MustOverride Function FindRecordByCloseDate(ByVal dDate As Date) As Integer Implements INSDP.FindRecordByCloseDate
    ''' <summary>
    ''' GetDP returns CNSDPBase, but INSDP.GetDP returns INSDP. nsGetDP below bridges the two, so a
    ''' subclass overrides only this typed form.
    ''' </summary>
    Public MustOverride Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    Public MustOverride Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
    ''' <summary>
    ''' bKeepReference is forwarded unchanged by nsGetDPExEx. Any meaning it has is decided entirely
    ''' by the subclass override.
    ''' </summary>
    Public MustOverride Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
    Public MustOverride ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC Implements INSDP.TradePeriod
    Public MustOverride Property OptionData() As IOptionable Implements INSDP.OptionData
    Public MustOverride ReadOnly Property SupportsOptions() As Boolean Implements INSDP.SupportsOptions
    Public MustOverride Property MarketDate() As Date
    Public MustOverride Property IsPairTrader() As Boolean
    Public MustOverride Property SpreadOperation() As enuSpreadOperation
    Public MustOverride Property PairDP1() As IOTDP
    Public MustOverride Property PairDP2() As IOTDP
    Public MustOverride ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
    Public MustOverride ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
    Public MustOverride ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
    Public MustOverride Function ArrPairRatio() As Single()
    Public MustOverride Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single()
    Public MustOverride Function ArrFundamentalsDate(ByVal nFundamental As enuFundamentalHistoricalField) As Date()
#End Region

    ' Overridable, not MustOverride: COTDPBase reads and sets it through MyBase.
    Public Overridable Property ProfitData() As IProfitData Implements INSDP.ProfitData
        Get
            Return moProfitData
        End Get
        Set(ByVal Value As IProfitData)
            ' Assigning an interface reference keeps the object the caller passed, so later reads
            ' return that same object.
            moProfitData = Value
        End Set
    End Property

#Region "INSDP adapters"
    ''' <summary>
    ''' Kept Private so the public surface shows only the Function form. An INSDP caller reading
    ''' ArrOpen runs this getter, which calls the overridable ArrOpen and so reaches the subclass.
    ''' </summary>
    Private ReadOnly Property nsArrOpen() As Single() Implements INSDP.ArrOpen
        Get
            ' The subclass's array is returned exactly as received on every read. Whether it is a
            ' shared array or a fresh copy depends only on the override.
            Return ArrOpen()
        End Get
    End Property

    Private ReadOnly Property nsArrHigh() As Single() Implements INSDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property

    Private ReadOnly Property nsArrLow() As Single() Implements INSDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property

    ''' <summary>
    ''' Same forwarding as nsArrOpen. Together with Open, High and Low it gives interface callers
    ''' the close series without knowing the concrete subclass.
    ''' </summary>
    Private ReadOnly Property nsArrClose() As Single() Implements INSDP.ArrClose
        Get
            Return ArrClose()
        End Get
    End Property

    Private ReadOnly Property nsArrVolume() As Single() Implements INSDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property

    ''' <summary>
    ''' Dates come through the same way. FindRecordByDate, however, maps to INSDP directly because
    ''' its signature already matches.
    ''' </summary>
    Private ReadOnly Property nsArrDate() As Date() Implements INSDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property

    Private Function nsGetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDP
        ' The CNSDPBase result widens to INSDP implicitly, because every CNSDPBase implements
        ' INSDP. A Nothing from the subclass passes through as Nothing.
        Return GetDP(nType, nPeriodicity, nCompression)
    End Function

    Private Function nsGetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSDP Implements INSDP.GetDPEx
        ' Arguments are forwarded in the same order with no checks, so any validation of symbol,
        ' country, exchange or periodicity belongs to the subclass's GetDPEx.
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function

    Private Function nsGetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As INSDP Implements INSDP.GetDPExEx
        ' Like nsGetDPEx, with bKeepReference passed straight through and the result widened to
        ' INSDP.
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference)
    End Function
#End Region

End Class
