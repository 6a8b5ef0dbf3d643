''' <summary>
''' The Spectrum indicator's heat map as the host records it (stubs/Host prints each row's period
''' and its colors, RRGGBB, record by record).
''' </summary>
Public Class HostHeatmapTests

    ''' <summary>
    ''' 200 daily bars closing at 100 + 5 sin(2 pi n / 20): the dominant period comes out at 19.86,
    ''' the row nearest 20, and that row is the hottest (white) on the last record, while the row of
    ''' period 6 is at the cold end there.
    ''' </summary>
    <Fact>
    Public Sub SpectrumDrawsTheCycleAsTheHottestRow()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSAdvancedCycleTraderHeatmap.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 199
            Dim fClose As Double = 100 + 5 * Math.Sin(2 * Math.PI * i / 20)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},1000", New Date(2020, 1, 1).AddDays(i), fClose, fClose + 1, fClose - 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSpectrumIndicator).Assembly.Location, "CSpectrumIndicator", sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Dim sOut As String = oOut.ToString().Replace(vbCr, "")
        Assert.Contains("  2020-07-18  19.86" & vbLf, sOut)
        Assert.Equal(100, Text.RegularExpressions.Regex.Matches(sOut, "PlotFullHeatmap row at").Count)
        Assert.Matches("PlotFullHeatmap row at 19\.86 recs 0\.\.199: ([0-9A-F]{6} ){199}FFFFFF" & vbLf, sOut)
        Assert.Matches("PlotFullHeatmap row at 6 recs 0\.\.199: ([0-9A-F]{6} ){199}FF0000" & vbLf, sOut)
    End Sub

End Class
