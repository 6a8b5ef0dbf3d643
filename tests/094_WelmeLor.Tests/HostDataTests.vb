''' <summary>
''' The WelmeLor systems that need what the host builds from the bars: sessions of minute bars,
''' the monthly bars of daily ones, another symbol's bars (stubs/Host). Each system's signals show
''' from the end of its warm-up.
''' </summary>
Public Class HostDataTests

    Private Shared ReadOnly msFolder As String = Path.Combine(Path.GetTempPath(), "WelmeLorHostData")

    Private Shared Function Write(ByVal sName As String, ByVal oLines As List(Of String)) As String
        Directory.CreateDirectory(msFolder)
        Dim sPath As String = Path.Combine(msFolder, sName)
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemFloorBounce).Assembly.Location, sClass, sBars}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCr, "")
    End Function

    ''' <summary>
    ''' 5-minute bars, 79 a day from 09:30 to 16:00, on eight weekdays from Mon 2024-03-04. On days
    ''' 1 to 7 the close climbs from 100 by 0.1 a bar to 107.8; on day 8 (recs 553..631) from 100.05
    ''' by 0.2 a bar; every bar's high is 0.6 over its close, its low 0.4 under. Day 7's range (H
    ''' 108.4, L 99.6, C 107.8) gives day 8 the floor pivot 105.2667, S1 102.1333, R1 110.9333, S2
    ''' 96.4667, R2 114.0667.
    ''' </summary>
    Private Shared Function MinuteBars() As String
        Dim oLines As New List(Of String) From {"Date,Time,Open,High,Low,Close,Volume"}
        Dim dDay As New Date(2024, 3, 4)
        For nDay As Integer = 0 To 7
            For k As Integer = 0 To 78
                Dim fClose As Single = If(nDay < 7, 100 + k / 10.0F, 100.05F + k / 5.0F)
                oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:HH:mm},{2:0.00},{3:0.00},{4:0.00},{2:0.00},1000",
                                         dDay, dDay.AddHours(9.5).AddMinutes(5 * k), fClose, fClose + 0.6F, fClose - 0.4F))
            Next
            dDay = dDay.AddDays(If(dDay.DayOfWeek = DayOfWeek.Friday, 3, 1))
        Next
        Return Write("FLOOR.csv", oLines)
    End Function

    ''' <summary>
    ''' Day 8 pierces and closes back over S1 on bars 11 and 12 (closes 102.25, 102.45), under R1 on
    ''' bars 52..54 (110.45..110.85) and under R2 on bars 68..70 (113.65..114.05). Day 7's bounces
    ''' off its S1 (bars 22..25, recs 496..499) fall inside the warm-up of 500 bars.
    ''' </summary>
    <Fact>
    Public Sub FloorBounceTradesTheBouncesOffTheDaysLevels()
        Dim sOut As String = Run("CSystemFloorBounce", MinuteBars())
        Assert.Contains("warm-up: 500 bars, signals from rec 500 on" & vbLf & "CreateSignals: 8 signals" & vbLf &
                        "  2024-03-13 10:25  rec  564  enuSignalsLong" & vbLf & "  2024-03-13 10:30  rec  565  enuSignalsLong" & vbLf &
                        "  2024-03-13 13:50  rec  605  enuSignalsShort" & vbLf & "  2024-03-13 13:55  rec  606  enuSignalsShort" & vbLf &
                        "  2024-03-13 14:00  rec  607  enuSignalsShort" & vbLf &
                        "  2024-03-13 15:10  rec  621  enuSignalsShort" & vbLf & "  2024-03-13 15:15  rec  622  enuSignalsShort" & vbLf &
                        "  2024-03-13 15:20  rec  623  enuSignalsShort" & vbLf & "CreatePlot:", sOut)
        Assert.Contains("  PlotPriceLineEx rec 553 at 102.1333 to rec 631 at 102.1333" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Day 8's close crosses over R2 (114.0667) from bar 70 (114.05) to bar 71 (114.25): rec 624.
    ''' </summary>
    <Fact>
    Public Sub FloorBreakSecondBuysTheCloseOverR2()
        Dim sOut As String = Run("CSystemFloorBreakSecond", MinuteBars())
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2024-03-13 15:25  rec  624  enuSignalsLong" & vbLf, sOut)
        Assert.Contains("  PlotPriceLineEx rec 553 at 96.4667 to rec 631 at 96.4667" & vbLf & "  PlotPriceLineEx rec 553 at 114.0667 to rec 631 at 114.0667" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' 620 weekday bars from Tue 2019-01-01 whose close runs 100 + 10 sin(n / 8), a point either
    ''' side. The Daily systems take their levels from the month before, on the monthly bars the
    ''' host builds: on the session of Mon 2021-03-01 those of February 2021.
    ''' </summary>
    Private Shared Function DailyBars(ByRef adDate As List(Of Date), ByRef afClose As List(Of Single)) As String
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDay As New Date(2019, 1, 1)
        adDate = New List(Of Date)
        afClose = New List(Of Single)
        For n As Integer = 0 To 619
            Do While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
                dDay = dDay.AddDays(1)
            Loop
            Dim fClose As Single = CSng(Math.Round(100 + 10 * Math.Sin(n / 8.0), 2))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, fClose, fClose + 1, fClose - 1))
            adDate.Add(dDay)
            afClose.Add(fClose)
            dDay = dDay.AddDays(1)
        Next
        Return Write("DAILY.csv", oLines)
    End Function

    <Theory>
    <InlineData("CSystemFloorBounceDaily", "CreateSignals: 15 signals" & vbLf & "  2020-12-03  rec  502  enuSignalsShort")>
    <InlineData("CSystemFloorBreakCentralDaily", "CreateSignals: 0 signals")>
    <InlineData("CSystemFloorBreakFirstDaily", "CreateSignals: 5 signals" & vbLf & "  2020-12-04  rec  503  enuSignalsLong")>
    <InlineData("CSystemFloorBreakSecondDaily", "CreateSignals: 0 signals")>
    Public Sub DailySystemsUseTheMonthBefore(ByVal sClass As String, ByVal sSignals As String)
        Dim adDate As List(Of Date) = Nothing
        Dim afClose As List(Of Single) = Nothing
        Dim sOut As String = Run(sClass, DailyBars(adDate, afClose))
        Assert.Contains("warm-up: 500 bars, signals from rec 500 on" & vbLf & sSignals & vbLf, sOut)
        ' February 2021's high, low and close give the session of 2021-03-01 its line: R2 for Second
        ' Break, the pivot for Central Break, R1 for the others (to two decimals).
        Dim anFeb() As Integer = Enumerable.Range(0, adDate.Count).Where(Function(i) adDate(i).Year = 2021 AndAlso adDate(i).Month = 2).ToArray()
        Dim fHigh As Single = anFeb.Max(Function(i) afClose(i)) + 1
        Dim fLow As Single = anFeb.Min(Function(i) afClose(i)) - 1
        Dim fPivot As Single = (fHigh + fLow + afClose(anFeb.Last())) / 3
        Dim nMarch As Integer = anFeb.Last() + 1
        Dim fLevel As Single = If(sClass = "CSystemFloorBreakSecondDaily", fPivot + (fHigh - fLow), If(sClass = "CSystemFloorBreakCentralDaily", fPivot, 2 * fPivot - fLow))
        Dim sLevel As String = (Math.Truncate(fLevel * 100) / 100).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
        Assert.Matches("PlotPriceLineEx rec " & nMarch & " at " & Text.RegularExpressions.Regex.Escape(sLevel) & "\d* to rec \d+ at " & Text.RegularExpressions.Regex.Escape(sLevel), sOut)
    End Sub

    ''' <summary>
    ''' Weekday bars a point either side of 90 in December 2020, 100 in January and 110 in February,
    ''' each month's last closing 0.6 higher: March trades on February's pivot 110.2, bottom 110 and
    ''' top 110.4, not on January's 100.2, 100 and 100.4. Mon 2021-03-01 dips to 99.5 and closes at
    ''' 100.8, Tue 2021-03-02 dips to 109 and closes at 110.8. The newest bar is tested on its own
    ''' month's levels.
    ''' </summary>
    <Fact>
    Public Sub CentralBreakDailyTestsTheNewestBarOnItsOwnMonthsLevels()
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For Each dDay As Date In Enumerable.Range(0, 90).Select(Function(i) New Date(2020, 12, 1).AddDays(i)).Where(Function(d) d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday)
            Dim fBase As Single = If(dDay.Month = 12, 90, If(dDay.Month = 1, 100, 110))
            Dim fClose As Single = If(dDay.AddDays(If(dDay.DayOfWeek = DayOfWeek.Friday, 3, 1)).Month <> dDay.Month, fBase + 0.6F, fBase)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},1000", dDay, fBase, fBase + 1, fBase - 1, fClose))
        Next
        oLines.Add("2021-03-01,100,101,99.5,100.8,1000")
        Dim oSignals As New OSUtility.CSignals()
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(Write("CENTRAL.csv", oLines))
        Call New CSystemFloorBreakCentralDaily().CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, New OSIndi.CIndicatorLib())
        Assert.Equal(0, oSignals.NumberOfSignals)
        oLines.Add("2021-03-02,110,111,109,110.8,1000")
        oSignals = New OSUtility.CSignals()
        oDP = Host.CBarsDP.FromCsv(Write("CENTRAL.csv", oLines))
        Call New CSystemFloorBreakCentralDaily().CreateSignals(0, oDP.NumRec - 1, oDP, oSignals, New OSIndi.CIndicatorLib())
        Assert.Equal(1, oSignals.NumberOfSignals)
        Assert.Equal(oDP.NumRec - 1, oSignals.ArrRecordNumbers(0))
        Assert.Equal(EldeLin.enuSignals.enuSignalsLong, oSignals.ArrSignals(0))
    End Sub

    ''' <summary>
    ''' $SPX (in $SPX.csv beside the bars) climbs 0.1 a bar from 100; the stock is flat at 100 to rec
    ''' 40, then climbs a point a bar. On rec 47 its 20-bar change, 7%, first passes the index's
    ''' change (200 / 102.7 = 1.947%) plus the threshold of 5.
    ''' </summary>
    <Fact>
    Public Sub RelativePerformanceComparesWithTheIndexFile()
        Dim oIndex As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim oStock As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For n As Integer = 0 To 79
            Dim dDay As Date = New Date(2020, 1, 1).AddDays(n)
            oIndex.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{1},{1},{1},1000", dDay, 100 + n / 10.0F))
            oStock.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{1},{1},{1},1000", dDay, 100 + Math.Max(0, n - 40)))
        Next
        Write("$SPX.csv", oIndex)
        Dim sOut As String = Run("CSystemGRPOP", Write("RELATIVE.csv", oStock))
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-02-17  rec   47  enuSignalsLong" & vbLf, sOut)
    End Sub

End Class
