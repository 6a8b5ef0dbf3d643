''' <summary>
''' Price data object base that puts the IOTDP interface on top of CNSDPBase. Derived classes
''' implement the abstract members, most of which map straight onto interface members; the private
''' wrappers forward interface reads of price arrays, per-record values, symbol details and lookups
''' to inherited CNSDPBase members, and interface methods that take interface types cast them to
''' concrete base classes before delegating. Copy2 and Copy1 expose the two Copy overloads to the
''' interface's Copy members.
''' </summary>
Public MustInherit Class COTDPBase
    Inherits CNSDPBase
    Implements IOTDP

    Public MustOverride Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean) Implements IOTDP.AddBar
    ''' <summary>
    ''' Takes the concrete calculation type; interface callers reach it through
    ''' IOTDP_AddCalculation, which casts and throws InvalidCastException for an object not derived
    ''' from CCalculationsBase.
    ''' </summary>
    Public MustOverride Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Function CalculationExist(ByVal sIdentifier As String) As Boolean Implements IOTDP.CalculationExist
    ''' <summary>
    ''' Periodicity and compression are arguments, so a TBO can be converted for a time frame other
    ''' than this object's own; ConvertTBOToDate takes the same pair.
    ''' </summary>
    Public MustOverride Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTDP.ConvertDateToTBO
    Public MustOverride Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTDP.ConvertTBOToDate
    Public MustOverride ReadOnly Property Dirty() As Boolean Implements IOTDP.Dirty
    ''' <summary>
    ''' Both Copy overloads return IOTDP but are mapped to the interface through Copy2 and Copy1
    ''' below rather than directly.
    ''' </summary>
    Public MustOverride Function Copy() As IOTDP
    Public MustOverride Function Copy(ByVal nNumRec As Integer) As IOTDP
    Public MustOverride ReadOnly Property ArrTBO() As Integer() Implements IOTDP.ArrTBO
    Public MustOverride Function FindRecordByTBO(ByVal lTBO As Integer) As Integer Implements IOTDP.FindRecordByTBO
    Public MustOverride Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
    Public MustOverride Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    ''' <summary>
    ''' The interface form, IOTDP_Initialize, casts its COT and seasonality arguments to these
    ''' concrete types before calling here.
    ''' </summary>
    Public MustOverride Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase)
    Public MustOverride Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
    Public MustOverride Sub RemoveCalculations(ByVal bIncludeNative As Boolean) Implements IOTDP.RemoveCalculations
    Public MustOverride Property TBO(ByVal nRec As Integer) As Integer Implements IOTDP.TBO
    Public MustOverride ReadOnly Property TradePeriodPC() As INSTradePeriodPC Implements IOTDP.TradePeriodPC
    Public MustOverride Sub UpdateCalculations(ByVal lStartRec As Integer) Implements IOTDP.UpdateCalculations

    Public MustOverride Sub SetArrTBO(ByRef alTBO() As Integer) Implements IOTDP.SetArrTBO
    Public MustOverride Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date) Implements IOTDP.SetDate
    Public MustOverride Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) Implements IOTDP.SetPrice

    ''' <summary>
    ''' Sets a whole series at once from parallel arrays of prices, dates and open interest, with
    ''' lNumRec as the record count.
    ''' </summary>
    Public MustOverride Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) Implements IOTDP.SetPriceArr
    Public MustOverride Sub SetNumRec(ByVal lNumRec As Integer) Implements IOTDP.SetNumRec
    ''' <summary>
    ''' Not part of IOTDP, so only callers holding the concrete type can run it; the same holds for
    ''' COTCmdtyData, SeasonalityData, UpdateCOTData and GetDPMgr.
    ''' </summary>
    Public MustOverride Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Function SeasonalityData() As CSeasonalityBase
    Public MustOverride Function GetSymbolObject() As INSSymbol Implements IOTDP.GetSymbolObject
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTDP.SetSymbol
    Public MustOverride Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
    Public MustOverride Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer Implements IOTDP.GetPivotPointForDate

    Public MustOverride Function GetDPMgr() As IOTDPMgr

    ' Allows only completely unadjusted price data to be converted
    Public MustOverride Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
    ''' <summary>
    ''' ReduceDataByEndDate and ReduceDataByStartDate are also outside IOTDP and report their
    ''' outcome as a Boolean.
    ''' </summary>
    Public MustOverride Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Public MustOverride Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean

    Public MustOverride Property InitialSize() As Integer Implements IOTDP.InitialSize

    ''' <summary>
    ''' The interface's array members land on these private wrappers, which return whatever the
    ''' inherited accessors return without copying of their own.
    ''' </summary>
    Private ReadOnly Property IOTDP_ArrClose() As Single() Implements IOTDP.ArrClose
        Get
            Return ArrClose()
        End Get
    End Property

    Private ReadOnly Property IOTDP_ArrDate() As Date() Implements IOTDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property

    Private ReadOnly Property IOTDP_ArrHigh() As Single() Implements IOTDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property

    Private ReadOnly Property IOTDP_ArrLow() As Single() Implements IOTDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property

    Private ReadOnly Property IOTDP_ArrOpen() As Single() Implements IOTDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property

    Private ReadOnly Property IOTDP_ArrVolume() As Single() Implements IOTDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property

    Private ReadOnly Property IOTDP_ArrOpenInt() As Single() Implements IOTDP.ArrOpenInt
        Get
            Return ArrOpenInt
        End Get
    End Property

    ''' <summary>
    ''' Both directions forward, so setting the interface's ProfitData stores it in the inherited
    ''' property.
    ''' </summary>
    Private Property IOTDP_ProfitData() As IProfitData Implements IOTDP.ProfitData
        Get
            Return ProfitData
        End Get
        Set(ByVal value As IProfitData)
            ProfitData = value
        End Set
    End Property

    ''' <summary>
    ''' Per-record interface reads such as Close, High, Low, Open, Volume and OpenInt go to the
    ''' inherited indexed accessors with the same record index.
    ''' </summary>
    Private ReadOnly Property _Close(ByVal nRec As Integer) As Single Implements IOTDP.Close
        Get
            Return Close(nRec)
        End Get
    End Property

    Private ReadOnly Property IOTDP_Compression() As Short Implements IOTDP.Compression
        Get
            Return Compression
        End Get
    End Property

    Private ReadOnly Property IOTDP_Country() As String Implements IOTDP.Country
        Get
            Return Country
        End Get
    End Property

    ''' <summary>
    ''' Date is a keyword, hence the brackets to call the inherited indexed Date member.
    ''' </summary>
    Private ReadOnly Property IOTDP_Date(ByVal nRec As Integer) As Date Implements IOTDP.Date
        Get
            Return [Date](nRec)
        End Get
    End Property

    Private ReadOnly Property IOTDP_Exchange() As String Implements IOTDP.Exchange
        Get
            Return Exchange
        End Get
    End Property

    Private ReadOnly Property IOTDP_TickSize() As Double Implements IOTDP.TickSize
        Get
            Return TickSize
        End Get
    End Property

    Private Function IOTDP_FindRecordByDate(ByVal dDate As Date) As Integer Implements IOTDP.FindRecordByDate
        Return FindRecordByDate(dDate)
    End Function

    ''' <summary>
    ''' CType converts the inherited GetDP result to IOTDP, throwing InvalidCastException when the
    ''' returned object does not implement it; GetDPEx below does the same.
    ''' </summary>
    Private Function IOTDP_GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDP
        Return CType(GetDP(nType, nPeriodicity, nCompression), IOTDP)
    End Function

    Private Function IOTDP_GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDPEx
        Return CType(GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression), IOTDP)
    End Function

    Private ReadOnly Property _High(ByVal nRec As Integer) As Single Implements IOTDP.High
        Get
            Return High(nRec)
        End Get
    End Property

    Private ReadOnly Property _Low(ByVal nRec As Integer) As Single Implements IOTDP.Low
        Get
            Return Low(nRec)
        End Get
    End Property

    Private ReadOnly Property IOTDP_Open(ByVal nRec As Integer) As Single Implements IOTDP.Open
        Get
            Return Open(nRec)
        End Get
    End Property

    Private ReadOnly Property IOTDP_Periodicity() As enuPeriodicity Implements IOTDP.Periodicity
        Get
            Return Periodicity
        End Get
    End Property

    Private ReadOnly Property IOTDP_Symbol() As String Implements IOTDP.Symbol
        Get
            Return Symbol
        End Get
    End Property

    Private ReadOnly Property IOTDP_SymbolType() As enuSymbolType Implements IOTDP.SymbolType
        Get
            Return SymbolType
        End Get
    End Property

    Private ReadOnly Property _Volume(ByVal nRec As Integer) As Single Implements IOTDP.Volume
        Get
            Return Volume(nRec)
        End Get
    End Property

    Private ReadOnly Property _OpenInt(ByVal nRec As Integer) As Single Implements IOTDP.OpenInt
        Get
            Return OpenInt(nRec)
        End Get
    End Property

    Private ReadOnly Property IOTDP_NumRec() As Integer Implements IOTDP.NumRec
        Get
            Return NumRec
        End Get
    End Property

    Private Sub IOTDP_AddCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.AddCalculation
        AddCalculation(CType(oCalculation, CCalculationsBase))
    End Sub

    Private Function IOTDP_GetCalculation(ByVal sIdentifier As String) As INSCalculations Implements IOTDP.GetCalculation
        Return GetCalculation(sIdentifier)
    End Function

    ''' <summary>
    ''' afParam stays ByRef through the wrapper, so changes an implementation makes to the array
    ''' reference reach the interface caller.
    ''' </summary>
    Private Function IOTDP_GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As INSCalculations Implements IOTDP.GetDPCalculation
        Return CType(GetDPCalculation(nType, nTerm, afParam), INSCalculations)
    End Function

    ''' <summary>
    ''' CType throws InvalidCastException unless the COT and seasonality objects derive from
    ''' CCOTCommodityDataBase and CSeasonalityBase; Nothing passes through.
    ''' </summary>
    Private Sub IOTDP_Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As IOTCOTCommodityData, ByVal oSeasonalityData As IOTSeasonalityData) Implements IOTDP.Initialize
        Initialize(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, nPeriodicity, nCompression, oTradePeriod, oDPMgr, CType(oCOTCmdtyData, CCOTCommodityDataBase), CType(oSeasonalityData, CSeasonalityBase))
    End Sub

    Private Sub IOTDP_RemoveCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.RemoveCalculation
        RemoveCalculation(CType(oCalculation, CCalculationsBase))
    End Sub

    ''' <summary>
    ''' Public, so besides serving IOTDP.Copy it can be called directly; it returns the abstract
    ''' Copy() result.
    ''' </summary>
    Public Function Copy2() As IOTDP Implements IOTDP.Copy
        Return Copy()
    End Function

    ''' <summary>
    ''' Interface entry for the Copy overload that takes a record count, forwarded unchanged.
    ''' </summary>
    Public Function Copy1(ByVal nNumRec As Integer) As IOTDP Implements IOTDP.Copy
        Return Copy(nNumRec)
    End Function
End Class
