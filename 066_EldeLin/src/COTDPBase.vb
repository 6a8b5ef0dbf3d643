''' <summary>
''' Base for bar data objects. It satisfies IOTDP through Private adapters that forward to members
''' of this class or of CNSDPBase, so subclasses implement only the MustOverride members below.
''' </summary>
Public MustInherit Class COTDPBase
    Inherits CNSDPBase
    Implements IOTDP

#Region "Methods you must implement in your subclass"
    ''' <summary>
    ''' Interface callers reach this subclass override directly through IOTDP.AddBar, with no
    ''' adapter in between, so bLastBar and every price value arrive exactly as the caller passed
    ''' them.
    ''' </summary>
    Public MustOverride Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean) Implements IOTDP.AddBar
    ''' <summary>
    ''' Every array is ByRef, so an implementation that reallocates or replaces an array hands the
    ''' new array back to the caller. nNumBars is passed alongside the arrays, and the arrays must
    ''' hold at least that many entries for it to be meaningful.
    ''' </summary>
    Public MustOverride Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer Implements IOTDP.AddBarsToDP
    ''' <summary>
    ''' This takes the concrete CCalculationsBase rather than INSCalculations, so it does not
    ''' implement IOTDP itself. Interface callers reach it through biAddCalculation, which converts
    ''' the argument first.
    ''' </summary>
    Public MustOverride Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
    ''' <summary>
    ''' CalculationExist and GetCalculation share the same string key. Only CalculationExist is
    ''' bound to IOTDP directly; GetCalculation is reached through biGetCalculation.
    ''' </summary>
    Public MustOverride Function CalculationExist(ByVal sIdentifier As String) As Boolean Implements IOTDP.CalculationExist
    ''' <summary>
    ''' ConvertDateToTBO and ConvertTBOToDate are a pair. Both take the same periodicity and
    ''' compression, so implementations should round-trip a bar's value under matching arguments.
    ''' </summary>
    Public MustOverride Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer Implements IOTDP.ConvertDateToTBO
    ''' <summary>
    ''' The lTBO argument uses the same Integer type as TBO and the elements of ArrTBO, so values
    ''' read from those members can be passed here without conversion.
    ''' </summary>
    Public MustOverride Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTDP.ConvertTBOToDate
    ''' <summary>
    ''' Dirty has no setter here or through IOTDP, so only the subclass decides when the flag
    ''' changes.
    ''' </summary>
    Public MustOverride ReadOnly Property Dirty() As Boolean Implements IOTDP.Dirty
    ''' <summary>
    ''' This returns IOTDP rather than COTDPBase, so a caller needing class-only members such as
    ''' ProcessDP must cast the copy back.
    ''' </summary>
    Public MustOverride Function Copy() As IOTDP
    ''' <summary>
    ''' This overload takes a record count. The IOTDP Copy overloads reach both versions through
    ''' Copy2 and Copy1.
    ''' </summary>
    Public MustOverride Function Copy(ByVal nNumRec As Integer) As IOTDP
    ''' <summary>
    ''' MustOverride Overrides replaces the CNSDPBase member and forces each subclass to supply it.
    ''' Reads through a CNSDPBase reference and through IOTDP therefore reach the same
    ''' implementation, and TBO, TradePeriodPC and LastUpdated follow the same pattern.
    ''' </summary>
    Public MustOverride Overrides ReadOnly Property ArrTBO() As Integer() Implements IOTDP.ArrTBO
    ''' <summary>
    ''' This is bound to IOTDP directly, while FindRecordByDate goes through an adapter to the
    ''' inherited CNSDPBase member.
    ''' </summary>
    Public MustOverride Function FindRecordByTBO(ByVal lTBO As Integer) As Integer Implements IOTDP.FindRecordByTBO
    Public MustOverride Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
    ''' <summary>
    ''' afParam is ByRef, and biGetDPCalculation passes it through unchanged, so an implementation
    ''' that replaces the array also replaces the interface caller's array.
    ''' </summary>
    Public MustOverride Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
    ''' <summary>
    ''' Callers going through IOTDP.Initialize always get bSetTradePeriodDP = True. Only direct
    ''' callers of this overload can pass False.
    ''' </summary>
    Public MustOverride Sub Initialize(ByVal sSymbol As String, _
                 ByVal sCountry As String, _
                 ByVal sExchange As String, _
                 ByVal nSymbolType As enuSymbolType, _
                 ByVal dTickSize As Double, _
                 ByVal oTimeframe As IPeriod, _
                 ByVal oTradePeriod As INSTradePeriodPC, _
                 ByVal oDPMgr As IOTDPMgr, _
                 ByVal oCOTCmdtyData As CCOTCommodityDataBase, _
                 ByVal oSeasonalityData As CSeasonalityBase, _
                 ByVal bSetTradePeriodDP As Boolean)
    ''' <summary>
    ''' Like AddCalculation, this takes the concrete class. biRemoveCalculation converts the
    ''' INSCalculations argument before calling it, so a non-CCalculationsBase object fails at that
    ''' conversion.
    ''' </summary>
    Public MustOverride Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
    ''' <summary>
    ''' bIncludeNative passes straight from IOTDP callers with no adapter, so its handling is
    ''' entirely up to the subclass.
    ''' </summary>
    Public MustOverride Sub RemoveCalculations(ByVal bIncludeNative As Boolean) Implements IOTDP.RemoveCalculations
    ''' <summary>
    ''' TBO is read-write per record index. Overriding it here means CNSDPBase code that reads TBO
    ''' sees the subclass values.
    ''' </summary>
    Public MustOverride Overrides Property TBO(ByVal nRec As Integer) As Integer Implements IOTDP.TBO
    Public MustOverride Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC Implements IOTDP.TradePeriodPC
    ''' <summary>
    ''' lStartRec is passed unchanged from IOTDP callers.
    ''' </summary>
    Public MustOverride Sub UpdateCalculations(ByVal lStartRec As Integer) Implements IOTDP.UpdateCalculations
    ''' <summary>
    ''' The array is ByRef, so the implementation may keep, copy or replace it, and a replacement
    ''' becomes visible to the caller.
    ''' </summary>
    Public MustOverride Sub SetArrTBO(ByRef alTBO() As Integer) Implements IOTDP.SetArrTBO
    Public MustOverride Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date) Implements IOTDP.SetDate
    Public MustOverride Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single) Implements IOTDP.SetPrice
    ''' <summary>
    ''' lNumRec accompanies seven ByRef arrays, matching the array set of AddBarsToDP except for the
    ''' leading count and its two flags.
    ''' </summary>
    Public MustOverride Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single) Implements IOTDP.SetPriceArr
    Public MustOverride Sub SetNumRec(ByVal lNumRec As Integer) Implements IOTDP.SetNumRec
    ''' <summary>
    ''' ProcessDP is not bound to IOTDP, so only code holding a class reference can call it.
    ''' </summary>
    Public MustOverride Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
    ''' <summary>
    ''' COTCmdtyData and SeasonalityData return the same concrete types that the Initialize overload
    ''' accepts, and neither is exposed through IOTDP.
    ''' </summary>
    Public MustOverride Function COTCmdtyData() As CCOTCommodityDataBase
    Public MustOverride Function SeasonalityData() As CSeasonalityBase
    Public MustOverride Function GetSymbolObject() As INSSymbol Implements IOTDP.GetSymbolObject
    Public MustOverride Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IOTDP.SetSymbol
    Public MustOverride Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
    Public MustOverride Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer Implements IOTDP.GetPivotPointForDate
    ''' <summary>
    ''' The manager is supplied through Initialize, but reading it back is available only on the
    ''' class, not through IOTDP.
    ''' </summary>
    Public MustOverride Function GetDPMgr() As IOTDPMgr
    Public MustOverride Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
    ''' <summary>
    ''' ReduceDataByEndDate and ReduceDataByStartDate each report their outcome as a Boolean and are
    ''' not reachable through IOTDP.
    ''' </summary>
    Public MustOverride Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
    Public MustOverride Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
    ''' <summary>
    ''' CreateChildDP and CreateAlignedDP return CNSDPBase rather than IOTDP, and neither is part of
    ''' the IOTDP contract.
    ''' </summary>
    Public MustOverride Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
    Public MustOverride Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMode As enuHigherTimeframesMethod) As CNSDPBase
    ''' <summary>
    ''' InitialSize is read-write through IOTDP as well as on the class.
    ''' </summary>
    Public MustOverride Property InitialSize() As Integer Implements IOTDP.InitialSize
    Public MustOverride Overrides ReadOnly Property LastUpdated() As Date Implements IOTDP.LastUpdated
#End Region

    ' Public Properties
#Region "Interfaces' Methods & Properties"
    ' IOTDP properties
    Private ReadOnly Property biArrClose() As Single() Implements IOTDP.ArrClose
        Get
            ' Forwards to the inherited ArrClose. Every bi* adapter in this region is Private, so
            ' it is reachable only through an IOTDP reference and never by name on the class.
            Return ArrClose()
        End Get
    End Property

    ''' <summary>
    ''' Like biArrClose, this and the other array adapters below return whatever the inherited
    ''' property returns, with no copy made here.
    ''' </summary>
    Private ReadOnly Property biArrDate() As Date() Implements IOTDP.ArrDate
        Get
            Return ArrDate()
        End Get
    End Property

    Private ReadOnly Property biArrHigh() As Single() Implements IOTDP.ArrHigh
        Get
            Return ArrHigh()
        End Get
    End Property

    Private ReadOnly Property biArrLow() As Single() Implements IOTDP.ArrLow
        Get
            Return ArrLow()
        End Get
    End Property

    Private ReadOnly Property biArrOpen() As Single() Implements IOTDP.ArrOpen
        Get
            Return ArrOpen()
        End Get
    End Property

    Private ReadOnly Property biArrVolume() As Single() Implements IOTDP.ArrVolume
        Get
            Return ArrVolume()
        End Get
    End Property

    Private ReadOnly Property biArrOpenInt() As Single() Implements IOTDP.ArrOpenInt
        Get
            ' This is called without parentheses, which Visual Basic treats the same as
            ' ArrOpenInt() for a parameterless property.
            Return ArrOpenInt
        End Get
    End Property

    Private Property biProfitData() As IProfitData Implements IOTDP.ProfitData
        Get
            ' MyBase binds to CNSDPBase.ProfitData without virtual dispatch, so a subclass
            ' override of ProfitData is bypassed when the value is read or set through IOTDP.
            Return MyBase.ProfitData
        End Get
        Set(ByVal Value As IProfitData)
            ' The setter also goes through MyBase, so both directions of IOTDP.ProfitData use the
            ' CNSDPBase implementation.
            MyBase.ProfitData = Value
        End Set
    End Property

    ''' <summary>
    ''' nRec is forwarded unchanged to the inherited per-record property, so the valid range and
    ''' out-of-range behaviour are those of Close. The High, Low, Open, Volume and OpenInt adapters
    ''' follow the same rule.
    ''' </summary>
    Private ReadOnly Property biClose(ByVal nRec As Integer) As Single Implements IOTDP.Close
        Get
            Return Close(nRec)
        End Get
    End Property

    Private ReadOnly Property biCompression() As Short Implements IOTDP.Compression
        Get
            Return Compression
        End Get
    End Property

    Private ReadOnly Property biCountry() As String Implements IOTDP.Country
        Get
            Return Country
        End Get
    End Property

    Private ReadOnly Property biDate(ByVal nRec As Integer) As Date Implements IOTDP.[Date]
        Get
            ' The brackets are required because Date is a Visual Basic keyword. Without them this
            ' would not name the inherited property.
            Return [Date](nRec)
        End Get
    End Property

    Private ReadOnly Property biExchange() As String Implements IOTDP.Exchange
        Get
            Return Exchange
        End Get
    End Property

    ''' <summary>
    ''' TickSize stays a Double through the interface, matching the dTickSize argument of
    ''' Initialize.
    ''' </summary>
    Private ReadOnly Property biTickSize() As Double Implements IOTDP.TickSize
        Get
            Return TickSize
        End Get
    End Property

    ' Functions
    Private Function biFindRecordByDate(ByVal dDate As Date) As Integer Implements IOTDP.FindRecordByDate
        ' Unlike FindRecordByTBO, this resolves to the inherited CNSDPBase member, so a subclass
        ' changes it only by overriding it there.
        Return FindRecordByDate(dDate)
    End Function

    Private Function biGetDP(ByVal nType As enuDPConfirmation, _
                 ByVal nPeriodicity As enuPeriodicity, _
                 ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDP
        ' The GetDP, GetDPEx and GetDPExEx adapters pass their arguments through unchanged.
        ' GetDPExEx adds only bKeepReference.
        Return GetDP(nType, nPeriodicity, nCompression)
    End Function

    ''' <summary>
    ''' The symbol, country, exchange and symbol type identify another data object. Those values and
    ''' the periodicity are forwarded as given.
    ''' </summary>
    Private Function biGetDPEx(ByVal sSymbol As String, _
                   ByVal sCountry As String, _
                   ByVal sExchange As String, _
                   ByVal nSymbolType As enuSymbolType, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short) As IOTDP Implements IOTDP.GetDPEx
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function

    Private Function biGetDPExEx(ByVal sSymbol As String, _
                     ByVal sCountry As String, _
                     ByVal sExchange As String, _
                     ByVal nSymbolType As enuSymbolType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short, _
                     ByVal bKeepReference As Boolean) As IOTDP Implements IOTDP.GetDPExEx
        Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, bKeepReference)
    End Function

    ''' <summary>
    ''' Per-record adapters add no bounds check of their own.
    ''' </summary>
    Private ReadOnly Property biHigh(ByVal nRec As Integer) As Single Implements IOTDP.High
        Get
            Return High(nRec)
        End Get
    End Property

    Private ReadOnly Property biLow(ByVal nRec As Integer) As Single Implements IOTDP.Low
        Get
            Return Low(nRec)
        End Get
    End Property

    Private ReadOnly Property biOpen(ByVal nRec As Integer) As Single Implements IOTDP.Open
        Get
            Return Open(nRec)
        End Get
    End Property

    Private ReadOnly Property biPeriodicity() As enuPeriodicity Implements IOTDP.Periodicity
        Get
            Return Periodicity
        End Get
    End Property

    Private ReadOnly Property biSymbol() As String Implements IOTDP.Symbol
        Get
            Return Symbol
        End Get
    End Property

    Private ReadOnly Property biSymbolType() As enuSymbolType Implements IOTDP.SymbolType
        Get
            Return SymbolType
        End Get
    End Property

    Private ReadOnly Property biVolume(ByVal nRec As Integer) As Single Implements IOTDP.Volume
        Get
            Return Volume(nRec)
        End Get
    End Property

    Private ReadOnly Property biOpenInt(ByVal nRec As Integer) As Single Implements IOTDP.OpenInt
        Get
            Return OpenInt(nRec)
        End Get
    End Property

    ' INSDP Methods & Properties
    Private ReadOnly Property biNumRec() As Integer Implements IOTDP.NumRec
        Get
            ' NumRec comes from the inherited member, while SetNumRec is supplied by the subclass,
            ' so the two stay consistent only if the subclass updates the inherited count.
            Return NumRec
        End Get
    End Property

    Private Sub biAddCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.AddCalculation
        ' The INSCalculations argument is converted to CCalculationsBase on the way through. An
        ' object that is not a CCalculationsBase raises InvalidCastException here.
        AddCalculation(oCalculation)
    End Sub

    ''' <summary>
    ''' The concrete CCalculationsBase result is returned through IOTDP as INSCalculations.
    ''' </summary>
    Private Function biGetCalculation(ByVal sIdentifier As String) As INSCalculations Implements IOTDP.GetCalculation
        Return GetCalculation(sIdentifier)
    End Function

    ''' <summary>
    ''' The term and type enums are forwarded unchanged, along with the ByRef parameter array.
    ''' </summary>
    Private Function biGetDPCalculation(ByVal nType As enuDPCalculationType, _
                            ByVal nTerm As enuTerm, _
                            ByRef afParam() As Single) As INSCalculations Implements IOTDP.GetDPCalculation
        Return GetDPCalculation(nType, nTerm, afParam)
    End Function

    Private Sub biInitialize(ByVal sSymbol As String, _
                 ByVal sCountry As String, _
                 ByVal sExchange As String, _
                 ByVal nSymbolType As enuSymbolType, _
                 ByVal dTickSize As Double, _
                 ByVal oTimeframe As IPeriod, _
                 ByVal oTradePeriod As INSTradePeriodPC, _
                 ByVal oDPMgr As IOTDPMgr, _
                 ByVal oCOTCmdtyData As IOTCOTCommodityData, _
                 ByVal oSeasonalityData As IOTSeasonalityData) Implements IOTDP.Initialize
        ' The COT and seasonality arguments are converted from their interfaces to
        ' CCOTCommodityDataBase and CSeasonalityBase, so they must be instances of those classes.
        ' The trailing True sets bSetTradePeriodDP for every interface caller.
        Initialize(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, oTimeframe, oTradePeriod, oDPMgr, oCOTCmdtyData, oSeasonalityData, True)
    End Sub

    ''' <summary>
    ''' The argument is converted to CCalculationsBase on the way through, so an object of another
    ''' class raises InvalidCastException here.
    ''' </summary>
    Private Sub biRemoveCalculation(ByVal oCalculation As INSCalculations) Implements IOTDP.RemoveCalculation
        RemoveCalculation(oCalculation)
    End Sub

    ''' <summary>
    ''' Copy2 and Copy1 are Public and implement the two IOTDP.Copy overloads. They cannot be named
    ''' Copy because those signatures belong to the MustOverride members.
    ''' </summary>
    Public Function Copy2() As IOTDP Implements IOTDP.Copy
        ' Copy() here resolves to the MustOverride member rather than back to Copy2, because the
        ' names differ, so there is no recursion.
        Return Copy()
    End Function

    ''' <summary>
    ''' nNumRec passes through unchanged to the subclass's Copy overload.
    ''' </summary>
    Public Function Copy1(ByVal nNumRec As Integer) As IOTDP Implements IOTDP.Copy
        Return Copy(nNumRec)
    End Function

#End Region

    ''' <summary>
    ''' Both the field selector and nQuartersBack are forwarded to the inherited member, and the
    ''' returned array comes back as is.
    ''' </summary>
    Private Function biArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single() Implements IOTDP.ArrFundamentalsSingle
        Return ArrFundamentalsSingle(nFundamental, nQuartersBack)
    End Function

End Class
