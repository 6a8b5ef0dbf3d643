''' <summary>
''' The CamPivot jobs on 5-minute bars, as the host runs them (stubs/Host reads the time column and
''' takes the sessions from the bars). Eight weekdays from Mon 2024-03-04, 79 bars a day from 09:30 to
''' 16:00; every day the close climbs from 100 by 0.1 a bar to 107.8, each bar half a point either
''' side. So each day's range is high 108.3, low 99.5, close 107.8, and the next day's Camarilla
''' levels are H4 112.64, H3 110.22, L3 105.38, L4 102.96 (range 8.8 x 1.1 = 9.68, over 2 and 4).
''' </summary>
Public Class HostIntradayTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSCamPivotIntraday.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Time,Open,High,Low,Close,Volume"}
        Dim dDay As New Date(2024, 3, 4)
        For nDay As Integer = 0 To 7
            For k As Integer = 0 To 78
                Dim fClose As Single = 100 + k / 10.0F
                oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:HH:mm},{2:0.00},{3:0.00},{4:0.00},{2:0.00},1000",
                                         dDay, dDay.AddHours(9.5).AddMinutes(5 * k), fClose, fClose + 0.5F, fClose - 0.5F))
            Next
            dDay = dDay.AddDays(If(dDay.DayOfWeek = DayOfWeek.Friday, 3, 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal sClass As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(indCamPivot).Assembly.Location, sClass, MakeBars()}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' From the second day on, the low rises back over L4 on bar 35 of the day (low 102.9 then
    ''' 103.0) and over L3 on bar 59 (105.3 then 105.4). The warm-up of 500 bars leaves days 7 and 8
    ''' (recs 474 and 553 on).
    ''' </summary>
    <Fact>
    Public Sub BounceExitsWhereTheLowComesBackOverTheSupports()
        Dim sOut As String = Run("sysCamBounce")
        Assert.Contains("CreateSignals: 4 signals" & vbLf &
                        "  2024-03-12 12:25  rec  509  enuSignalsExit" & vbLf &
                        "  2024-03-12 14:25  rec  533  enuSignalsExit" & vbLf &
                        "  2024-03-13 12:25  rec  588  enuSignalsExit" & vbLf &
                        "  2024-03-13 14:25  rec  612  enuSignalsExit" & vbLf, sOut)
        Assert.Contains("PlotPriceMultiPolyLine rec 553 at 102.96 to rec 631 at 102.96" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' The last session (recs 553..631) gets the levels of the day before, from the daily bars the
    ''' host builds of the minute bars; the lines start one bar before the open.
    ''' </summary>
    <Fact>
    Public Sub CamPivotDrawsTheLastSessionsLevels()
        Dim sOut As String = Run("indCamPivot")
        For Each sLevel As String In {"112.64", "110.22", "105.38", "102.96"}
            Assert.Contains("PlotPriceMultiPolyLine rec 552 at " & sLevel & " to rec 631 at " & sLevel & vbLf, sOut)
        Next
    End Sub

    ''' <summary>
    ''' 78 bars from open to close in 8 divisions gives 9 bars a section: the last session's sections
    ''' start at recs 553, 562 ... 625, each drawn as a separator; the ninth holds the last 7 bars.
    ''' </summary>
    <Fact>
    Public Sub TimeAxisDividesTheLastSession()
        Dim sOut As String = Run("indTimeAxis")
        Assert.Contains("  2024-03-13 10:10  1" & vbLf & "  2024-03-13 10:15  2" & vbLf, sOut)
        Assert.Contains("  2024-03-13 16:00  9" & vbLf, sOut)
        Assert.Contains("  2024-03-12 16:00  0" & vbLf, sOut)
        Assert.Contains("PlotPriceLine rec 562 at 0 to rec 562 at 1000000" & vbLf, sOut)
        Assert.Contains("PlotPriceLine rec 625 at 0 to rec 625 at 1000000" & vbLf, sOut)
    End Sub

End Class
