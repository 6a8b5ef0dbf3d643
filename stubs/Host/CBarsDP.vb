''' <summary>
''' The host's data provider for one symbol: daily bars read from a CSV file with the columns
''' Date,Open,High,Low,Close,Volume[,OpenInt] (a header line is allowed). The symbol is the file
''' name. Other symbols, periods and data the file does not hold are not found (Nothing) or not
''' supplied (NotSupportedException).
''' </summary>
Public Class CBarsDP
    Inherits CNSDPBase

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
            Throw New NotSupportedException("the host stand-in supplies no trade periods")
        End Get
    End Property
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
        Get
            Throw New NotSupportedException("the host stand-in supplies no trade periods")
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

End Class
