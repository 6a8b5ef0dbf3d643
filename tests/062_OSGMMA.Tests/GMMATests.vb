<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each indicator of the GMMA library run as the host runs it (stubs/Host), on bars made here: the
''' close is 100 for 60 bars and 110 from rec 60 (2020-03-01) on. An EMA of n bars seeded at 100 is
''' then 100 + 10 * 2 / (n + 1) on rec 60, so EMA-3 is 105, EMA-5 103.33 ... EMA-60 100.33.
''' </summary>
Public Class GMMATests

    Private Shared Function HostRun(ByVal sClass As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSGMMATests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 69
            Dim fClose As Single = If(i < 60, 100, 110)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)

        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sPath}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub OverlayPlotsTheTwelveAveragesOnPrice()
        Dim sOut As String = HostRun("CGMMAInd")
        Assert.Equal(12, sOut.Split({"PlotPriceIndicator recs 0..69"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("2020-03-01  105" & vbLf & "    2020-03-02  107.5" & vbLf, sOut)
        Assert.Contains("2020-03-01  100.3279" & vbLf, sOut)
        Assert.Contains("GetEntryFilterData: returned False", sOut)
    End Sub

    <Fact>
    Public Sub DifferencesAddThePairsOfEachGroup()
        ' Short group (3-5)+(8-10)+(12-15): 1.6667 + 0.4040 + 0.2885 = 2.3592; long group
        ' (30-35)+(40-45)+(50-60): 0.0896 + 0.0530 + 0.0643 = 0.2069. The host prints the long
        ' array, then the short one.
        Dim sOut As String = HostRun("CGMMADInd")
        Assert.Contains("GetEntryFilterData: long, short", sOut)
        Assert.Contains("2020-03-01  0.2069  2.3592" & vbLf, sOut)
        Assert.Contains("2020-02-29  0  0" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub OscillatorIsShortSumLessLongSumWithItsAverageFromRecordSixty()
        ' 15.1622 - 2.8433 = 12.3189 on rec 60. Its 9-bar EMA starts there (not from the zeros
        ' before), then 12.3189 + 0.2 * (19.9507 - 12.3189) = 13.8453 on rec 61.
        Dim sOut As String = HostRun("CGMMAOscilattor")
        Assert.Contains("2020-03-01  12.3189" & vbLf & "    2020-03-02  13.8453" & vbLf, sOut)
        Assert.Contains("GetEntryFilterData: one array for long and short" & vbLf, sOut)
        Assert.Contains("2020-03-02  19.9507" & vbLf, sOut)
    End Sub

End Class
