''' <summary>
''' The host's data provider for one symbol: bars read from a CSV file with the columns
''' Date[,Time],Open,High,Low,Close,Volume[,OpenInt] (a header line is allowed; the time may also
''' stand in the date field). The symbol is the file name, and the periodicity is read from the
''' bars: minutes when a bar has a time of day (the compression is the shortest step between two
''' bars of one day), else daily, weekly or monthly by the shortest step between bars. Like the
''' host's own provider it is a COTDPBase, which plug-ins may cast to. Longer timeframes of the
''' symbol are built from its bars (each bar stamped with the time of its first bar); other
''' symbols are read from SYMBOL.csv beside the bars file and a pair's second leg from
''' NAME.pair.csv. Data the files do not hold is not found (Nothing) or not supplied
''' (NotSupportedException); the bars are read-only. A provider the data provider manager creates
''' (CHostDPMgr.CreateDP) starts empty, and its caller fills it: SetSymbol, SetNumRec, AddBarsToDP.
''' </summary>
Public Class CBarsDP
    Inherits COTDPBase

    Private msSymbol As String
    Private madDate() As Date
    Private madCloseDate() As Date
    Private mafOpen() As Single
    Private mafHigh() As Single
    Private mafLow() As Single
    Private mafClose() As Single
    Private mafVolume() As Single
    Private mafOpenInt() As Single
    Private manTBO() As Integer
    Private mnPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
    Private mnCompression As Short = 1
    Private moPeriod As IPeriod
    Private ReadOnly moATR As New Dictionary(Of Integer, Single())
    Private moTradePeriod As CBarsTradePeriod
    ''' <summary>The bars read from the file, that the other timeframes are built from (Me for those).</summary>
    Private moBase As CBarsDP
    ''' <summary>The folder of the bars file, where other symbols' files are read.</summary>
    Private msFolder As String
    Private ReadOnly moTimeframes As New Dictionary(Of String, CBarsDP)
    Private ReadOnly moSymbols As New Dictionary(Of String, CBarsDP)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>The usual session of intraday bars: the earliest first and the latest last time of a day.</summary>
    Friend SessionOpenTime As TimeSpan
    Friend SessionCloseTime As TimeSpan
    ''' <summary>True for a provider CreateDP made, which its caller fills with bars.</summary>
    Private mbFillable As Boolean
    ''' <summary>The files beside the bars file (see CHostSymbolFacts, CHostSeasonality, CHostCOTData); kept by the base bars.</summary>
    Private moFacts As CHostSymbolFacts = CHostSymbolFacts.Stock
    Private moSeasonality As CSeasonalityBase
    Private moCOT As CCOTCommodityDataBase

    ''' <summary>An empty provider of sSymbol in oTimeframe, for the caller to fill.</summary>
    Friend Shared Function Empty(ByVal sSymbol As String, ByVal oTimeframe As IPeriod, ByVal sFolder As String) As CBarsDP
        Dim oDP As New CBarsDP()
        ReDim oDP.madDate(-1), oDP.mafOpen(-1), oDP.mafHigh(-1), oDP.mafLow(-1), oDP.mafClose(-1), oDP.mafVolume(-1), oDP.mafOpenInt(-1), oDP.manTBO(-1)
        oDP.madCloseDate = oDP.madDate
        oDP.msSymbol = sSymbol
        oDP.msFolder = sFolder
        oDP.moBase = oDP
        If oTimeframe IsNot Nothing Then
            oDP.mnPeriodicity = oTimeframe.Periodicity
            oDP.mnCompression = oTimeframe.Compression
        End If
        oDP.moPeriod = New OSUtility.CPeriod(oDP.mnPeriodicity, oDP.mnCompression)
        oDP.mbFillable = True
        Return oDP
    End Function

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
            ' A time column: no price holds a colon.
            If asField.Length > 1 AndAlso asField(1).Contains(":") Then asField = {asField(0).Trim() & " " & asField(1).Trim()}.Concat(asField.Skip(2)).ToArray()
            If asField.Length < 6 Then Throw New HostException(sPath & " line " & nLine & ": expected Date[,Time],Open,High,Low,Close,Volume[,OpenInt]")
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
        oDP.madCloseDate = oDP.madDate
        oDP.msSymbol = Path.GetFileNameWithoutExtension(sPath)
        oDP.msFolder = Path.GetDirectoryName(Path.GetFullPath(sPath))
        oDP.moBase = oDP
        oDP.SetPeriodFromBars()
        oDP.Ready()
        Dim sOptions As String = Path.Combine(oDP.msFolder, oDP.msSymbol & ".options.csv")
        If File.Exists(sOptions) Then oDP.OptionData = CHostOptionData.FromCsv(sOptions)
        Dim sBeside As String = Path.Combine(oDP.msFolder, oDP.msSymbol)
        If File.Exists(sBeside & ".symbol.txt") Then oDP.moFacts = CHostSymbolFacts.FromFile(sBeside & ".symbol.txt")
        If File.Exists(sBeside & ".seasonality.csv") Then oDP.moSeasonality = CHostSeasonality.FromCsv(sBeside & ".seasonality.csv", oDP.msSymbol)
        If File.Exists(sBeside & ".cot.csv") Then oDP.moCOT = CHostCOTData.FromCsv(sBeside & ".cot.csv", oDP.msSymbol)
        If File.Exists(sBeside & ".positions.csv") Then OSUtility.modUtilityMain.goBrokerManager = CHostBroker.Manager(oDP, sBeside & ".positions.csv")
        Dim sPair As String = Path.Combine(oDP.msFolder, oDP.msSymbol & ".pair.csv")
        If File.Exists(sPair) Then
            oDP.IsPairTrader = True
            oDP.SpreadOperation = enuSpreadOperation.DivisionAB
            oDP.PairDP1 = oDP
            oDP.PairDP2 = FromCsv(sPair)
        End If
        Return oDP
    End Function

    ''' <summary>
    ''' Minutes when a bar has a time of day, with the shortest step between two bars of one day
    ''' as compression; else monthly (steps of 20 days or more), weekly (4 or more) or daily.
    ''' </summary>
    Private Sub SetPeriodFromBars()
        Dim bIntraday As Boolean = madDate.Any(Function(d) d.TimeOfDay <> TimeSpan.Zero)
        Dim fStep As Double = Double.MaxValue
        For nRec As Integer = 1 To NumRec - 1
            If Not bIntraday OrElse madDate(nRec).Date = madDate(nRec - 1).Date Then fStep = Math.Min(fStep, (madDate(nRec) - madDate(nRec - 1)).TotalMinutes)
        Next
        If bIntraday Then
            mnPeriodicity = enuPeriodicity.enuPeriodMinutes
            mnCompression = CShort(If(fStep = Double.MaxValue, 1, Math.Max(1, Math.Round(fStep))))
            SessionOpenTime = madDate.Min(Function(d) d.TimeOfDay)
            SessionCloseTime = madDate.Max(Function(d) d.TimeOfDay)
        ElseIf fStep <> Double.MaxValue AndAlso fStep >= 20 * 1440 Then
            mnPeriodicity = enuPeriodicity.enuPeriodMonthly
        ElseIf fStep <> Double.MaxValue AndAlso fStep >= 4 * 1440 Then
            mnPeriodicity = enuPeriodicity.enuPeriodWeekly
        End If
    End Sub

    Private Sub Ready()
        moPeriod = New OSUtility.CPeriod(mnPeriodicity, mnCompression)
        MarketDate = madDate(NumRec - 1)
        InitialSize = NumRec
        moTradePeriod = New CBarsTradePeriod(Me)
    End Sub

    ''' <summary>
    ''' Where a bar of this timeframe starts: the c-minute step from the day's open, the day, the
    ''' Monday of the week, the first day of the month, quarter or year.
    ''' </summary>
    Friend Shared Function PeriodKey(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal tsDayOpen As TimeSpan) As Date
        Select Case nPeriodicity
            Case enuPeriodicity.enuPeriodMinutes
                Dim nStep As Integer = CInt(Math.Floor((dDate.TimeOfDay - tsDayOpen).TotalMinutes / nCompression))
                Return dDate.Date.Add(tsDayOpen).AddMinutes(nStep * nCompression)
            Case enuPeriodicity.enuPeriodDaily : Return dDate.Date
            Case enuPeriodicity.enuPeriodWeekly : Return dDate.Date.AddDays(-((CInt(dDate.DayOfWeek) + 6) Mod 7))
            Case enuPeriodicity.enuPeriodMonthly : Return New Date(dDate.Year, dDate.Month, 1)
            Case enuPeriodicity.enuPeriodQuarterly : Return New Date(dDate.Year, ((dDate.Month - 1) \ 3) * 3 + 1, 1)
            Case Else : Return New Date(dDate.Year, 1, 1)
        End Select
    End Function

    Private Shared ReadOnly manPeriodOrder() As enuPeriodicity = {enuPeriodicity.enuPeriodMinutes, enuPeriodicity.enuPeriodDaily, enuPeriodicity.enuPeriodWeekly,
        enuPeriodicity.enuPeriodMonthly, enuPeriodicity.enuPeriodQuarterly, enuPeriodicity.enuPeriodYearly}

    ''' <summary>
    ''' The bars of a timeframe as long as the file's or longer, built from the file's bars: open of
    ''' the first, highest high, lowest low, close of the last, volume summed; each stamped with its
    ''' first bar's time and closing at its last bar's. Nothing for a shorter timeframe, a minute
    ''' compression that is no multiple of the file's, or a timeframe the host does not build.
    ''' </summary>
    Private Function Timeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CBarsDP
        If nPeriodicity = mnPeriodicity AndAlso nCompression = mnCompression Then Return Me
        Dim nOrder As Integer = Array.IndexOf(manPeriodOrder, nPeriodicity)
        If nOrder < 0 OrElse nCompression < 1 OrElse nOrder < Array.IndexOf(manPeriodOrder, mnPeriodicity) Then Return Nothing
        If nPeriodicity = enuPeriodicity.enuPeriodMinutes AndAlso nCompression Mod mnCompression <> 0 Then Return Nothing
        If nPeriodicity = mnPeriodicity AndAlso nPeriodicity <> enuPeriodicity.enuPeriodMinutes AndAlso mnCompression <> 1 Then Return Nothing

        Dim sKey As String = nPeriodicity.ToString() & "/" & nCompression
        Dim oDP As CBarsDP = Nothing
        If moTimeframes.TryGetValue(sKey, oDP) Then Return oDP

        ' Each bar goes to the group of its period key; timeframes longer than minutes join nCompression keys.
        Dim anFirst As New List(Of Integer)
        Dim dLastKey As Date = Date.MinValue
        Dim nKeys As Integer = 0
        For nRec As Integer = 0 To NumRec - 1
            Dim dKey As Date = PeriodKey(madDate(nRec), nPeriodicity, If(nPeriodicity = enuPeriodicity.enuPeriodMinutes, nCompression, 1S), DayOpen(nRec))
            If nRec = 0 OrElse dKey <> dLastKey Then
                If nPeriodicity = enuPeriodicity.enuPeriodMinutes OrElse nKeys Mod nCompression = 0 Then anFirst.Add(nRec)
                nKeys += 1
                dLastKey = dKey
            End If
        Next
        anFirst.Add(NumRec)

        oDP = New CBarsDP()
        Dim nNum As Integer = anFirst.Count - 1
        ReDim oDP.madDate(nNum - 1), oDP.madCloseDate(nNum - 1), oDP.mafOpen(nNum - 1), oDP.mafHigh(nNum - 1), oDP.mafLow(nNum - 1), oDP.mafClose(nNum - 1)
        ReDim oDP.mafVolume(nNum - 1), oDP.mafOpenInt(nNum - 1), oDP.manTBO(nNum - 1)
        For nBar As Integer = 0 To nNum - 1
            Dim nFirst As Integer = anFirst(nBar)
            Dim nLast As Integer = anFirst(nBar + 1) - 1
            oDP.madDate(nBar) = madDate(nFirst)
            oDP.madCloseDate(nBar) = madCloseDate(nLast)
            oDP.mafOpen(nBar) = mafOpen(nFirst)
            oDP.mafHigh(nBar) = mafHigh(nFirst)
            oDP.mafLow(nBar) = mafLow(nFirst)
            For nRec As Integer = nFirst To nLast
                oDP.mafHigh(nBar) = Math.Max(oDP.mafHigh(nBar), mafHigh(nRec))
                oDP.mafLow(nBar) = Math.Min(oDP.mafLow(nBar), mafLow(nRec))
                oDP.mafVolume(nBar) += mafVolume(nRec)
            Next
            oDP.mafClose(nBar) = mafClose(nLast)
            oDP.mafOpenInt(nBar) = mafOpenInt(nLast)
            oDP.manTBO(nBar) = nBar
        Next
        oDP.msSymbol = msSymbol
        oDP.msFolder = msFolder
        oDP.moBase = Me
        oDP.mnPeriodicity = nPeriodicity
        oDP.mnCompression = nCompression
        oDP.SessionOpenTime = SessionOpenTime
        oDP.SessionCloseTime = SessionCloseTime
        oDP.Ready()
        moTimeframes(sKey) = oDP
        Return oDP
    End Function

    ''' <summary>The time of the first bar of nRec's day.</summary>
    Friend Function DayOpen(ByVal nRec As Integer) As TimeSpan
        Do While nRec > 0 AndAlso madDate(nRec - 1).Date = madDate(nRec).Date
            nRec -= 1
        Loop
        Return madDate(nRec).TimeOfDay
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
            Return moBase.moFacts.SymbolType
        End Get
    End Property
    ''' <summary>The symbol's type, margin and price factor (NAME.symbol.txt).</summary>
    Friend ReadOnly Property Facts() As CHostSymbolFacts
        Get
            Return moBase.moFacts
        End Get
    End Property
    Public Overrides ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Return mnPeriodicity
        End Get
    End Property
    Public Overrides ReadOnly Property Compression() As Short
        Get
            Return mnCompression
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
    ''' The date of bar nRec as run prints it, with the time on intraday bars.
    ''' </summary>
    Friend ReadOnly Property DateText(ByVal nRec As Integer) As String
        Get
            Return madDate(nRec).ToString(If(mnPeriodicity = enuPeriodicity.enuPeriodMinutes, "yyyy-MM-dd HH:mm", "yyyy-MM-dd"), CultureInfo.InvariantCulture)
        End Get
    End Property
    ''' <summary>
    ''' A bar of the file closes at its own time, a bar built from them at its last one's.
    ''' </summary>
    Public Overrides ReadOnly Property CloseDate(ByVal nRec As Integer) As Date
        Get
            Return madCloseDate(nRec)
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
    ''' The symbol's bars in another timeframe, built from the file's bars (see Timeframe); an
    ''' index, sector or group of the symbol is not found (Nothing).
    ''' </summary>
    Public Overrides Function GetDP(ByVal nType As enuDPConfirmation, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        If nPeriodicity = Periodicity AndAlso nCompression = Compression Then Return If(nType = enuDPConfirmation.enuDPConfirmationTimeFrame, Me, Nothing)
        Return If(nType = enuDPConfirmation.enuDPConfirmationTimeFrame, moBase.Timeframe(nPeriodicity, nCompression), Nothing)
    End Function
    ''' <summary>
    ''' Another symbol's bars, read from SYMBOL.csv beside the bars file, in the timeframe asked
    ''' for; Nothing where there is no such file or the timeframe cannot be built from it.
    ''' </summary>
    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase
        If String.Compare(sSymbol, msSymbol, True) = 0 Then Return GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression)
        Dim oDP As CBarsDP = Nothing
        If Not moBase.moSymbols.TryGetValue(sSymbol, oDP) Then
            Dim sPath As String = Path.Combine(msFolder, sSymbol & ".csv")
            If sSymbol.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 OrElse Not File.Exists(sPath) Then Return Nothing
            oDP = FromCsv(sPath)
            moBase.moSymbols(sSymbol) = oDP
        End If
        Return oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression)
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
    ''' The trade calendar of a timeframe: of these bars, or of the bars built from them for a
    ''' longer one. A shorter timeframe than the file's is not supplied.
    ''' </summary>
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            If nPeriodicity = Periodicity AndAlso nCompression = Compression Then Return moTradePeriod
            Dim oDP As CNSDPBase = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression)
            If oDP Is Nothing Then Throw New NotSupportedException("the bars of " & msSymbol & " are " & mnPeriodicity.ToString() & " " & mnCompression & "; " & nPeriodicity.ToString() & " " & nCompression & " cannot be built from them")
            Return oDP.TradePeriodPC
        End Get
    End Property

    ''' <summary>Set when NAME.options.csv stands beside the bars file NAME.csv (see CHostOptionData).</summary>
    Public Overrides Property OptionData() As IOptionable
    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Return OptionData IsNot Nothing
        End Get
    End Property
    Public Overrides Property MarketDate() As Date
    ''' <summary>
    ''' A pair chart: set when NAME.pair.csv stands beside the bars file NAME.csv; the bars are the
    ''' first leg, that file the second.
    ''' </summary>
    Public Overrides Property IsPairTrader() As Boolean
    Public Overrides Property SpreadOperation() As enuSpreadOperation
    Public Overrides Property PairDP1() As IOTDP
    Public Overrides Property PairDP2() As IOTDP
    ''' <summary>0 for a symbol that is no pair, as the engine's own data provider gives without legs.</summary>
    Public Overrides ReadOnly Property PairPrice1(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            If Not IsPairTrader Then Return 0
            Throw New NotSupportedException("the host gives no leg prices of a pair")
        End Get
    End Property
    Public Overrides ReadOnly Property PairPrice2(ByVal nPriceType As enuPrice, ByVal dDate As Date) As Single
        Get
            If Not IsPairTrader Then Return 0
            Throw New NotSupportedException("the host gives no leg prices of a pair")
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
    ''' <summary>
    ''' The first leg's close over the second leg's on the same date, per bar; 0 where the second
    ''' leg has no bar of that date.
    ''' </summary>
    Public Overrides Function ArrPairRatio() As Single()
        If Not IsPairTrader Then Throw New NotSupportedException("a bars file holds no pair")
        Dim afRatio(NumRec - 1) As Single
        For nRec As Integer = 0 To NumRec - 1
            Dim nRec2 As Integer = PairDP2.FindRecordByDate(madDate(nRec))
            If nRec2 >= 0 AndAlso PairDP2.Date(nRec2) = madDate(nRec) AndAlso PairDP2.Close(nRec2) <> 0 Then afRatio(nRec) = mafClose(nRec) / PairDP2.Close(nRec2)
        Next
        Return afRatio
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
    ''' The COT reports of NAME.cot.csv and the seasonal curve of NAME.seasonality.csv beside the
    ''' bars file; Nothing without the file.
    ''' </summary>
    Public Overrides Function COTCmdtyData() As CCOTCommodityDataBase
        Return moBase.moCOT
    End Function
    Public Overrides Function SeasonalityData() As CSeasonalityBase
        Return moBase.moSeasonality
    End Function

    ''' <summary>The symbol of the bars file, as the host hands it to a strategy's run.</summary>
    Public Overrides Function GetSymbolObject() As INSSymbol
        Return New CHostSymbol(Me)
    End Function
    Public Overrides Function GetDPMgr() As IOTDPMgr
        Return New CHostDPMgr(msFolder)
    End Function
    Public Overrides Function GetPivotPointForDate(ByVal dMarketDate As Date, ByVal nPivotPointType As enuPivotPointType) As Integer
        Throw New NotSupportedException("the host stand-in supplies no pivot points")
    End Function
    Public Overrides Function CreateChildDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nOffset As Integer, ByVal bDatesToUpperInterval As Boolean) As CNSDPBase
        Throw New NotSupportedException("the host stand-in builds no child or aligned bars")
    End Function
    Public Overrides Function CreateAlignedDP(ByVal nUpperPeriodicity As enuPeriodicity, ByVal nUpperCompression As Short, ByVal nUpperBasePeriodicity As enuPeriodicity, ByVal nUpperBaseCompression As Short, ByVal nTimeframeMode As enuHigherTimeframesMethod) As CNSDPBase
        Throw New NotSupportedException("the host stand-in builds no child or aligned bars")
    End Function

    ' The bars are read from the file and not changed afterwards.
    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dTickSize As Double, ByVal oTimeframe As IPeriod, ByVal oTradePeriod As INSTradePeriodPC, ByVal oDPMgr As IOTDPMgr, ByVal oCOTCmdtyData As CCOTCommodityDataBase, ByVal oSeasonalityData As CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    Public Overrides Sub AddBar(ByVal dDate As Date, ByVal lTBO As Integer, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single, ByVal bLastBar As Boolean)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    ''' <summary>A created provider appends the bars (open interest 0 where afOpenInt is Nothing) and returns its bar count.</summary>
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer
        If Not mbFillable Then Throw New NotSupportedException(READ_ONLY)
        Dim nFirst As Integer = NumRec
        SetNumRec(nFirst + nNumBars)
        For nBar As Integer = 0 To nNumBars - 1
            madDate(nFirst + nBar) = adDate(nBar)
            mafOpen(nFirst + nBar) = afOpen(nBar)
            mafHigh(nFirst + nBar) = afHigh(nBar)
            mafLow(nFirst + nBar) = afLow(nBar)
            mafClose(nFirst + nBar) = afClose(nBar)
            mafVolume(nFirst + nBar) = afVolume(nBar)
            If afOpenInt IsNot Nothing Then mafOpenInt(nFirst + nBar) = afOpenInt(nBar)
            manTBO(nFirst + nBar) = nFirst + nBar
        Next
        moTimeframes.Clear()
        If NumRec > 0 Then Ready()
        Return NumRec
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
    ''' <summary>A created provider keeps its first lNumRec bars (new ones empty).</summary>
    Public Overrides Sub SetNumRec(ByVal lNumRec As Integer)
        If Not mbFillable Then Throw New NotSupportedException(READ_ONLY)
        ReDim Preserve madDate(lNumRec - 1), mafOpen(lNumRec - 1), mafHigh(lNumRec - 1), mafLow(lNumRec - 1), mafClose(lNumRec - 1)
        ReDim Preserve mafVolume(lNumRec - 1), mafOpenInt(lNumRec - 1), manTBO(lNumRec - 1)
        madCloseDate = madDate
    End Sub
    Public Overrides Sub ProcessDP(ByVal bCalcTBO As Boolean, ByVal bValidate As Boolean, ByVal lStartRec As Integer, ByVal bTraceData As Boolean)
        Throw New NotSupportedException(READ_ONLY)
    End Sub
    ''' <summary>A created provider takes the symbol its next bars belong to.</summary>
    Public Overrides Sub SetSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        If Not mbFillable Then Throw New NotSupportedException(READ_ONLY)
        msSymbol = sSymbol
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
