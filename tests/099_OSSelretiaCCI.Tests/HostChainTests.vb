''' <summary>
''' The CCI stops that take effect only once the CCI has its bars, run on the host's chain of
''' trades (stubs/Host), which tries the next bar where a trade finds no exit. Bars one a day from
''' 2020-01-01 closing at 100 + 5 sin(2 pi n / 20), a point either side, to rec 59, then flat at 100.
''' </summary>
Public Class HostChainTests

    Private Shared Function Run(ByVal sClass As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSSelretiaCCIChain.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 79
            Dim fClose As Double = If(i < 60, 100 + 5 * Math.Sin(2 * Math.PI * i / 20), 100)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},1000", New Date(2020, 1, 1).AddDays(i), fClose, fClose + 1, fClose - 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CStops_WCIZLCross).Assembly.Location, sClass, sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCr, "")
    End Function

    ''' <summary>
    ''' With CCI Periods 14 the stop takes no entry before rec 28; from there each trade ends where
    ''' the price, and with it the CCI, crosses the middle against it: recs 30, 40, 50, 60.
    ''' </summary>
    <Fact>
    Public Sub ZeroLineCrossExitsOnceTheCciHasItsBars()
        Assert.Contains("  long  entry 2020-01-21 (rec 20) at 100: no exit up to the last bar, level 0" & vbLf &
                        "  no exit either for the entries of recs 21..27, each the other way" & vbLf &
                        "  long  entry 2020-01-29 (rec 28) at 102.94: exit 2020-01-31 (rec 30) at level 0 [enuStopFixedLoss]" & vbLf &
                        "  short entry 2020-02-01 (rec 31) at 98.45: exit 2020-02-10 (rec 40) at level 0 [enuStopFixedLoss]" & vbLf, Run("CStops_WCIZLCross"))
    End Sub

    ''' <summary>
    ''' The CCI swings widely while the price swings; once the price has been flat for a CCI window
    ''' (14 bars from rec 60) the CCI stays put, and its 5-bar range first falls under the cushion
    ''' of 5 on rec 77.
    ''' </summary>
    <Fact>
    Public Sub FlatExitsWhenTheCciStopsMoving()
        Assert.Contains("  long  entry 2020-01-21 (rec 20) at 100: exit 2020-03-18 (rec 77) at level 0 [enuStopFixedLoss]" & vbLf, Run("CStops_WCIFlat"))
    End Sub

End Class
