' Computes, compares, serializes and splices the signal data of a voting system. TypeSignals fills
' its statistics for a backtest and a forward-test window, either from the vote line's own profit
' calculation or by running its orders through COrders. It orders signal sets field by field, and
' it writes and reads them in one fixed layout chosen by flags that both sides must share. On
' reading, record indexes saved against one date array are remapped through ConvertDPRecord onto
' another, and entries whose date is gone are dropped. TypeTrack holds one system's parallel
' signal and record arrays with statistics keyed by backtest end date, and Merge splices a source
' track's tail into it.
Option Strict On
Option Explicit On

Imports System.Runtime.Serialization.Formatters.Binary
Imports EldeLin
Imports OSUtility.Utility
Imports OSUtility
Imports OSUtility.modProfit
Imports MiviVio
Imports OSDataStoreAPI

Partial Public Class CVotingSignals
    Inherits CVotingSignalsBase
    Implements IComparable

    Partial Private Class TypeSignals
        Implements IComparable

        ''' <summary>
        ''' Fills tStats for the backtest (bt…) and forward-test (ft…) windows. With no orders it
        ''' uses the vote line's profit over each range. Otherwise it converts the orders into
        ''' COrders data and queries averages and counts per test period and trade side.
        ''' </summary>
        Private Sub CalcProfitStats(ByVal oDP As COTDPBase, ByVal nNumBarsPerYear As Integer, ByVal oSymbol As INSSymbol, _
                                    ByVal oProfitData As IProfitData, _
                                    ByVal nBegBT As Integer, ByVal nLenBT As Integer, _
                                    ByVal nBegFT As Integer, ByVal nLenFT As Integer, ByVal tAnalyzeSettings As TypeAnalyzeSettings)
            ' A negative order count takes this vote-line path, the same as zero.
            If nNumOrders <= 0 Then
                Dim tProf As TypeProfitStats
                Dim tProfitFT As TypeProfitStats

                ' The same profit data is evaluated twice, once over the backtest window (start
                ' nBegBT, length nLenBT) and once over the forward-test window (start nBegFT,
                ' length nLenFT).
                tVoteLine.CalcProfitInRange(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegBT, nLenBT, tProf)
                tVoteLine.CalcProfitInRange(oDP, nNumBarsPerYear, oSymbol, oProfitData, nBegFT, nLenFT, tProfitFT)

                With tStats
                    .bthr = tProf.nHitRate
                    .btsr = tProf.fSignificanceRating
                    .btapr = tProf.fAPR
                    .btnp = tProf.fTotalNet
                    .fBTAvgPerTrade = tProf.fAvgPerTrade

                    .btnl = tProf.nNumLongs
                    .btns = tProf.nNumShorts
                    ' Totals are sums of the long and short counts, so 7 longs and 5 shorts give
                    ' btnt = 12. The profitable totals are built the same way.
                    .btnt = tProf.nNumLongs + tProf.nNumShorts
                    .btpl = tProf.nNumProfLongs
                    .btps = tProf.nNumProfShorts
                    .btpt = tProf.nNumProfLongs + tProf.nNumProfShorts
                    .bttdays = tProf.nDaysInTrade

                    .fthr = tProfitFT.nHitRate
                    .ftsr = tProfitFT.fSignificanceRating
                    .ftapr = tProfitFT.fAPR
                    .ftnp = tProfitFT.fTotalNet
                    .fFTAvgPerTrade = tProfitFT.fAvgPerTrade

                    .ftnl = tProfitFT.nNumLongs
                    .ftns = tProfitFT.nNumShorts
                    .ftnt = tProfitFT.nNumLongs + tProfitFT.nNumShorts
                    .ftpl = tProfitFT.nNumProfLongs
                    .ftps = tProfitFT.nNumProfShorts
                    .ftpt = tProfitFT.nNumProfLongs + tProfitFT.nNumProfShorts
                    .fttdays = tProfitFT.nDaysInTrade

                    ' This branch takes bars per year from the data provider rather than from
                    ' nNumBarsPerYear, so reaching this line with oDP Nothing throws a
                    ' NullReferenceException.
                    .BarsPerYear = oDP.TradePeriodPC.NumBarsPerYear
                End With
            Else
                Dim oOrders As New COrders()

                ' This branch stores the caller's bars-per-year argument instead.
                tStats.BarsPerYear = nNumBarsPerYear

                Dim oData As MiviVio.COrderData
                ' Without a data provider, symbol identity and both windows are passed explicitly.
                ' Otherwise oDP must be a CNSDPBase, or CType throws InvalidCastException.
                If oDP Is Nothing Then
                    oData = oOrders.ConvertOrders(Nothing, oSymbol.Symbol, oSymbol.Country, oSymbol.Exchange, oSymbol.SymbolType, oProfitData, nBegBT, nLenBT, nBegFT, nLenFT, aoOrders, tStats, tAnalyzeSettings, False)
                Else
                    oData = oOrders.ConvertOrders(CType(oDP, CNSDPBase), aoOrders, tStats, tAnalyzeSettings, False)
                End If
                ' Registers the converted data so that every aggregate query below sees these
                ' orders.
                oOrders.AddOrderData(oData)
                With tStats
                    ' CInt rounds to the nearest integer with ties going to even, so an average
                    ' hit rate of 62.5 is stored as 62.
                    .bthr = CInt(oOrders.AverageHitRate("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth))
                    .btapr = oOrders.AverageAPR("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth)
                    .btnp = oOrders.AverageNetProfitPctSymbol("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth)
                    .fBTAvgPerTrade = oOrders.AverageNetProfitPct("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth)

                    .btnl = oOrders.NumberofTrades("", enuTestPeriod.enuBackTest, enuTradeTypes.enuLongs)
                    .btns = oOrders.NumberofTrades("", enuTestPeriod.enuBackTest, enuTradeTypes.enuShorts)
                    .btnt = .btnl + .btns
                    .btpl = oOrders.ProfitableTrades("", enuTestPeriod.enuBackTest, enuTradeTypes.enuLongs)
                    .btps = oOrders.ProfitableTrades("", enuTestPeriod.enuBackTest, enuTradeTypes.enuShorts)
                    .btpt = .btpl + .btps
                    ' The significance rating is recomputed from the just-derived trade and
                    ' profitable totals, the same way as for the forward test further down.
                    .btsr = CSng(TypeProfitStats.SignificanceRating(.btnt, .btpt))
                    .bttdays = oOrders.NumberOfBarsInTrade("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth)
                    ' The z-score is average per trade divided by standard deviation times the
                    ' square root of the trade count. Average 0.5, deviation 2 and 16 trades give
                    ' 0.5 / 2 * 4 = 1.0. When the deviation is 0, btzs keeps its previous value.
                    ' The vote-line branch never sets btzs or ftzs.
                    Dim SD As Single = oOrders.StandardDeviation("", enuTestPeriod.enuBackTest, enuTradeTypes.enuBoth)
                    If SD <> 0 Then
                        .btzs = CSng(.fBTAvgPerTrade / SD * Math.Sqrt(.btnt))
                    End If

                    .fthr = CInt(oOrders.AverageHitRate("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth))
                    .ftapr = oOrders.AverageAPR("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth)
                    .ftnp = oOrders.AverageNetProfitPctSymbol("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth)
                    .fFTAvgPerTrade = oOrders.AverageNetProfitPct("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth)

                    .ftnl = oOrders.NumberofTrades("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuLongs)
                    .ftns = oOrders.NumberofTrades("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuShorts)
                    .ftnt = .ftnl + .ftns
                    .ftpl = oOrders.ProfitableTrades("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuLongs)
                    .ftps = oOrders.ProfitableTrades("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuShorts)
                    .ftpt = .ftpl + .ftps
                    .ftsr = CSng(TypeProfitStats.SignificanceRating(.ftnt, .ftpt))
                    .fttdays = oOrders.NumberOfBarsInTrade("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth)

                    Dim SD2 As Single = oOrders.StandardDeviation("", enuTestPeriod.enuForwardTest, enuTradeTypes.enuBoth)
                    If SD2 <> 0 Then
                        .ftzs = CSng(.fFTAvgPerTrade / SD2 * Math.Sqrt(.ftnt))
                    End If
                End With

                ' The completed statistics are stored back into the order data before the COrders
                ' instance is disposed.
                oData.SetBTStats(tStats)
                oOrders.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Orders two signal sets by periodicity, compression, track count, each track, voted
        ''' filter, filter count, each filter, vote line and then scores. It returns at the first
        ''' difference. A Nothing argument sorts before this instance. Both sides must hold at least
        ''' nNumTracks tracks and nNumFilters filters.
        ''' </summary>
        Public Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
            If oObj Is Nothing Then
                Return 1
            End If

            If Not TypeOf oObj Is TypeSignals Then
                Throw New ArgumentException("Invalid object type (!=TypeSignals).", oObj.ToString)
            End If

            Dim tSignals As TypeSignals = CType(oObj, TypeSignals)
            Dim nRes As Integer

            nRes = nPeriodicity.CompareTo(tSignals.nPeriodicity) : If nRes <> 0 Then Return nRes
            nRes = nCompression.CompareTo(tSignals.nCompression) : If nRes <> 0 Then Return nRes
            nRes = nNumTracks.CompareTo(tSignals.nNumTracks) : If nRes <> 0 Then Return nRes

            For i As Integer = 0 To nNumTracks - 1
                nRes = atTracks(i).CompareTo(tSignals.atTracks(i))
                If nRes <> 0 Then Return nRes
            Next i

            nRes = tVotedFilter.CompareTo(tSignals.tVotedFilter)
            If nRes <> 0 Then Return nRes

            nRes = nNumFilters.CompareTo(tSignals.nNumFilters) : If nRes <> 0 Then Return nRes

            For i As Integer = 0 To nNumFilters - 1
                nRes = atFilters(i).CompareTo(tSignals.atFilters(i))
                If nRes <> 0 Then Return nRes
            Next i

            nRes = tVoteLine.CompareTo(tSignals.tVoteLine)
            If nRes <> 0 Then Return nRes

            ' Or and And do not short-circuit, so all four null tests run. Scores are compared
            ' only when both sides have both arrays: lengths first, then element by element. A
            ' long-score length of 100 against 98 returns a positive result before any element is
            ' read.
            If (Not (anLongScore Is Nothing Or anShortScore Is Nothing)) And (Not (tSignals.anLongScore Is Nothing Or tSignals.anShortScore Is Nothing)) Then
                Dim nLen As Integer = anLongScore.GetLength(0) : nRes = nLen.CompareTo(tSignals.anLongScore.GetLength(0)) : If nRes <> 0 Then Return nRes
                nLen = anShortScore.GetLength(0) : nRes = nLen.CompareTo(tSignals.anShortScore.GetLength(0)) : If nRes <> 0 Then Return nRes

                For i As Integer = 0 To anLongScore.GetLength(0) - 1
                    nRes = anLongScore(i).CompareTo(tSignals.anLongScore(i))
                    If nRes <> 0 Then Return nRes
                Next
                For i As Integer = 0 To anShortScore.GetLength(0) - 1
                    nRes = anShortScore(i).CompareTo(tSignals.anShortScore(i))
                    If nRes <> 0 Then Return nRes
                Next
            ElseIf ((anLongScore Is Nothing And anShortScore Is Nothing) And (tSignals.anLongScore Is Nothing And tSignals.anShortScore Is Nothing)) = False Then
                If (tSignals.anLongScore Is Nothing) Or (tSignals.anShortScore Is Nothing) Then
                    Return 1
                Else
                    Return -1
                End If
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Writes periodicity as Int16, then compression, the six window fields of tStats, and the
        ''' flagged sections in a fixed order. No flags are written, so FromBinary must be called
        ''' with the same five flags to stay aligned. Fields of tStats other than these six are not
        ''' written.
        ''' </summary>
        Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter, ByVal oDP As CNSDPBase, ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean, ByVal bScores As Boolean, ByVal oConditionsMgr As CConditionManager)
            oBin.Write(CShort(nPeriodicity))
            oBin.Write(nCompression)

            oBin.Write(tStats.sig)
            oBin.Write(tStats.StatsRec)
            oBin.Write(tStats.BTBegin)
            oBin.Write(tStats.BTLength)
            oBin.Write(tStats.FTBegin)
            oBin.Write(tStats.FTLength)

            If bVoteLine = True Then
                tVoteLine.ToBinary(oBin)
                ' The source count is written before the strings so the reader can size asSources.
                oBin.Write(nNumSources)
                For i As Integer = 0 To nNumSources - 1
                    CResultsMgr.StringToBinary(asSources(i), oBin)
                Next i

                oBin.Write(nNumOrders)
                For i As Integer = 0 To nNumOrders - 1
                    ' Before each order is written, its highest high and lowest low are recomputed
                    ' from oDP and stored on the order. Writing therefore changes the in-memory
                    ' orders.
                    aoOrders(i).fHighestHigh = COrders.HighestHigh(aoOrders(i), oDP)
                    aoOrders(i).fLowestLow = COrders.LowestLow(aoOrders(i), oDP)
                    aoOrders(i).ToBinary(oBin, oConditionsMgr)
                Next

                ' Track data sits inside the vote-line section, so bSystemTracks has no effect
                ' unless bVoteLine is set. FromBinary reads this count with ReadInt16, so the two
                ' agree only while nNumTracks is written as a 16-bit value.
                If bSystemTracks = True Then
                    oBin.Write(nNumTracks)
                    For i As Integer = 0 To nNumTracks - 1
                        atTracks(i).ToBinary(oBin)
                    Next i
                End If
            End If

            If bVotedFilter = True Then
                tVotedFilter.ToBinary(oBin)

                If bFilterTracks = True Then
                    oBin.Write(nNumFilters)
                    For i As Integer = 0 To nNumFilters - 1
                        atFilters(i).ToBinary(oBin)
                    Next i
                End If
            End If

            ' Each score array is written as an Int32 length followed by its elements. Both arrays
            ' must be allocated when bScores is set, or reading Length throws.
            If bScores Then
                oBin.Write(anLongScore.Length)
                For i As Integer = 0 To anLongScore.Length - 1
                    oBin.Write(anLongScore(i))
                Next
                oBin.Write(anShortScore.Length)
                For i As Integer = 0 To anShortScore.Length - 1
                    oBin.Write(anShortScore(i))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Reads the layout ToBinary writes, under the same flags. Indexes saved against
        ''' adOriginalDates are remapped into adActualDates, and per-record entries whose date has
        ''' no match are dropped and the rest compacted. Every value is still read, so the stream
        ''' stays aligned.
        ''' </summary>
        Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date, ByVal bVoteLine As Boolean, ByVal bSystemTracks As Boolean, ByVal bVotedFilter As Boolean, ByVal bFilterTracks As Boolean, ByVal bScores As Boolean, ByVal oConditionsMgr As CConditionManager)
            Dim nLen As Integer
            Dim nRealIndex As Integer
            Dim nIndex As Integer
            Dim sBuf As String
            Dim nBuf As Short

            nPeriodicity = CType(oBin.ReadInt16, enuPeriodicity)
            nCompression = oBin.ReadInt16

            tStats.sig = oBin.ReadInt32
            ' Only the record positions are remapped. The two lengths are read unchanged, and a
            ' position whose date is missing becomes -1.
            tStats.StatsRec = ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            tStats.BTBegin = ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            tStats.BTLength = oBin.ReadInt32
            tStats.FTBegin = ConvertDPRecord(oBin.ReadInt32, adOriginalDates, adActualDates)
            tStats.FTLength = oBin.ReadInt32

            If bVoteLine = True Then
                tVoteLine = New TypeTrack(oBin, adOriginalDates, adActualDates)

                nNumSources = oBin.ReadInt32
                ' A count of 0 gives ReDim asSources(-1), which is an empty array.
                ReDim asSources(nNumSources - 1)
                nIndex = 0
                For i As Integer = 0 To nNumSources - 1
                    ' Source i belongs to original record i. It is kept only if that record's date
                    ' exists in adActualDates, but the string is read either way. With 5 sources
                    ' and record 2's date missing, the four others are packed into indexes 0 to 3.
                    nRealIndex = ConvertDPRecord(i, adOriginalDates, adActualDates)
                    sBuf = CResultsMgr.StringFromBinary(oBin)

                    If nRealIndex >= 0 Then
                        asSources(nIndex) = sBuf
                        nIndex += 1
                    End If
                Next i
                If nIndex <> nNumSources Then
                    ' When nothing survives, ReDim Preserve with upper bound -1 leaves an empty
                    ' array and a count of 0.
                    ReDim Preserve asSources(nIndex - 1)
                    nNumSources = nIndex
                End If

                nNumOrders = oBin.ReadInt32
                ReDim aoOrders(nNumOrders - 1)
                nIndex = 0
                For i As Integer = 0 To nNumOrders - 1
                    Dim oOrder As New COrderStrategy()
                    ' Only orders whose own FromBinary returns True are kept, packed to the front.
                    ' The count is then shrunk to the number kept.
                    If oOrder.FromBinary(oBin, adOriginalDates, adActualDates, oConditionsMgr) = True _
                        Then
                        aoOrders(nIndex) = oOrder
                        nIndex += 1
                    End If
                Next i
                If nIndex <> nNumOrders Then
                    ReDim Preserve aoOrders(nIndex - 1)
                    nNumOrders = nIndex
                End If

                If bSystemTracks = True Then
                    ' Counts for tracks and filters are read as Int16, unlike the Int32 counts of
                    ' sources and orders.
                    nNumTracks = oBin.ReadInt16
                    ReDim atTracks(nNumTracks - 1)
                    For i As Integer = 0 To nNumTracks - 1
                        atTracks(i) = New TypeTrack(oBin, adOriginalDates, adActualDates)
                    Next i
                End If
            End If

            If bVotedFilter = True Then
                tVotedFilter = New TypeFilter(oBin, adOriginalDates, adActualDates)

                If bFilterTracks = True Then
                    nNumFilters = oBin.ReadInt16
                    ReDim atFilters(nNumFilters - 1)
                    For i As Integer = 0 To nNumFilters - 1
                        atFilters(i) = New TypeFilter(oBin, adOriginalDates, adActualDates)
                    Next i
                End If
            End If

            ' Scores are remapped like sources. Each Int16 value is read, and it is kept only if
            ' its index maps to an actual date. With a length of 10 and two unmapped indexes,
            ' anLongScore ends with 8 entries.
            If bScores Then
                nLen = oBin.ReadInt32
                ReDim anLongScore(nLen - 1)
                nIndex = 0
                For i As Integer = 0 To anLongScore.Length - 1
                    nRealIndex = ConvertDPRecord(i, adOriginalDates, adActualDates)
                    nBuf = oBin.ReadInt16
                    If nRealIndex >= 0 Then
                        anLongScore(nIndex) = nBuf
                        nIndex += 1
                    End If
                Next i
                If nIndex <> nLen Then
                    ' No separate count is kept for scores; the array length itself carries it.
                    ReDim Preserve anLongScore(nIndex - 1)
                End If

                nLen = oBin.ReadInt32
                ReDim anShortScore(nLen - 1)
                nIndex = 0
                For i As Integer = 0 To anShortScore.Length - 1
                    nRealIndex = ConvertDPRecord(i, adOriginalDates, adActualDates)
                    nBuf = oBin.ReadInt16
                    If nRealIndex >= 0 Then
                        anShortScore(nIndex) = nBuf
                        nIndex += 1
                    End If
                Next i
                If nIndex <> nLen Then
                    ReDim Preserve anShortScore(nIndex - 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Maps a record index of adOriginalDates to the index of the same date in adActualDates,
        ''' or returns -1 if the index is out of range or the date is absent. Array.BinarySearch
        ''' needs adActualDates sorted ascending. If the date at original index 3 sits at actual
        ''' index 1, the result is 1.
        ''' </summary>
        Public Shared Function ConvertDPRecord(ByVal nRec As Integer, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date) As Integer
            If nRec < 0 OrElse nRec >= adOriginalDates.Length Then
                Return -1
            End If

            ' BinarySearch returns a negative value when the date is not found, which is turned
            ' into -1.
            Dim nRealIndex As Integer = Array.BinarySearch(adActualDates, adOriginalDates(nRec))
            If nRealIndex < 0 Then
                Return -1
            End If

            If nRealIndex < 0 Or nRealIndex >= adActualDates.Length Then
                Return -1
            End If

            Return nRealIndex
        End Function
    End Class

    Partial Friend Structure TypeTrack
        Implements IComparable

        ''' <summary>
        ''' Identifies the system that produced this track. Merge does not check that the source
        ''' track has the same system, periodicity or compression.
        ''' </summary>
        Public sSystem As String
        Public bPassed As Boolean
        Public bForced As Boolean

        Public nPeriodicity As enuPeriodicity
        Public nCompression As Short

        '' Added for Intraday. Intraday System As accesses with Daily Data
        Public nDataPeriodicity As enuPeriodicity
        ''' <summary>
        ''' Every constructor here sets these two fields equal to nPeriodicity and nCompression.
        ''' </summary>
        Public nDataCompression As Short

        Public nColor As Integer
        Public nNumSignals As Integer
        ''' <summary>
        ''' anSig and anRec are parallel arrays. Entry i pairs a signal word with the record index
        ''' it occurs on, and the first nNumSignals entries are in use.
        ''' </summary>
        Public anSig() As Integer
        Public anRec() As Integer
        Public atPatternInfo() As TypePatternSystemInfo
        Public tStats As TypeSysStats
        ''' <summary>
        ''' Statistics per backtest end date. CopyTo and Merge key each entry by its own dBTEndDate.
        ''' </summary>
        Public colDynamicStats As Dictionary(Of Date, TypeSysStats)

        ''' <summary>
        ''' Sets the identity and period fields and an empty stats dictionary, then hands the signal
        ''' arrays, flags and colour to Update.
        ''' </summary>
        Public Sub New(ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumSignals As Integer, ByVal anSig() As Integer, ByVal anRec() As Integer, ByVal atPatternInfo() As TypePatternSystemInfo, ByVal nColor As Integer)
            Me.sSystem = sSystem
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nDataPeriodicity = nPeriodicity
            Me.nDataCompression = nCompression
            Me.colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            Update(bPassed, bForced, nNumSignals, anSig, anRec, atPatternInfo, nColor)
        End Sub

        ''' <summary>
        ''' Same as the previous constructor, but passes a start record and record count to the
        ''' other Update overload instead of explicit record arrays.
        ''' </summary>
        Public Sub New(ByVal sSystem As String, ByVal bPassed As Boolean, ByVal bForced As Boolean, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anSig() As Integer, ByVal atPatternInfo() As TypePatternSystemInfo, ByVal nColor As Integer)
            Me.sSystem = sSystem
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nDataPeriodicity = nPeriodicity
            Me.nDataCompression = nCompression
            Me.colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            Update(bPassed, bForced, nStartRec, nNumRec, anSig, atPatternInfo, nColor)
        End Sub

        ''' <summary>
        ''' Builds track nIndex from oSignals for the given period. The statistics for dBTEndDate
        ''' become tStats and the only dynamic-stats entry. TrackStatistics is queried with the
        ''' periodicity and compression that TrackSignals returns, not with oPeriod's.
        ''' </summary>
        Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal nIndex As Integer, ByVal dBTEndDate As Date, ByVal oPeriod As CPeriod)
            Dim sSystem As String
            Dim bPassed As Boolean
            Dim bForced As Boolean
            Dim nPeriodicity As enuPeriodicity
            Dim nCompression As Short
            Dim anSig() As Integer
            Dim anRec() As Integer
            Dim nColor As Integer
            Dim nLen As Integer
            Dim anPatternSelect() As TypePatternSystemInfo

            nLen = oSignals.TrackSignals(oPeriod.Periodicity, oPeriod.Compression, nIndex, sSystem, bPassed, bForced, nPeriodicity, nCompression, anSig, anRec, anPatternSelect, nColor)
            oSignals.TrackStatistics(nPeriodicity, nCompression, nIndex, dBTEndDate, tStats)

            colDynamicStats = New Dictionary(Of Date, TypeSysStats)
            colDynamicStats.Add(dBTEndDate, tStats)

            Me.sSystem = sSystem
            Me.nPeriodicity = nPeriodicity
            Me.nCompression = nCompression
            Me.nDataPeriodicity = nPeriodicity
            Me.nDataCompression = nCompression
            Me.bPassed = bPassed
            Me.bForced = bForced
            Me.nNumSignals = nLen
            Me.anSig = anSig
            Me.anRec = anRec
            Me.atPatternInfo = anPatternSelect
            Me.nColor = nColor
        End Sub

        ''' <summary>
        ''' Builds the vote line's own track from the voted signals of oSignals, which must be a
        ''' CVoteLineBase or CType throws. The track's identity is the unique ID, it is neither
        ''' passed nor forced, its colour is 0, and tStats is left at its default.
        ''' </summary>
        Public Sub New(ByVal oSignals As CVotingSignalsBase, ByVal oPeriod As CPeriod, ByRef anLongScore() As Integer, ByRef anShortScore() As Integer)
            Dim nLen As Integer
            Dim anRec() As Integer
            Dim anSig() As Integer
            Dim vscore() As Short
            Dim vshrtscore() As Short
            Dim atPatternInfo() As TypePatternSystemInfo

            nLen = CType(oSignals, CVoteLineBase).VotedSignals(oPeriod.Periodicity, oPeriod.Compression, anSig, anRec, atPatternInfo, vscore, vshrtscore)

            colDynamicStats = New Dictionary(Of Date, TypeSysStats)

            sSystem = oSignals.UniqueID
            nPeriodicity = oPeriod.Periodicity
            nCompression = oPeriod.Compression
            nDataPeriodicity = oPeriod.Periodicity
            nDataCompression = oPeriod.Compression
            bPassed = False
            bForced = False
            nNumSignals = nLen
            Me.anSig = anSig
            Me.anRec = anRec
            Me.atPatternInfo = atPatternInfo

            ' The caller's score arrays are replaced with new Integer arrays. The Short scores are
            ' widened element by element by CopyTo, so 300 short scores yield 300 integers.
            ReDim anLongScore(vscore.GetLength(0) - 1)
            vscore.CopyTo(anLongScore, 0)

            ReDim anShortScore(vshrtscore.GetLength(0) - 1)
            vshrtscore.CopyTo(anShortScore, 0)

            nColor = 0
        End Sub

        ''' <summary>
        ''' Reads the track's fields directly from the stream, remapping records between the two
        ''' date arrays.
        ''' </summary>
        Public Sub New(ByVal oBinReader As System.IO.BinaryReader, ByVal adOriginalDates() As Date, ByVal adActualDates() As Date)
            FromBinary(oBinReader, adOriginalDates, adActualDates)
        End Sub

        ''' <summary>
        ''' Copies every field except atPatternInfo into tTrack, giving it its own dictionary and
        ''' signal arrays. This instance's arrays must not be longer than nNumSignals, or CopyTo
        ''' throws ArgumentException.
        ''' </summary>
        Public Sub CopyTo(ByRef tTrack As TypeTrack)
            tTrack.sSystem = Me.sSystem
            tTrack.bPassed = Me.bPassed
            tTrack.bForced = Me.bForced
            tTrack.nPeriodicity = Me.nPeriodicity
            tTrack.nCompression = Me.nCompression
            tTrack.nDataPeriodicity = Me.nDataPeriodicity
            tTrack.nDataCompression = Me.nDataCompression
            tTrack.nColor = Me.nColor
            tTrack.nNumSignals = Me.nNumSignals
            tTrack.tStats = Me.tStats
            tTrack.colDynamicStats = New Dictionary(Of Date, TypeSysStats)(Me.colDynamicStats.Count)
            For Each oScore As TypeSysStats In Me.colDynamicStats.Values
                tTrack.colDynamicStats.Add(oScore.dBTEndDate, oScore)
            Next

            ReDim tTrack.anSig(tTrack.nNumSignals - 1)
            Me.anSig.CopyTo(tTrack.anSig, 0)

            ReDim tTrack.anRec(tTrack.nNumSignals - 1)
            Me.anRec.CopyTo(tTrack.anRec, 0)
        End Sub

        ''' <summary>
        ''' Splices the signals of tSourceTrack from nStartRec onward into this track. Dynamic stats
        ''' are merged first. Next a cut point is found in this track and a start point in the
        ''' source, and the source tail is copied over this track from the cut. nSrcStartRec and
        ''' nDstStartRec return the records where copying began, or -1 on the source side when
        ''' nothing was copied.
        ''' </summary>
        Public Sub Merge(ByVal tSourceTrack As TypeTrack, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal bOverwriteEntireSection As Boolean, ByVal bVoteLine As Boolean, ByRef nSrcStartRec As Integer, ByRef nDstStartRec As Integer)
            Dim nSrcStartCopy As Integer = -1           ' Index where source is to be copied from
            Dim nDstStartIR_Record As Integer = -1      ' Index of destination record where IR signal previously existed
            Dim nDstStartCopy As Integer = -1           ' Index of destination where source is to be copied to
            Dim nSigToCopy As Integer
            Dim nCorrespondIndex As Integer

            ' Both outputs start at -1 so every early return reports that nothing was copied.
            nSrcStartRec = -1
            nDstStartRec = -1

            ' Source stats replace any entry with the same end date. This track's own dictionary
            ' must already exist.
            If tSourceTrack.colDynamicStats IsNot Nothing Then
                For Each tDyStat As TypeSysStats In tSourceTrack.colDynamicStats.Values
                    If colDynamicStats.ContainsKey(tDyStat.dBTEndDate) Then
                        colDynamicStats.Remove(tDyStat.dBTEndDate)
                    End If
                    colDynamicStats.Add(tDyStat.dBTEndDate, tDyStat)
                Next
            End If

            'determines where to merge the destination signal into
            For i As Integer = 0 To nNumSignals - 1

                'find last step on IR
                If (anSig(i) And 786928) <> 0 Then
                    ' Remembers the record of the latest signal (up to where the loop exits) that
                    ' has any bit of this mask set. It moves one record later when all bits of 496
                    ' are set.
                    nDstStartIR_Record = anRec(i)
                    If (anSig(i) And 496) = 496 Then nDstStartIR_Record += 1
                End If

                ' search from most recent backwards
                If (anRec(i) >= nStartRec) Then                                 ' matching record is within the range
                    If modSignals.PureSigSign(anSig(i)) <> 0 Then   ' Is it a signal (and not NA)
                        If (anSig(i) And 496) <> 0 Then             ' Does it have an IR?
                            ' The cut moves to the next slot, which is zeroed, after bits are
                            ' cleared on this one. If this is the last signal, the cut equals
                            ' nNumSignals and nothing is zeroed.
                            anSig(i) = anSig(i) And -6503952
                            nDstStartCopy = i + 1      ' Index of destination where source is to be copied
                            If nDstStartCopy >= nNumSignals Then Exit For
                            anSig(nDstStartCopy) = 0                ' Clear the entire signal(s) at next record.
                            Exit For
                        Else
                            ' The first real signal in range becomes the cut slot itself.
                            nDstStartCopy = i                       ' Index of destination where source is to be copied
                            Exit For
                        End If
                    End If
                End If
            Next

            'NOTE: does not verify that symbol, periodicity, and compression are correct
            For i As Integer = 0 To tSourceTrack.nNumSignals - 1

                ' Search for first record range (from oldest backwards)
                If tSourceTrack.anRec(i) >= nStartRec Then         ' record is within range
                    If modSignals.PureSigSign(tSourceTrack.anSig(i)) <> 0 Then         ' remove NA's from consideration
                        ' Picks the first real in-range source signal. When the cut is above 0 or
                        ' a masked record was seen, the signal must also not precede
                        ' nDstStartIR_Record. With nDstStartIR_Record = 120 and in-range source
                        ' records 110, 118 and 121, the signal at 121 is chosen.
                        If ((nDstStartCopy <= 0) And (nDstStartIR_Record < 0)) OrElse _
                            (tSourceTrack.anRec(i) >= nDstStartIR_Record) Then
                            nSrcStartCopy = i
                            Exit For                                ' Found what we are looking for.
                        End If
                    End If
                End If
            Next

            ' No data to copy from source
            If nSrcStartCopy < 0 Then
                ' With nothing to copy, the destination is cut back at the cut slot. The slot is
                ' kept only if bits survive the mask: a cut at 7 leaves 8 signals if the masked
                ' word is nonzero and 7 if it is zero.
                If (nDstStartCopy >= 0) And (nDstStartCopy < nNumSignals) Then
                    anSig(nDstStartCopy) = anSig(nDstStartCopy) And -259210768
                    If anSig(nDstStartCopy) <> 0 Then
                        nNumSignals = nDstStartCopy + 1
                    Else
                        nNumSignals = nDstStartCopy
                    End If
                    ReDim Preserve anRec(nNumSignals - 1)
                    ReDim Preserve anSig(nNumSignals - 1)
                ElseIf (nNumSignals > 0) AndAlso _
                    ((anSig(nNumSignals - 1) And 1048576) <> 0) Then
                    ' Remove split adjustment
                    nNumSignals -= 1
                    ReDim Preserve anRec(nNumSignals - 1)
                    ReDim Preserve anSig(nNumSignals - 1)
                End If
                ' The destination output reports the record of the last remaining signal, or -1
                ' for an empty track.
                nSrcStartRec = -1
                If nNumSignals > 0 Then
                    nDstStartRec = anRec(nNumSignals - 1)
                Else
                    nDstStartRec = -1
                End If
                Exit Sub
            End If

            ' Searches back from the cut for a destination slot on the source start's record, so
            ' that record is overwritten instead of duplicated. The loop does nothing when the cut
            ' is 0 or -1.
            For i As Integer = nDstStartCopy - 1 To 0 Step -1
                If anRec(i) = tSourceTrack.anRec(nSrcStartCopy) Then
                    nDstStartCopy = i
                    Exit For
                End If
            Next

            'removes the signals at vector i for source track
            tSourceTrack.anSig(nSrcStartCopy) = tSourceTrack.anSig(nSrcStartCopy) And -252447217

            'allows for unequal lengths of source and destination tracks
            'as long as there is enough room beyond the current end of the track
            'to add more signals. Otherwise, resize the track with redim.
            If nDstStartCopy < 0 Then
                ' With no cut, the source tail is appended. When the destination already ends on
                ' the source start's record, that last slot is overwritten instead: a last record
                ' of 200 and a source start of 200 give a cut of nNumSignals - 1.
                If (nNumSignals > 0) AndAlso _
                    (tSourceTrack.anRec(nSrcStartCopy) = anRec(nNumSignals - 1)) Then
                    nDstStartCopy = nNumSignals - 1
                Else
                    nDstStartCopy = nNumSignals
                End If
            ElseIf nDstStartCopy < nNumSignals Then
                'Clear IR bit, but keep turning point bit
                If anRec(nDstStartCopy) <> tSourceTrack.anRec(nSrcStartCopy) Then
                    anSig(nDstStartCopy) = anSig(nDstStartCopy) And -6503952
                End If
            End If
            ' The source's signal array is shared with the caller's structure, because ByVal
            ' copies only the array reference. The masking just applied to it is therefore visible
            ' to the caller.
            nSigToCopy = tSourceTrack.nNumSignals - nSrcStartCopy
            ' The destination is resized to end exactly after the copied tail, which can grow or
            ' shrink it. A cut at 10 and a copy from source index 4 of 9 signals copy 5 entries
            ' and give 15 signals.
            If (nDstStartCopy + nSigToCopy) <> nNumSignals Then
                nNumSignals = nDstStartCopy + nSigToCopy
                ReDim Preserve anRec(nNumSignals - 1)
                ReDim Preserve anSig(nNumSignals - 1)
            End If

            'most complex case
            If nSigToCopy > 0 Then
                ' When the cut slot and the source start share a record, their signal words are
                ' ORed. The result replaces the copied word after Array.Copy, so the destination's
                ' bits at that record survive.
                If nDstStartCopy > 0 And nDstStartCopy < nNumSignals Then
                    If tSourceTrack.anRec(nSrcStartCopy) = anRec(nDstStartCopy) Then
                        nCorrespondIndex = anSig(nDstStartCopy) Or tSourceTrack.anSig(nSrcStartCopy)
                    Else
                        nCorrespondIndex = 0
                    End If
                End If
                ' Reports the records where copying starts, read before Array.Copy overwrites the
                ' destination slot.
                nSrcStartRec = tSourceTrack.anRec(nSrcStartCopy)
                nDstStartRec = anRec(nDstStartCopy)
                Array.Copy(tSourceTrack.anRec, nSrcStartCopy, anRec, nDstStartCopy, nSigToCopy)
                Array.Copy(tSourceTrack.anSig, nSrcStartCopy, anSig, nDstStartCopy, nSigToCopy)
                If nCorrespondIndex <> 0 Then anSig(nDstStartCopy) = nCorrespondIndex
            End If
        End Sub
    End Structure
End Class
