''' <summary>
''' The host's option data for the bars' symbol, read from NAME.options.csv beside the bars file
''' NAME.csv: one line a day, Date,CallVolume,PutVolume,CallOI,PutOI,CallIV,PutIV,Rate (a header
''' line is allowed; volatility and interest rate as fractions, 0.25 for 25%). Volume and open
''' interest sums, implied volatility and prices are those of the last day on or before the date
''' asked for. The volatility is flat over strikes and expirations (the day's call or put value);
''' prices are OSUtility's option values at it. Contracts are OSUtility's historical contracts,
''' priced the same way on each bar. There is no live chain.
''' </summary>
Public Class CHostOptionData
    Implements IOptionable

    Private Const NOT_SUPPLIED As String = "the host stand-in's option data holds a daily history only, no chain"
    Private ReadOnly madDate() As Date
    Private ReadOnly mafCallVolume() As Single
    Private ReadOnly mafPutVolume() As Single
    Private ReadOnly mafCallOI() As Single
    Private ReadOnly mafPutOI() As Single
    Private ReadOnly mafCallIV() As Single
    Private ReadOnly mafPutIV() As Single
    Private ReadOnly mafRate() As Single

    Public Shared Function FromCsv(ByVal sPath As String) As CHostOptionData
        Dim aasField As New List(Of String())
        Dim nLine As Integer = 0
        For Each sLine As String In File.ReadAllLines(sPath)
            nLine += 1
            If sLine.Trim() = "" Then Continue For
            Dim asField() As String = sLine.Split(","c)
            If nLine = 1 AndAlso asField(0).Trim().ToLowerInvariant() = "date" Then Continue For
            If asField.Length < 8 Then Throw New HostException(sPath & " line " & nLine & ": expected Date,CallVolume,PutVolume,CallOI,PutOI,CallIV,PutIV,Rate")
            aasField.Add(asField)
        Next
        Return New CHostOptionData(sPath, aasField)
    End Function

    Private Sub New(ByVal sPath As String, ByVal aasField As List(Of String()))
        Dim nNum As Integer = aasField.Count
        ReDim madDate(nNum - 1), mafCallVolume(nNum - 1), mafPutVolume(nNum - 1), mafCallOI(nNum - 1), mafPutOI(nNum - 1), mafCallIV(nNum - 1), mafPutIV(nNum - 1), mafRate(nNum - 1)
        For nRec As Integer = 0 To nNum - 1
            Dim asField() As String = aasField(nRec)
            Try
                madDate(nRec) = Date.Parse(asField(0).Trim(), CultureInfo.InvariantCulture)
                Dim afValue() As Single = asField.Skip(1).Take(7).Select(Function(s) Single.Parse(s, CultureInfo.InvariantCulture)).ToArray()
                mafCallVolume(nRec) = afValue(0) : mafPutVolume(nRec) = afValue(1)
                mafCallOI(nRec) = afValue(2) : mafPutOI(nRec) = afValue(3)
                mafCallIV(nRec) = afValue(4) : mafPutIV(nRec) = afValue(5)
                mafRate(nRec) = afValue(6)
            Catch ex As FormatException
                Throw New HostException(sPath & " day " & (nRec + 1) & ": " & ex.Message)
            End Try
            If nRec > 0 AndAlso madDate(nRec) <= madDate(nRec - 1) Then Throw New HostException(sPath & " day " & (nRec + 1) & ": dates must ascend")
        Next
    End Sub

    ''' <summary>The last day on or before dDate; -1 before the first.</summary>
    Private Function Day(ByVal dDate As Date) As Integer
        Dim nDay As Integer = Array.BinarySearch(madDate, dDate)
        Return If(nDay >= 0, nDay, (Not nDay) - 1)
    End Function

    Private Function Sums(ByVal afValue() As Single, ByVal adDates() As Date) As Single()
        Return adDates.Select(Function(d) If(Day(d) < 0, 0, afValue(Day(d)))).ToArray()
    End Function

    Public Function VolumeSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single() Implements IOptionable.VolumeSum
        Return Sums(If(bCall, mafCallVolume, mafPutVolume), adDates)
    End Function
    Public Function OpenInterestSum(ByVal bCall As Boolean, ByVal adDates() As Date) As Single() Implements IOptionable.OpenInterestSum
        Return Sums(If(bCall, mafCallOI, mafPutOI), adDates)
    End Function
    Public Function ImpliedVolatilityUnderlier(ByVal dOnDate As Date) As Single Implements IOptionable.ImpliedVolatilityUnderlier
        Dim nDay As Integer = Day(dOnDate)
        Return If(nDay < 0, 0, (mafCallIV(nDay) + mafPutIV(nDay)) / 2)
    End Function
    Public Function ImpliedVolatility(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single Implements IOptionable.ImpliedVolatility
        Dim nDay As Integer = Day(dOnDate)
        If nDay < 0 OrElse dExpirationDate.Date <= dOnDate.Date Then Return 0
        Return If(bCall, mafCallIV(nDay), mafPutIV(nDay))
    End Function
    Public Function GetOptionStats(ByVal dForDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single, ByRef fInterestRate As Single, ByRef fImpliedVolatility As Single) As Boolean Implements IOptionable.GetOptionStats
        Dim nDay As Integer = Day(dForDate)
        If nDay < 0 Then Return False
        fInterestRate = mafRate(nDay)
        fImpliedVolatility = ImpliedVolatility(dForDate, bCall, fStrikePrice, dExpirationDate, fStockPrice)
        Return fImpliedVolatility <> 0
    End Function
    ''' <summary>
    ''' OSUtility's option value on the day's volatility and rate, to four decimals; 0 on or after
    ''' expiration or before the first day.
    ''' </summary>
    Public Function OptionPrice(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single Implements IOptionable.OptionPrice
        Dim fRate As Single
        Dim fIV As Single
        Dim fValue As Single
        If Not GetOptionStats(dOnDate, bCall, fStrikePrice, dExpirationDate, fStockPrice, fRate, fIV) Then Return 0
        If Not OSUtility.modOptionsUtils.CalculateOptionValue(bCall, fStockPrice, fStrikePrice, fRate, fIV, dOnDate, dExpirationDate, fValue) Then Return 0
        Return CSng(Math.Round(fValue, 4))
    End Function
    Public Function OptionPriceEx(ByVal dOnDate As Date, ByVal bCall As Boolean, ByVal fStrikePrice As Single, ByVal dExpirationDate As Date, ByVal fStockPrice As Single) As Single Implements IOptionable.OptionPriceEx
        Return OptionPrice(dOnDate, bCall, fStrikePrice, dExpirationDate, fStockPrice)
    End Function

    ''' <summary>
    ''' OSUtility's historical contract fAmount strikes in (or out of) the money from the price, at
    ''' the expiration nMonthIncrement months after the first one more than nOffsetToCurrentExpDate
    ''' days away. Only strike offsets are supplied; Nothing where no contract can be built.
    ''' </summary>
    Public Function GetContractsByInTheMoney(ByVal fAmount As Single, ByVal bITM As Boolean, ByVal nMoneyOffset As IOptionable.enuMoneyOffset, ByVal nOffsetToCurrentExpDate As Integer, ByVal nMonthIncrement As Integer, ByVal bCall As Boolean, ByVal fStockPrice As Single, ByVal dDate As Date, ByVal sUnderlyerSymbol As String, ByVal bUseWeeklyOptions As Boolean, ByVal bRightEdge As Boolean, ByVal bForceModeledData As Boolean) As IOptionContract Implements IOptionable.GetContractsByInTheMoney
        If nMoneyOffset <> IOptionable.enuMoneyOffset.enuStrike Then Throw New NotSupportedException(NOT_SUPPLIED)
        Dim oContract As IOptionContract = New CHostOptionContract(Me)
        If Not OSUtility.modOptionsUtils.BuildHistoricalContract(bCall, bITM, nOffsetToCurrentExpDate, CInt(fAmount), nMonthIncrement, fStockPrice, dDate, sUnderlyerSymbol, oContract) Then Return Nothing
        Return oContract
    End Function

    Public ReadOnly Property HistoryStartDate() As Date Implements IOptionable.HistoryStartDate
        Get
            Return If(madDate.Length = 0, Nothing, madDate(0))
        End Get
    End Property
    Public Property SupportsOptions() As Boolean = True Implements IOptionable.SupportsOptions
    Public ReadOnly Property HasChain() As Boolean Implements IOptionable.HasChain
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property HasWeeklyOptions() As Boolean Implements IOptionable.HasWeeklyOptions
        Get
            Return False
        End Get
    End Property
    Public Property SortField() As IOptionable.enuSortingField Implements IOptionable.SortField
    ''' <summary>
    ''' The engine sorts the chain at the last price whenever its data provider takes bars (a copy of it too); the
    ''' host holds no chain (HasChain False), so there is nothing to sort.
    ''' </summary>
    Public Sub Sort(ByVal fStockPrice As Single, ByVal oComparer As IComparer, ByVal bForceSort As Boolean) Implements IOptionable.Sort
    End Sub
    Public Property LastUpdated() As Date Implements IOptionable.LastUpdated
    Public Property MostRecentQuoteTime() As Date Implements IOptionable.MostRecentQuoteTime

#Region "Not supplied: the live chain"
    Default Public ReadOnly Property Chain(ByVal bCall As Boolean) As IList(Of IOptionContract) Implements IOptionable.Chain
        Get
            Throw New NotSupportedException(NOT_SUPPLIED)
        End Get
    End Property
    Public Sub LoadHistChain(ByVal oCallList As SortedList(Of Date, IOption()), ByVal oPutList As SortedList(Of Date, IOption())) Implements IOptionable.LoadHistChain
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Sub
    Public Sub SortHistorical() Implements IOptionable.SortHistorical
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Sub
    Public Sub ClearHistChain() Implements IOptionable.ClearHistChain
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Sub
    Public Sub ClearTempCache(ByVal bForce As Boolean) Implements IOptionable.ClearTempCache
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Sub
    Public Function GetIndexOf(ByVal fStrike As Single, ByVal dExpDate As Date, ByVal bCall As Boolean) As Integer Implements IOptionable.GetIndexOf
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    ''' <summary>Nothing: there is no live chain to hold the contract (its history is GetHistOptionContract's).</summary>
    Public Function GetOptionContract(ByVal sOptionSymbol As String) As IOptionContract Implements IOptionable.GetOptionContract
        Return Nothing
    End Function
    ''' <summary>
    ''' The historical contract an OSI option symbol names (as GetContractsByInTheMoney builds it); Nothing for another symbol.
    ''' </summary>
    Public Function GetHistOptionContract(ByVal sOptionSymbol As String) As IOptionContract Implements IOptionable.GetHistOptionContract
        Dim bCall As Boolean, sUnderlying As String = Nothing, dExpiration As Date, fStrike As Single
        If Not OSUtility.modOptionsUtils.ParseOptionSymbolOSI(sOptionSymbol, bCall, sUnderlying, dExpiration, fStrike) Then Return Nothing
        Dim oOption As IOption = New COption()
        oOption.Call = bCall
        oOption.ExpirationDate = dExpiration
        oOption.StrikePrice = fStrike
        oOption.Unit = 100
        oOption.Symbol = sOptionSymbol
        oOption.UnderlyingSymbol = sUnderlying
        oOption.IsFromRealChain = False
        Return New CHostOptionContract(Me) With {.Contract = oOption}
    End Function
    Public Function BuildHistContractFromOptionSymbol(ByVal sOptionSymbol As String) As IOptionContract Implements IOptionable.BuildHistContractFromOptionSymbol
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetSortedChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedChainGroupedByDate
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetSortedHistChainGroupedByDate(ByVal bCall As Boolean, ByVal dCurrentDate As Date) As SortedList(Of Date, IOptionContract()) Implements IOptionable.GetSortedHistChainGroupedByDate
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetFairValue(ByVal oContract As IOptionContract, ByVal bLong As Boolean) As Double Implements IOptionable.GetFairValue
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
    Public Function GetModeledDataRecord(ByVal dDate As Date, ByRef tModeledData As TypeOptionableHistoryRecord) As Boolean Implements IOptionable.GetModeledDataRecord
        Throw New NotSupportedException(NOT_SUPPLIED)
    End Function
#End Region

End Class

''' <summary>
''' A contract of the host's option data: its history is its value on each bar, at the bar's
''' close, as CHostOptionData prices it. There are no quotes.
''' </summary>
Public Class CHostOptionContract
    Implements IOptionContract

    Private Const NO_QUOTES As String = "the host stand-in's option contracts have a modeled history only, no quotes"
    Private ReadOnly moData As CHostOptionData

    Public Sub New(ByVal oData As CHostOptionData)
        moData = oData
    End Sub

    Public Property Contract() As IOption Implements IOptionContract.Contract

    Private Function Value(ByVal oDp As CNSDPBase, ByVal nRec As Integer, ByVal fStock As Single) As Single
        Return moData.OptionPrice(oDp.Date(nRec), Contract.Call, Contract.StrikePrice, Contract.ExpirationDate, fStock)
    End Function
    Public ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistClose
        Get
            Return Value(oDp, nRec, oDp.Close(nRec))
        End Get
    End Property
    Public ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistOpen
        Get
            Return Value(oDp, nRec, oDp.Open(nRec))
        End Get
    End Property
    ''' <summary>A call is worth most at the bar's high, a put at its low.</summary>
    Public ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistHigh
        Get
            Return Value(oDp, nRec, If(Contract.Call, oDp.High(nRec), oDp.Low(nRec)))
        End Get
    End Property
    Public ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistLow
        Get
            Return Value(oDp, nRec, If(Contract.Call, oDp.Low(nRec), oDp.High(nRec)))
        End Get
    End Property
    Public ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistIV
        Get
            Return moData.ImpliedVolatility(oDp.Date(nRec), Contract.Call, Contract.StrikePrice, Contract.ExpirationDate, oDp.Close(nRec))
        End Get
    End Property

    ''' <summary>The day's interest rate of the option data.</summary>
    Public ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistInterest
        Get
            Dim fRate, fIV As Single
            moData.GetOptionStats(oDp.Date(nRec), Contract.Call, Contract.StrikePrice, Contract.ExpirationDate, oDp.Close(nRec), fRate, fIV)
            Return fRate
        End Get
    End Property

#Region "Not supplied: quotes and greeks"
    Public ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistDelta
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistGamma
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single Implements IOptionContract.HistTheta
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Default Public ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single Implements IOptionContract.TheoreticalLast
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Bid() As Single Implements IOptionContract.Bid
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Ask() As Single Implements IOptionContract.Ask
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Open() As Single Implements IOptionContract.Open
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property High() As Single Implements IOptionContract.High
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Low() As Single Implements IOptionContract.Low
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public Property Last() As Single Implements IOptionContract.Last
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
        Set(ByVal value As Single)
            Throw New NotSupportedException(NO_QUOTES)
        End Set
    End Property
    Public ReadOnly Property PrevClose() As Single Implements IOptionContract.PrevClose
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Change() As Single Implements IOptionContract.Change
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property ChangePct() As Single Implements IOptionContract.ChangePct
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Volume() As Single Implements IOptionContract.Volume
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property PrevVolume() As Single Implements IOptionContract.PrevVolume
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property OpenInterest() As Single Implements IOptionContract.OpenInterest
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property IV() As Single Implements IOptionContract.IV
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Delta() As Single Implements IOptionContract.Delta
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Theta() As Single Implements IOptionContract.Theta
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Vega() As Single Implements IOptionContract.Vega
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property Gamma() As Single Implements IOptionContract.Gamma
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
    Public ReadOnly Property [Date]() As Date Implements IOptionContract.Date
        Get
            Throw New NotSupportedException(NO_QUOTES)
        End Get
    End Property
#End Region

End Class
