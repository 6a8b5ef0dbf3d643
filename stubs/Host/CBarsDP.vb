''' <summary>
''' The host's data provider for one symbol: daily bars read from a CSV file with the columns
''' Date,Open,High,Low,Close,Volume[,OpenInt] (a header line is allowed). The symbol is the file
''' name. Like the host's own provider it is a COTDPBase, which plug-ins may cast to. Other
''' symbols, periods and data the file does not hold are not found (Nothing) or not supplied
''' (NotSupportedException); the bars are read-only.
''' </summary>
Public Class CBarsDP
    Inherits COTDPBase

    Private msSymbol As String
    Private madDate() As Date
    Private mafOpen() As Single
    Private mafHigh() As Single
    Private mafLow() As Single
    Private mafClose() As Single
    Private mafVolume() As Single
    Private mafOpenInt() As Single
    Private manTBO() As Integer
    Private moPeriod As IPeriod = New OSUtility.CPeriod(enuPeriodicity.enuPeriodDaily, 1)
    Private ReadOnly moATR As New Dictionary(Of Integer, Single())
    Private moTradePeriod As CBarsTradePeriod

    Public Shared Function FromCsv(ByVal sPath As String) As CBarsDP
        If Not File.Exists(sPath) Then Throw New HostException("bars file not found: " & sPath)
        Dim oDP As New CBarsDP()
        Dim aoBars As New List(Of String())
        Dim nLine As Integer = 0

        For Each sLine As String In File.ReadAllLines(sPath)
            nLine += 1
            If sLine.Trim() = "" Then Continue For
            Dim asField() As String = sLine.Split(","c)
            If nLine = 1 AndAlso asField(0).Trim().ToLowerInvariant() = "date" Then Continue For
            If asField.Length < 6 Then Throw New HostException(sPath & " line " & nLine & ": expected Date,Open,High,Low,Close,Volume[,OpenInt]")
            aoBars.Add(asField)
        Next
        If aoBars.Count = 0 Then Throw New HostException(sPath & " holds no bars")

        Dim nNum As Integer = aoBars.Count
        ReDim oDP.madDate(nNum - 1), oDP.mafOpen(nNum - 1), oDP.mafHigh(nNum - 1), oDP.mafLow(nNum - 1), oDP.mafClose(nNum - 1)
        ReDim oDP.mafVolume(nNum - 1), oDP.mafOpenInt(nNum - 1), oDP.manTBO(nNum - 1)
        For nRec As Integer = 0 To nNum - 1
            Dim asField() As String = aoBars(nRec)
            Try
                oDP.madDate(nRec) = Date.Parse(asField(0).Trim(), CultureInfo.InvariantCulture)
                oDP.mafOpen(nRec) = Single.Parse(asField(1), CultureInfo.InvariantCulture)
                oDP.mafHigh(nRec) = Single.Parse(asField(2), CultureInfo.InvariantCulture)
                oDP.mafLow(nRec) = Single.Parse(asField(3), CultureInfo.InvariantCulture)
                oDP.mafClose(nRec) = Single.Parse(asField(4), CultureInfo.InvariantCulture)
                oDP.mafVolume(nRec) = Single.Parse(asField(5), CultureInfo.InvariantCulture)
                If asField.Length > 6 Then oDP.mafOpenInt(nRec) = Single.Parse(asField(6), CultureInfo.InvariantCulture)
            Catch ex As FormatException
                Throw New HostException(sPath & " bar " & (nRec + 1) & ": " & ex.Message)
            End Try
            If nRec > 0 AndAlso oDP.madDate(nRec) <= oDP.madDate(nRec - 1) Then Throw New HostException(sPath & " bar " & (nRec + 1) & ": dates must ascend")
            oDP.manTBO(nRec) = nRec
        Next
        oDP.msSymbol = Path.GetFileNameWithoutExtension(sPath)
        oDP.MarketDate = oDP.madDate(nNum - 1)
        oDP.InitialSize = nNum
        oDP.moTradePeriod = New CBarsTradePeriod(oDP)
        Return oDP
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Return msSymbol
        End Get
    End Property
    Public Overrides ReadOnly Property Country() As String
        Get
            Return ""
        End Get
    End Property
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Return ""
        End Get
    End Property
    Public Overrides ReadOnly Property SymbolType() As enuSymbolType
        Get
            Return enuSymbolType.enuSymbolTypeStock
        End Get
    End Property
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
            Return moPeriod
        End Get
    End Property
    Public Overrides ReadOnly Property TickSize() As Double
        Get
            Return 0.01
        End Get
    End Property
    Public Overrides ReadOnly Property OHLC() As Boolean
        Get
            Return True
        End Get
    End Property
    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Return madDate.Length
        End Get
    End Property

    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Return mafOpen(nRec)
        End Get
    End Property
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
            Return mafOpenInt(nRec)
        End Get
    End Property
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Return madDate(nRec)
        End Get
    End Property
    ''' <summary>
    ''' A daily bar closes on its own date.
    ''' </summary>
    Public Overrides ReadOnly Property CloseDate(ByVal nRec As Integer) As Date
        Get
            Return madDate(nRec)
        End Get
    End Property

    ''' <summary>
    ''' The 14-bar average true range, as the host's provider gives it.
    ''' </summary>
    Public Overrides ReadOnly Property ATR(ByVal nRec As Integer) As Single
        Get
            Return ATREx(nRec, 14)
        End Get
    End Property
    ''' <summary>
    ''' Wilder's average true range over lPeriods bars, from OSIndi's indicator library.
    ''' </summary>
    Public Overrides ReadOnly Property ATREx(ByVal nRec As Integer, ByVal lPeriods As Integer) As Single
        Get
            Dim afATR() As Single = Nothing
            If Not moATR.TryGetValue(lPeriods, afATR) Then
                ReDim afATR(NumRec - 1)
                Call New OSIndi.CIndicatorLib().indWildersVolatility(0, NumRec, mafHigh, mafLow, mafClose, lPeriods, afATR)
                moATR(lPeriods) = afATR
            End If
            Return afATR(nRec)
        End Get
    End Property

    Public Overrides Function ArrOpen() As Single()
        Return mafOpen
    End Function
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
        Return madDate
    End Function
    Public Overrides ReadOnly Property ArrOpenInt() As Single()
        Get
            Return mafOpenInt
        End Get
    End Property

    ''' <summary>
    ''' One bar per time offset: the offset of a bar is its record number.
    ''' </summary>
    Public Overrides ReadOnly Property ArrTBO() As Integer()
        Get
            Return manTBO
        End Get
    End Property
    Public Overrides Property TBO(ByVal nRec As Integer) As Integer
        Get
            Return manTBO(nRec)
        End Get
        Set(ByVal Value As Integer)
            manTBO(nRec) = Value
        End Set
    End Property

    Public Overrides ReadOnly Property LastUpdated() As Date
        Get
            Return madDate(NumRec - 1)
        End Get
    End Property

    ''' <summary>
    ''' The record of dDate, else of the last earlier bar; -1 before the first bar.
    ''' </summary>
    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Dim nRec As Integer = Array.BinarySearch(madDate, dDate)
        Return If(nRec >= 0, nRec, (Not nRec) - 1)
    End Function
    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
        Return FindRecordByDate(dDate)
    End Function

    ''' <summary>
    ''' The host holds one symbol in one period: asking for that gives this provider; another
    ''' period, symbol, index or sector is not found (Nothing).
    ''' </summary>
    Public Overrides Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Return If(nType = enuDPConfirmation.enuDPConfirmationTimeFrame AndAlso nPeriodicity = Periodicity AndAlso nCompression = Compression, Me, Nothing)
    End Function
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        Return If(String.Compare(sSymbol, msSymbol, True) = 0, GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression), Nothing)
    End Function
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bKeepReference As Boolean) As CNSDPBase
        Return GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression)
    End Function

    Public Overrides ReadOnly Property TradePeriodPC() As INSTradePeriodPC
        Get
            Return moTradePeriod
        End Get
    End Property
    ''' <summary>
    ''' The trade calendar of the bars' own period; other periods are not supplied.
    ''' </summary>
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            If nPeriodicity <> Periodicity OrElse nCompression <> Compression Then Throw New NotSupportedException("the host stand-in holds daily bars only")
            Return moTradePeriod
        End Get
    End Property

    Public Overrides Property OptionData() As IOptionable
    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Property MarketDate() As Date
    Public Overrides Property IsPairTrader() As Boolean
    Public Overrides Property SpreadOperation() As enuSpreadOperation
    Public Overrides Property PairDP1() As IOTDP
    Public Overrides Property PairDP2() As IOTDP
    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException("a bars file holds no pair")
        End Get
    End Property
    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            Throw New NotSupportedException("a bars file holds no pair")
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight1(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException("a bars file holds no pair")
        End Get
    End Property
    Public Overrides ReadOnly Property PairWeight2(ByVal nRec As Integer) As Single
        Get
            Throw New NotSupportedException("a bars file holds no pair")
        End Get
    End Property
    Public Overrides Function ArrPairRatio() As Single()
        Throw New NotSupportedException("a bars file holds no pair")
    End Function
    Public Overrides Function ArrFundamentalsSingle(ByVal nFundamental As enuFundamentalHistoricalField, ByVal nQuartersBack As Integer) As Single()
        Throw New NotSupportedException("a bars file holds no fundamentals")
    End Function
    Public Overrides Function ArrFundamentalsDate(ByVal nFundamental As enuFundamentalHistoricalField) As Date()
        Throw New NotSupportedException("a bars file holds no fundamentals")
    End Function

#Region "COTDPBase"
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides Property InitialSize() As Integer
    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Return If(lTBO >= 0 AndAlso lTBO < NumRec, lTBO, -1)
    End Function
    Public Overrides Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Return moTradePeriod.ConvertDateToTBO(dDate)
    End Function
    Public Overrides Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Return moTradePeriod.ConvertTBOToDate(lTBO)
    End Function

    ''' <summary>
    ''' Calculations attached to the bars, by UniqueID, as the host's provider keeps them; each is
    ''' calculated over all bars when it is attached.
    ''' </summary>
    Private ReadOnly moCalculations As New Dictionary(Of String, CCalculationsBase)

    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Return moCalculations.ContainsKey(sIdentifier)
    End Function
    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As CCalculationsBase
        Dim oCalculation As CCalculationsBase = Nothing
        moCalculations.TryGetValue(sIdentifier, oCalculation)
        Return oCalculation
    End Function
    ''' <summary>
    ''' The bars never change after they are read, so there is nothing to update.
    ''' </summary>
    Public Overrides Sub UpdateCalculations(ByVal lStartRec As Integer)
    End Sub
    ''' <summary>
    ''' OSIndi's calculation of that type, term and parameters (its defaults where afParam is
    ''' Nothing); made and attached on first use, the attached one afterwards. Nothing for a type
    ''' with no calculation.
    ''' </summary>
    Public Overrides Function GetDPCalculation(ByVal nType As enuDPCalculationType, ByVal nTerm As enuTerm, ByRef afParam() As Single) As CCalculationsBase
        Dim oCalculation As CCalculationsBase
        Select Case nType
            Case enuDPCalculationType.enuDPCalculationTypeVolatility : oCalculation = New OSIndi.CCalc_DPVolatility()
            Case enuDPCalculationType.enuDPCalculationTypeTrendLines : oCalculation = New OSIndi.CCalc_DPTrendLines()
            Case enuDPCalculationType.enuDPCalculationTypePivotPoints : oCalculation = New OSIndi.CCalc_DPZigZags()
            Case enuDPCalculationType.enuDPCalculationTypeMedian : oCalculation = New OSIndi.CCalc_DPMedian()
            Case enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg : oCalculation = New OSIndi.CCalc_SimpleMovAvg()
            Case enuDPCalculationType.enuDPCalculationTypeCOTNetLongData : oCalculation = New OSIndi.CCalc_DPCOTData()
            Case enuDPCalculationType.enuDPCalculationTypePointAndFigure : oCalculation = New OSIndi.CCalc_PointAndFigure()
            Case enuDPCalculationType.enuDPCalculationSWLevels : oCalculation = New OSIndi.CCalc_DPSWLevels()
            Case enuDPCalculationType.enuDPCalculationEquityCurve : oCalculation = New OSIndi.CCalc_EquityCurve()
            Case enuDPCalculationType.enuDPCalculationOptionPLCurve : oCalculation = New OSIndi.CCalc_OptionP_LCurves()
            Case enuDPCalculationType.enuDPCalculationWildersPivots : oCalculation = New OSIndi.CCalc_WildersPivots()
            Case enuDPCalculationType.enuDPCalculationDynamicTarget : oCalculation = New OSIndi.CCalc_DynamicTarget()
            Case Else : Return Nothing
        End Select
        oCalculation.Term = nTerm
        If afParam IsNot Nothing Then
            For nParam As Integer = 0 To oCalculation.NumParameters - 1
                oCalculation.ParameterValue(nParam) = afParam(nParam)
            Next
        End If
        If Not moCalculations.ContainsKey(oCalculation.UniqueID) Then AddCalculation(oCalculation)
        Return moCalculations(oCalculation.UniqueID)
    End Function
    Public Overrides Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
        moCalculations.Add(oCalculation.UniqueID, oCalculation)
        oCalculation.Calculate(Me, 0)
    End Sub
    Public Overrides Sub RemoveCalculation(ByVal oCalculation As CCalculationsBase)
        moCalculations.Remove(oCalculation.UniqueID)
    End Sub
    Public Overrides Sub RemoveCalculations(ByVal bIncludeNative As Boolean)
        moCalculations.Clear()
    End Sub

    ''' <summary>
    ''' A bars file holds no COT or seasonality data.
    ''' </summary>
    Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
        Return Nothing
    End Function
    Public Overrides Function SeasonalityData() As CSeasonalityBase
        Return Nothing
    End Function

    Public Overrides Function GetSymbolObject() As INSSymbol
        Throw New NotSupportedException("the host stand-in has no symbol database")
    End Function
    Public Overrides Function GetDPMgr() As IOTDPMgr
        Throw New NotSupportedException("the host stand-in has no data provider manager")
    End Function
    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
        Throw New NotSupportedException("the host stand-in supplies no pivot points")
    End Function
    Public Overrides Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
        Throw New NotSupportedException("the host stand-in holds daily bars only")
    End Function
    Public Overrides Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMode As enuHigherTimeframesMethod) As CNSDPBase
        Throw New NotSupportedException("the host stand-in holds daily bars only")
    End Function

    ' The bars are read from the file and not changed afterwards.
    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer
        Throw New NotSupportedException(READ_ONLY)
    End Function
    Public Overrides Function Copy() As IOTDP
        Throw New NotSupportedException(READ_ONLY)
    End Function
    Public Overrides Function Copy(ByVal nNumRec As Integer) As IOTDP
        Throw New NotSupportedException(READ_ONLY)
    End Function
    Public Overrides Sub SetArrTBO(ByRef alTBO() As Integer)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub SetDate(ByVal nRec As Integer, ByRef dDate As Date)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub SetPrice(ByVal nRec As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub SetPriceArr(ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub AdjustDPDataWithPriceModifier(ByVal fPriceModifier As Single)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Function ReduceDataByEndDate(ByVal dEndDate As Date) As Boolean
        Throw New NotSupportedException(READ_ONLY)
    End Function
    Public Overrides Function ReduceDataByStartDate(ByVal dStartDate As Date) As Boolean
        Throw New NotSupportedException(READ_ONLY)
    End Function
    Private Const READ_ONLY As String = "the host stand-in's bars are read from the file only"
#End Region

End Class
