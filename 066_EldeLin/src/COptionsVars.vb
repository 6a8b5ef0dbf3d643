Option Strict On
Option Explicit On

''' <summary>
''' Orders records by date only; the argument may be another record or a bare Date, so a Date can be
''' used as the search key. Any other type throws InvalidCastException.
''' </summary>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1034:NestedTypesShouldNotBeVisible")> Public Structure TypeOptionableHistoryRecord
    Implements IComparable
    Public [Date] As DateTime
    Public fInterestRate As Single
    Public tParamsCalls As TypeIVParams
    Public tParamsPuts As TypeIVParams

    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        If TypeOf obj Is TypeOptionableHistoryRecord Then
            Return [Date].CompareTo(CType(obj, TypeOptionableHistoryRecord).Date)
        End If
        Return [Date].CompareTo(DirectCast(obj, Date))
    End Function

End Structure

'Collection of data for one bar in time
<System.Runtime.InteropServices.Guid("FD8B71B5-C1F2-46CA-8C62-5775966F9611")> Public Structure TypeBarInfo
    Implements System.IComparable
    Public dDate As Date
    Public tQuote As TypeQuoteInfo

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        ' Read order must match ToBinary: an 8-byte OLE Automation date, then the 24-byte quote.
        dDate = Date.FromOADate(oBin.ReadDouble)
        tQuote.FromBinary(oBin)
    End Sub

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(dDate.ToOADate)
        tQuote.ToBinary(oBin)
    End Sub

    ''' <summary>
    ''' Byte length of one serialized bar: 8 (Double date) + 24 (six Singles) = 32.
    ''' </summary>
    Public Shared Function Size() As Integer
        Dim dTemp As Double = 0
        Return CInt(Len(dTemp)) + TypeQuoteInfo.Size
    End Function

    Public Overrides Function ToString() As String
        Return String.Format("{0},{1}", dDate, tQuote.ToString)
    End Function

    ''' <summary>
    ''' Dates are matched to the whole second first. When bQuotes is set, a tie then falls to the
    ''' exact field-by-field quote comparison, because the one-argument call binds to the
    ''' IComparable overload.
    ''' </summary>
    Public Function CompareTo(ByVal tBar As TypeBarInfo, ByVal bQuotes As Boolean) As Integer
        Dim nCmp As Integer
        nCmp = CompareDates(dDate, tBar.dDate)
        If nCmp <> 0 Then
            Return nCmp
        ElseIf Not bQuotes Then
            Return 0
        Else
            Return tQuote.CompareTo(tBar.tQuote)
        End If
    End Function
    ''' <summary>
    ''' Compares full DateTime ticks, unlike the overload above. The argument may be a bar or a bare
    ''' Date, so a Date can be used as a search key.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim dDate1 As DateTime

        If TypeOf obj Is TypeBarInfo Then
            dDate1 = CType(obj, TypeBarInfo).dDate
        Else
            dDate1 = DirectCast(obj, Date)
        End If

        Return dDate.CompareTo(dDate1)
    End Function
    ''' <summary>
    ''' Drops the milliseconds, so 10:00:00.400 and 10:00:00.900 compare equal. Kind is not carried
    ''' over.
    ''' </summary>
    Private Function CompareDates(ByVal dDate1 As Date, ByVal dDate2 As Date) As Integer
        Dim dte1 As Date
        Dim dte2 As Date
        dte1 = New DateTime(dDate1.Year, dDate1.Month, dDate1.Day, dDate1.Hour, dDate1.Minute, dDate1.Second)
        dte2 = New DateTime(dDate2.Year, dDate2.Month, dDate2.Day, dDate2.Hour, dDate2.Minute, dDate2.Second)
        Return dte1.CompareTo(dte2)
    End Function
    
End Structure 'TypeBarInfo

'Collection of data for one price quote
<System.Runtime.InteropServices.Guid("54393189-B2E2-4815-87A1-D05781CDCDDC")> Public Structure TypeQuoteInfo
    Implements System.IComparable

    Public fOpen As Single
    Public fHigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVolume As Single
    Public fOpenInt As Single 'open interest

    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)
        Me.fOpen = fOpen
        Me.fHigh = fHigh
        Me.fLow = fLow
        Me.fClose = fClose
        Me.fVolume = fVolume
        Me.fOpenInt = fOpenInt
    End Sub

    ''' <summary>
    ''' Open interest is not checked, so a quote whose only non-zero field is open interest still
    ''' counts as null.
    ''' </summary>
    Public Function IsNullQuote() As Boolean
        Return fOpen = 0.0# And fHigh = 0.0# And fLow = 0.0# And fClose = 0.0# And fVolume = 0.0#
    End Function

    ''' <summary>
    ''' Fields are read Close first, not Open; this order must stay identical to ToBinary or every
    ''' value shifts.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        fClose = oBin.ReadSingle
        fOpen = oBin.ReadSingle
        fHigh = oBin.ReadSingle
        fLow = oBin.ReadSingle
        fVolume = oBin.ReadSingle
        fOpenInt = oBin.ReadSingle
    End Sub

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(fClose)
        oBin.Write(fOpen)
        oBin.Write(fHigh)
        oBin.Write(fLow)
        oBin.Write(fVolume)
        oBin.Write(fOpenInt)
    End Sub


    ''' <summary>
    ''' 6 fields × 4 bytes = 24 bytes per serialized quote.
    ''' </summary>
    Public Shared Function Size() As Integer
        Dim fTemp As Single
        fTemp = 0.0
        Return 6 * CInt(Len(fTemp))
    End Function

    ''' <summary>
    ''' Prices are compared after rounding to nDecimals. With 2 decimals, 10.004 and 10.001 both
    ''' become 10.00 and compare equal. Math.Round uses round-half-to-even.
    ''' </summary>
    Public Function CompareTo(ByVal tQuote As TypeQuoteInfo, ByVal nDecimals As Integer, ByVal nShares As Integer) As Integer
        Dim nCmp As Integer

        nCmp = Math.Round(fOpen, nDecimals).CompareTo(Math.Round(tQuote.fOpen, nDecimals))
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Math.Round(fHigh, nDecimals).CompareTo(Math.Round(tQuote.fHigh, nDecimals))
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Math.Round(fLow, nDecimals).CompareTo(Math.Round(tQuote.fLow, nDecimals))
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Math.Round(fClose, nDecimals).CompareTo(Math.Round(tQuote.fClose, nDecimals))
        If nCmp <> 0 Then
            Return nCmp
        End If

        ' Volume is compared in whole units of nShares. With nShares = 100, 12340 and 12360 become
        ' 123 and 124 and differ. nShares must be non-zero: division by zero yields Infinity or
        ' NaN, which CLng cannot convert.
        nCmp = CLng(fVolume / nShares).CompareTo(CLng(tQuote.fVolume / nShares))
        If nCmp <> 0 Then
            Return nCmp
        End If

        ' Open interest is compared without any rounding.
        nCmp = fOpenInt.CompareTo(tQuote.fOpenInt)
        If nCmp <> 0 Then
            Return nCmp
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Exact comparison of every field in the order Open, High, Low, Close, Volume, OI. obj must be
    ''' a TypeQuoteInfo.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        Dim nCmp As Integer
        Dim tQuote As TypeQuoteInfo
        tQuote = CType(obj, TypeQuoteInfo)

        nCmp = fOpen.CompareTo(tQuote.fOpen)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = fHigh.CompareTo(tQuote.fHigh)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = fLow.CompareTo(tQuote.fLow)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = fClose.CompareTo(tQuote.fClose)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = fVolume.CompareTo(tQuote.fVolume)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = fOpenInt.CompareTo(tQuote.fOpenInt)
        If nCmp <> 0 Then
            Return nCmp
        End If
        Return 0
    End Function


    Public Overrides Function ToString() As String
        Return String.Format("O={0},H={1},L={2},C={3},V={4}, OI={5}", _
                             Format(fOpen, "G"), _
                             Format(fHigh, "G"), _
                             Format(fLow, "G"), _
                             Format(fClose, "G"), _
                             Format(fVolume, "G"), _
                             Format(fOpenInt, "G"))
    End Function
End Structure

'TSTATS Data type to hold Baristics data
<System.Runtime.InteropServices.Guid("25C7AA96-1E35-498A-AA1D-C8955B106873")> Public Structure TSTATS
    Public sig As Integer          ' # in sequence, signal 2,3,4,...
    Public sigOP As Integer        ' # open position  Used for Guru.
    Public sigUnMasked As Integer  ' # unmasked  Used for Guru.
    Public adv As Short            ' Advisory Used for Guru.
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Public sStrategy As String     ' Strategy name (baristics name)   
    Public fATR As Single          ' ATR volatility
    Public nAdvCutoff As Short     ' Advisory Cutoff  used for Guru
    Public StatsRec As Integer     ' Number of recs in database
    Public dBTBeginDate As Date   ' Beginning back test period
    Public dBTEndDate As Date     ' Ending back test period
    Public BTBegin As Integer      ' " beginning test recs for baristics
    Public BTLength As Integer     ' " length of test period
    Public FTBegin As Integer      ' " beginning forward test recs (fball versions)
    Public FTLength As Integer     ' " length of forward test period (fball versions)
    Public bthr As Integer         ' % correct backtest
    Public btsr As Single          ' % sharp ratio backtest
    Public btapr As Single         ' % annual percentage rate backtest
    Public btnp As Single          ' $ net profit backtest
    Public fBTAvgPerTrade As Single ' Average per trade backtest
    Public btnl As Integer         ' # total trades for net long backtest
    Public btns As Integer         ' # total trades for net short backtest
    Public btnt As Integer         ' net # trades backtest
    Public btpl As Integer         ' # losing trades for net long backtest
    Public btps As Integer         ' # losing trades for net short backtest
    Public btpt As Integer         ' # losing trades backtest
    Public btzs As Single          ' z-score backtest
    Public bttdays As Integer      ' # days in market backtest
    Public fthr As Integer
    Public ftsr As Single          ' % sharp ratio forwardtest
    Public ftapr As Single         ' % annual percent r rate forwardtest
    Public ftnp As Single          ' $ net profit forwardtest
    Public fFTAvgPerTrade As Single ' Average per trade forwardtest
    Public ftnl As Integer         ' # total trades for net long forwardtest
    Public ftns As Integer         ' # total trades for net short forwardtest
    Public ftnt As Integer         ' net # trades forwardtest
    Public ftpl As Integer         ' # losing trades for net long forwardtest
    Public ftps As Integer         ' # losing trades for net short forwardtest
    Public ftpt As Integer         ' # losing trades forwardtest
    Public ftzs As Single          ' z-score forwardtest
    Public fttdays As Integer      ' # days in market forwardtest
    Public DaysInSig As Integer    ' length or duration of this signal
    Public SigType As Short        ' Signal type check below
    Public BarsPerYear As Integer  ' # of 1-day bars per year 251=EOD, 404=WinHigh28
    Public lGSig As Integer        ' number of signals in group
    Public fGSigCount As Single    ' Count of hypothetical signal in group
    Public Fulcrum As Short        ' #1 system, #2 cycle
    Public DSSRank As Integer      ' ranking number of the DSS system
    Public dSignalDate As Date     ' New (01-14-04) date of alert/signal generation
    Public bMechanical As Boolean

    ''' <summary>
    ''' Writes only the backtest fields plus BarsPerYear and DSSRank. That is 14 four-byte values,
    ''' 56 bytes in total. FromBinaryBTOnly must read the same fields in the same order and types.
    ''' </summary>
    Public Sub ToBinaryBTOnly(ByVal oBin As IO.BinaryWriter)
        ' #Only the important part - used for the memcache.dat file to save space.
        oBin.Write(bthr)
        oBin.Write(btsr)
        oBin.Write(btapr)
        oBin.Write(btnp)
        oBin.Write(fBTAvgPerTrade)
        oBin.Write(btnl)
        oBin.Write(btns)
        oBin.Write(btnt)
        oBin.Write(btpl)
        oBin.Write(btps)
        oBin.Write(btpt)
        oBin.Write(bttdays)
        oBin.Write(BarsPerYear)
        oBin.Write(DSSRank)
    End Sub

    ''' <summary>
    ''' Fields not in the 56-byte block keep whatever value this instance held before the read.
    ''' </summary>
    Public Sub FromBinaryBTOnly(ByVal oBin As IO.BinaryReader)
        ' #Only the important part - used for the memcache.dat file to save space.
        bthr = oBin.ReadInt32
        btsr = oBin.ReadSingle
        btapr = oBin.ReadSingle
        btnp = oBin.ReadSingle
        fBTAvgPerTrade = oBin.ReadSingle
        btnl = oBin.ReadInt32
        btns = oBin.ReadInt32
        btnt = oBin.ReadInt32
        btpl = oBin.ReadInt32
        btps = oBin.ReadInt32
        btpt = oBin.ReadInt32
        bttdays = oBin.ReadInt32
        BarsPerYear = oBin.ReadInt32
        DSSRank = oBin.ReadInt32
    End Sub

End Structure

<System.Runtime.InteropServices.Guid("BE682B2B-BD36-41E2-9D8F-F46C09F30960")> _
Public Structure TypeHotStrategyFinderSettings

    Public nTestPeriod As enuSimulationPeriod
    Public nTradeType As enuTradeTypes
    Public nList As enuListRunOptions
    Public nNumBins As Integer
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Short
    Public sRankBy As String
    Public nRankingMethod As enuRankingMethod
    Public nPlotTop As Integer
    Public nStrategyExitType As enuStrategyExitType
    Public nStrategyOptimizationType As enuStrategyOptimizationType
    'Note: In future when we add param optimization to HSF, we will
    'still want to compare without regard to parameter optimization
    Public nNumStrategiesToTest As Integer
    Public asStrategiesToTest() As String

    ''' <summary>
    ''' Compares every setting in a fixed order and returns the first non-zero result. Zero means
    ''' the settings are interchangeable.
    ''' </summary>
    Public Function CompareTo(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        Dim tColBase As New Specialized.StringCollection
        Dim tColNew As New Specialized.StringCollection
        Dim nCmp As Integer
        Dim nCtr As Integer

        nCmp = Me.nTestPeriod.CompareTo(tSettings.nTestPeriod)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nTradeType.CompareTo(tSettings.nTradeType)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nList.CompareTo(tSettings.nList)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nNumBins.CompareTo(tSettings.nNumBins)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nPeriodicity.CompareTo(tSettings.nPeriodicity)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nCompression.CompareTo(tSettings.nCompression)
        If nCmp <> 0 Then
            Return nCmp
        End If

        ' Nothing equals only Nothing and sorts before a set value. Two strings are compared with
        ' String.CompareTo, which is culture-sensitive.
        Select Case True
            Case Me.sRankBy IsNot Nothing And tSettings.sRankBy IsNot Nothing
                nCmp = Me.sRankBy.CompareTo(tSettings.sRankBy)
            Case Me.sRankBy Is Nothing And tSettings.sRankBy Is Nothing
                nCmp = 0
            Case Me.sRankBy Is Nothing And tSettings.sRankBy IsNot Nothing
                nCmp = -1
            Case Me.sRankBy IsNot Nothing And tSettings.sRankBy Is Nothing
                nCmp = 1
        End Select
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nRankingMethod.CompareTo(tSettings.nRankingMethod)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nPlotTop.CompareTo(tSettings.nPlotTop)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nStrategyExitType.CompareTo(tSettings.nStrategyExitType)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest)
        If nCmp <> 0 Then
            Return nCmp
        End If

        ' Counts are already equal at this point. Each of the first nNumStrategiesToTest names
        ' here must occur somewhere in the other list, so order is ignored. Matching is
        ' case-sensitive. When the count is above zero, both arrays must be non-Nothing and hold
        ' at least that many entries.
        If Me.nNumStrategiesToTest > 0 Then
            tColBase.AddRange(Me.asStrategiesToTest)
            tColNew.AddRange(tSettings.asStrategiesToTest)

            For nCtr = 0 To Me.nNumStrategiesToTest - 1
                If tColNew.Contains(tColBase(nCtr)) = False Then
                    ' A missing name always yields -1, regardless of which side holds it.
                    Return -1
                End If
            Next nCtr
        End If
        
        Return nCmp
    End Function

    ''' <summary>
    ''' Same as CompareTo, but leaves out test period, trade type, sRankBy, ranking method and plot
    ''' top.
    ''' </summary>
    Public Function CompareToExceptRanking(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer
        Dim tColBase As New Specialized.StringCollection
        Dim tColNew As New Specialized.StringCollection
        Dim nCmp As Integer
        Dim nCtr As Integer

        nCmp = Me.nList.CompareTo(tSettings.nList)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nNumBins.CompareTo(tSettings.nNumBins)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nPeriodicity.CompareTo(tSettings.nPeriodicity)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nCompression.CompareTo(tSettings.nCompression)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nStrategyExitType.CompareTo(tSettings.nStrategyExitType)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType)
        If nCmp <> 0 Then
            Return nCmp
        End If

        nCmp = Me.nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest)
        If nCmp <> 0 Then
            Return nCmp
        End If

        If Me.nNumStrategiesToTest > 0 Then
            tColBase.AddRange(Me.asStrategiesToTest)
            tColNew.AddRange(tSettings.asStrategiesToTest)

            For nCtr = 0 To Me.nNumStrategiesToTest - 1
                If tColNew.Contains(tColBase(nCtr)) = False Then
                    Return -1
                End If
            Next nCtr
        End If

        Return nCmp
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704")> _
    Public Enum enuRankingMethod
        enuMeanMinusStdDev = 1
        enuNumericalSort = 2
        enuMean = 3
        enuMedian = 4
        enuSum = 5
    End Enum

End Structure
