''' <summary>
''' The Trendlines pattern run as the host runs a pattern (stubs/Host): the patterns FindPatterns
''' finds over all bars, then what PlotAllPatterns draws.
''' </summary>
Public Class HostPatternTests

    ''' <summary>
    ''' 60 bars climbing 0.5 a bar with a swing of 3 every 10 bars, then 15 bars falling 2 a bar; each
    ''' bar opens at the prior close and spans a point past both. The line under the lows runs 0.5 a
    ''' bar from rec 8 (99.65) and rec 9 (100.15); the fall closes under it on rec 61 (Mar 2), where
    ''' the line from rec 9 stands at 127.08.
    ''' </summary>
    <Fact>
    Public Sub TrendlinesFindTheBreakOfTheRisingLine()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSTLBSystemsPattern.bars.csv")
        Dim afClose As New List(Of Double)(Enumerable.Range(0, 60).Select(Function(i) 100 + 0.5 * i + 3 * Math.Sin(2 * Math.PI * i / 10)))
        For n As Integer = 1 To 15
            afClose.Add(afClose(afClose.Count - 1) - 2)
        Next
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To afClose.Count - 1
            Dim fOpen As Double = afClose(Math.Max(0, i - 1))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{4:0.00},1000",
                                     New Date(2020, 1, 1).AddDays(i), fOpen, Math.Max(fOpen, afClose(i)) + 1, Math.Min(fOpen, afClose(i)) - 1, afClose(i)))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CPatternTrendlines).Assembly.Location, "CPatternTrendlines", sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Dim sOut As String = oOut.ToString().Replace(vbCr, "")
        Assert.Contains("FindPatterns: 14 patterns" & vbLf, sOut)
        Assert.Contains("  enuPatternFormed enuShort 2020-01-10..2020-03-02 (formed 2020-03-02): Trend Line Break (5+) [S-TLB-P13-5+]" & vbLf, sOut)
        Assert.Contains("  PlotPriceMultiPolyLine rec 9 at 100.15 to rec 61 at 127.0786" & vbLf, sOut)
    End Sub

End Class
