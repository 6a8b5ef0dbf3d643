<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The VWAP jobs run as the host runs them (stubs/Host), on daily bars made here (one a day from
''' 2020-01-01, volume 1000). With Boundary 1 (a day) each daily bar is its own VWAP period, so VWAP
''' is the bar's typical price (H + L + C) / 3 from rec 1 (rec 0 only starts the first period).
''' Expected values were worked out by hand.
''' </summary>
Public Class ProfitBandsTests

    ''' <summary>
    ''' Close 100, low 99.5; the high is 100.5 on even records and 103.5 on odd ones, so the typical
    ''' price is 100 / 101 and |VWAP - close| alternates 0 / 1: over Periods 2 its deviation is 0.5.
    ''' Rec 30 closes at 97 (97.5 / 96.5); rec 31 is back at 100 on a 100.5 / 97.5 bar (typical 99.33,
    ''' so its deviation with rec 30 is 0.33). bFlat: every bar 100 ± 0.5.
    ''' </summary>
    Private Shared Function MakeBars(ByVal bFlat As Boolean) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSProfitBandsTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose, fUp, fDown As Single
        For i As Integer = 0 To 39
            fClose = If(i = 30 AndAlso Not bFlat, 97, 100)
            fUp = If(i Mod 2 = 1 AndAlso Not bFlat, 3.5F, 0.5F)
            fDown = 0.5F
            If i = 31 AndAlso Not bFlat Then
                fUp = 0.5F
                fDown = 2.5F
            End If
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + fUp, fClose - fDown))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal bFlat As Boolean, ByVal ParamArray asParams() As String) As String
        Dim asArgs() As String = {"run", GetType(CVWAPIndicator).Assembly.Location, sClass, MakeBars(bFlat)}.Concat(asParams).ToArray()
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub VwapIsEachDaysTypicalPrice()
        Dim sOut As String = Run("CVWAPIndicator", False)
        Assert.Contains("  2020-01-01  0" & vbLf, sOut)
        Assert.Contains("  2020-01-02  101" & vbLf, sOut)
        Assert.Contains("  2020-01-03  100" & vbLf, sOut)
        Assert.Contains("  2020-01-31  97" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Plot Band 1 (the first band pair): one deviation (0.5) either side of the typical price, 100.5 / 101.5 on rec 27 (VWAP 101).
    ''' </summary>
    <Fact>
    Public Sub BandsLieOneDeviationOfVwapLessCloseAway()
        Dim sOut As String = Run("CVWAPBandsIndicator", False, "Periods=2", "Plot Band=1")
        Assert.Contains("  2020-01-28  100.5  101.5" & vbLf, sOut)
        Assert.Contains("  2020-01-31  96.5  97.5" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Outer bands are 3 deviations away. Rec 30: the close falls from 100 through the upper outer
    ''' band 97 + 1.5 = 98.5 (short); rec 31: it climbs from 97 through the lower outer band
    ''' 99.33 - 1 = 98.33 (long). Elsewhere closes stay inside.
    ''' </summary>
    <Fact>
    Public Sub MaxReversalTradesACloseBackInsideTheOuterBand()
        Dim sOut As String = Run("CSystemVWAPMaxReversal", False, "Periods=2")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   30  enuSignalsShort", sOut)
        Assert.Contains("rec   31  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Use Band 2 (two deviations, 101 + 1 = 102 on odd records): the 103.5 high pierces it and the
    ''' close of 100 is back below, a short on every odd record from 3 (rec 1 still has rec 0's
    ''' VWAP of 0 in its deviation) but 31, where the 97.5 low pierces 99.33 - 0.67 and the close is
    ''' back above: a long. Even bars touch neither band.
    ''' </summary>
    <Fact>
    Public Sub ReversalShortsAHighThroughTheBandClosingBelowIt()
        Dim sOut As String = Run("CSystemVWAPReversal", False, "Periods=2")
        Assert.Contains("CreateSignals: 19 signals", sOut)
        Assert.Contains("rec    3  enuSignalsShort", sOut)
        Assert.Contains("rec   39  enuSignalsShort", sOut)
        Assert.DoesNotContain("rec    1  enuSignals", sOut)
        Assert.Contains("rec   31  enuSignalsLong", sOut)
        Assert.DoesNotContain("rec   31  enuSignalsShort", sOut)
    End Sub

    ''' <summary>
    ''' VWMA(2) of the closes at rec 31, (97 + 100) / 2 = 98.5, is below the lower inner band
    ''' 99.33 - 0.67 = 98.67, and the bar dips under VWAP (97.5) to close above it (100): a long.
    ''' Nowhere else is the average below the inner band.
    ''' </summary>
    <Fact>
    Public Sub PullBackBuysADipThroughVwapWhileTheAverageLagsBelowTheBands()
        Dim sOut As String = Run("CSystemVWAPPullBack", False, "Periods=2", "VWMA Periods=2")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   31  enuSignalsLong", sOut)
    End Sub

    ''' <summary>
    ''' Flat bars: all bands are 100 and ATR(14) is 1, so the loss level is the band less 0.1 ATR
    ''' (99.9) for a long and above it (100.1) for a short; the 99.5 low / 100.5 high reach it at once.
    ''' The stop runs when ATR Period is above 0 (in the Points unit); with ATR Period 0 or less it sets no stop.
    ''' </summary>
    <Fact>
    Public Sub FixedLossStopsACushionBeyondTheBand()
        Dim sOut As String = Run("CVWAPFixedLossStop", True, "Periods (Bands)=5")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 100: exit 2020-01-21 (rec 20) at level 99.9 [enuStopSystemDefined]", sOut)
        Assert.Contains("short entry 2020-01-22 (rec 21) at 100: exit 2020-01-22 (rec 21) at level 100.1 [enuStopSystemDefined]", sOut)
    End Sub

    ''' <summary>
    ''' Use Band 0 takes VWAP (100) as the target: the bar's high (long) or low (short) reaches it on the
    ''' entry bar.
    ''' </summary>
    <Fact>
    Public Sub ProfitStopTakesProfitAtVwap()
        Dim sOut As String = Run("CVWAPProfitStop", True, "Periods (Bands)=5")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 100: exit 2020-01-21 (rec 20)", sOut)
        Assert.Contains("[enuStopFixedProfit]", sOut)
    End Sub

End Class
