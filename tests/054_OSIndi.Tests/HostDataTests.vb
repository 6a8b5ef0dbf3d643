''' <summary>
''' Indicators on what the host hands with the bars from the files beside them (stubs/Host): the
''' COT reports of NAME.cot.csv and a future's type, margin and price factor of NAME.symbol.txt.
''' </summary>
Public Class HostDataTests

    ''' <summary>nBars weekday bars from Tue 2024-01-02, closes 100, 101 ..., high one above and low one below.</summary>
    Private Shared Function Bars(ByVal sSymbol As String, ByVal nBars As Integer) As String
        Dim sBars As String = IO.Path.Combine(IO.Path.GetTempPath(), sSymbol & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim d As Date = #1/2/2024#
        Do While oLines.Count <= nBars
            If d.DayOfWeek <> DayOfWeek.Saturday AndAlso d.DayOfWeek <> DayOfWeek.Sunday Then
                Dim c As Integer = 99 + oLines.Count
                oLines.Add(String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1},100", d, c, c + 1, c - 1))
            End If
            d = d.AddDays(1)
        Loop
        IO.File.WriteAllLines(sBars, oLines)
        Return sBars
    End Function

    ''' <summary>
    ''' Reports on 3 Jan (the bar of 2 Jan, before it, gets none) and the Tuesdays 9, 16 and 23 Jan; each holds until the next, the last only ends the
    ''' one before, so the bar of 23 Jan has none. Net long commercial 100 - 250 = -150, 200 - 100 = 100,
    ''' 150 - 100 = 50; the COT index over 2 reports scales commercial - non-commercial - unreportable
    ''' (-150 - 180 + 10 = -320, 100 + 50 - 30 = 120, 50 + 10 + 10 = 70) between its low and high:
    ''' 0 (one report), 100, then 70 in (70, 120) once -320 has left = 0.
    ''' </summary>
    <Fact>
    Public Sub COTIndicatorsReadTheReportsBesideTheBars()
        Dim sBars As String = Bars("WHEAT54", 16)
        IO.File.WriteAllLines(IO.Path.ChangeExtension(sBars, ".cot.csv"), {"Date,CommLong,CommShort,NonCommLong,NonCommShort,UnrepLong,UnrepShort",
            "2024-01-03,100,250,300,120,50,60", "2024-01-09,200,100,100,150,70,40", "2024-01-16,150,100,90,100,10,20", "2024-01-23,1,1,1,1,1,1"})
        Dim sOut As String = IndicatorHostTests.Host("run", GetType(CCOTNetLongs).Assembly.Location, "CCOTNetLongs", sBars).Replace(vbCrLf, vbLf)
        Assert.Contains("  2024-01-02  0" & vbLf & "  2024-01-03  -150" & vbLf, sOut)
        Assert.Contains("  2024-01-08  -150" & vbLf & "  2024-01-09  100" & vbLf, sOut)
        Assert.Contains("  2024-01-15  100" & vbLf & "  2024-01-16  50" & vbLf, sOut)
        Assert.Contains("  2024-01-22  50" & vbLf & "Plot:", sOut)
        sOut = IndicatorHostTests.Host("run", GetType(CCOTIndex).Assembly.Location, "CCOTIndex", sBars, "Periods=2").Replace(vbCrLf, vbLf)
        Assert.Contains("  2024-01-08  0" & vbLf & "  2024-01-09  100" & vbLf, sOut)
        Assert.Contains("  2024-01-15  100" & vbLf & "  2024-01-16  0" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Daily reports, commercial net long 5, 0, 10, 20, 15 (the others 0), over 3 reports: 20 comes
    ''' in as 5 leaves (neither low nor high), in (0, 20) = 100; 15 comes in as 0 (the low) leaves,
    ''' in (10, 20) = 50.
    ''' </summary>
    <Fact>
    Public Sub COTIndexSpansTheLastPeriodsReports()
        Dim sBars As String = Bars("CORN54", 7)
        IO.File.WriteAllLines(IO.Path.ChangeExtension(sBars, ".cot.csv"), {"Date,CommLong,CommShort,NonCommLong,NonCommShort,UnrepLong,UnrepShort",
            "2024-01-02,105,100,0,0,0,0", "2024-01-03,100,100,0,0,0,0", "2024-01-04,110,100,0,0,0,0", "2024-01-05,120,100,0,0,0,0",
            "2024-01-08,115,100,0,0,0,0", "2024-01-09,1,1,1,1,1,1"})
        Dim sOut As String = IndicatorHostTests.Host("run", GetType(CCOTIndex).Assembly.Location, "CCOTIndex", sBars, "Periods=3").Replace(vbCrLf, vbLf)
        Assert.Contains("  2024-01-05  100" & vbLf & "  2024-01-08  50" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Closes rising by 1 with high and low 1 off: true range 2, ADXR 100 once warmed up, so
    ''' 100 x 2 x (50 / Sqrt(2500) / 150) x 100 = 133.3333. Bars without the file are a stock's,
    ''' which the index is not for.
    ''' </summary>
    <Fact>
    Public Sub CommoditySelectionIndexTakesTheFuturesMarginAndPriceFactor()
        Dim sBars As String = Bars("ES54", 40)
        Dim sFacts As String = IO.Path.ChangeExtension(sBars, ".symbol.txt")
        IO.File.Delete(sFacts)
        Assert.Contains("GetEntryFilterData: returned False", IndicatorHostTests.Host("run", GetType(CCommoditySelectionIndex).Assembly.Location, "CCommoditySelectionIndex", sBars, "Periods=5"))
        IO.File.WriteAllLines(sFacts, {"Type=Future", "Margin=2500", "PriceFactor=50"})
        Assert.Contains("  2024-02-26  133.3333", IndicatorHostTests.Host("run", GetType(CCommoditySelectionIndex).Assembly.Location, "CCommoditySelectionIndex", sBars, "Periods=5"))
    End Sub

End Class
