''' <summary>
''' The seasonality data base of 027 (and 029, 074, 075, 100, 101) is built once, in EldeLin. The
''' host derives its seasonal curve from it (stubs/Host CHostSeasonality: NAME.seasonality.csv beside
''' the bars) and hands it out with the bars (COTDPBase.SeasonalityData); OSIndi's Seasonality
''' indicator reads the curve through it, run as the host runs it (Host.exe run).
''' </summary>
Public Class SeasonalityTests

    ''' <summary>The indicator through the host on five bars, with the curve asCurve (Nothing: no curve file).</summary>
    Private Shared Function Run(ByVal asCurve() As String) As String
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "VTBase80Seasonality")
        IO.Directory.CreateDirectory(sDir)
        Dim sBars As String = IO.Path.Combine(sDir, "CORN.csv")
        IO.File.WriteAllLines(sBars, {"Date,Open,High,Low,Close,Volume"}.Concat(
            {"2023-01-01", "2023-07-02", "2023-10-01", "2023-12-31", "2024-04-01"}.Select(Function(s) s & ",1,1,1,1,1")))
        Dim sCurve As String = IO.Path.Combine(sDir, "CORN.seasonality.csv")
        If asCurve Is Nothing Then IO.File.Delete(sCurve) Else IO.File.WriteAllLines(sCurve, asCurve)
        Dim oOut As New IO.StringWriter()
        Dim oOld As IO.TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(OSIndi.CSeasonalityIndicator).Assembly.Location, "CSeasonalityIndicator", sBars}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' Each bar takes the curve point of its day of the year: day / year length x (points - 1),
    ''' rounded. With 5 points: 1 Jan 2023 gives 0.01 (point 0), 2 Jul 2023 day 183 gives 2.005
    ''' (point 2), 1 Oct 2023 day 274 gives 3.003 (point 3), 31 Dec 2023 gives 4, and 1 Apr 2024
    ''' (leap year) day 92 gives 92 / 366 x 4 = 1.005 (point 1).
    ''' </summary>
    <Fact>
    Public Sub TheIndicatorReadsTheHostsSeasonalCurveAtEachBarsDayOfTheYear()
        Assert.Contains("one array for long and short" & vbLf & "  2023-01-01  10" & vbLf & "  2023-07-02  30" & vbLf &
                        "  2023-10-01  40" & vbLf & "  2023-12-31  50" & vbLf & "  2024-04-01  20" & vbLf, Run({"Curve", "10", "20", "30", "40", "50"}))
    End Sub

    <Fact>
    Public Sub WithoutACurveOrWithAnEmptyOneThereIsNoIndicator()
        Assert.Contains("GetEntryFilterData: returned False" & vbLf & "Plot:" & vbLf & "  (nothing plotted)", Run(Nothing))
        Assert.Contains("GetEntryFilterData: returned False", Run({"Curve"}))
    End Sub

End Class
