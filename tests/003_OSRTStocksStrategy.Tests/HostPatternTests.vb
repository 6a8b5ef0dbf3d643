''' <summary>
''' The Support and Resistance pattern run as the host runs a pattern (stubs/Host): the patterns
''' FindPatterns finds over all bars, then what PlotAllPatterns draws.
''' </summary>
Public Class HostPatternTests

    ''' <summary>
    ''' 60 bars swinging 1.5 about 100 every 10 bars, then 15 bars climbing 1.5 a bar; each bar opens
    ''' at the prior close and spans a point past both, so the swing highs reach 102.43 (rec 12, 22 ...)
    ''' and the lows 97.57. The climb first closes over the resistance on rec 62 (103.62, Mar 3).
    ''' </summary>
    <Fact>
    Public Sub SupportResistanceFindsTheBreakOfTheRange()
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSRTStocksPattern.bars.csv")
        Dim afClose As New List(Of Double)(Enumerable.Range(0, 60).Select(Function(i) 100 + 1.5 * Math.Sin(2 * Math.PI * i / 10)))
        For n As Integer = 1 To 15
            afClose.Add(afClose(afClose.Count - 1) + 1.5)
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
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CPatternSupportResistance).Assembly.Location, "CPatternSupportResistance", sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Dim sOut As String = oOut.ToString().Replace(vbCr, "")
        Assert.Contains("FindPatterns: 10 patterns" & vbLf, sOut)
        Assert.Contains("  enuPatternFormed enuLong 2020-01-13..2020-03-03 (formed 2020-03-03): Resistance Break (4) [M-RB-5-4]" & vbLf, sOut)
        Assert.Contains("PlotAllPatterns:" & vbLf & "  PlotPriceMultiPolyLine rec 7 at 97.57 to rec 21 at 97.57" & vbLf &
                        "  PlotPriceMultiPolyLine rec 12 at 102.43 to rec 26 at 102.43" & vbLf, sOut)
    End Sub

End Class
