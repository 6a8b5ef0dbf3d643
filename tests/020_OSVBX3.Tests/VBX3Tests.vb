<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The VBX-3 library run as the host runs it (stubs/Host), on bars made here: up 1 a bar from 100
''' to 219 (rec 119), a dip of 8 a bar to 195 (rec 122), then up 1 a bar again; each bar spans half
''' a point either side of its close.
''' </summary>
Public Class VBX3Tests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSVBX3Tests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim nClose As Integer
        For i As Integer = 0 To 199
            nClose = If(i < 120, 100 + i, If(i < 123, 219 - 8 * (i - 119), 195 + (i - 122)))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), nClose, nClose + 0.5, nClose - 0.5))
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
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub SystemBuysThreeClosesLowInTheBandDuringAStrongTrend()
        ' Recs 122..124 close in the bottom fifth of the 20-bar band while the trend intensity is 100.
        Dim sOut As String = Run("CSystemVBX3")
        Assert.Contains("rec  124  enuSignalsLong", sOut)
        ' Before rec 90 the trend intensity index has no value yet (0), so a steady rise reads as a
        ' weak trend at the top of the band; the warm-up covers all of those.
        Assert.DoesNotContain("rec   89  enuSignalsShort", sOut)
        Assert.Equal(90, New CSystemVBX3().WarmupPeriod(Nothing))
        Assert.Contains("CreateSignals: 1 signals", sOut)
    End Sub

    <Fact>
    Public Sub StopExitsWhenTheCloseCrossesTheFiveBarAverage()
        Dim sOut As String = Run("CStopVBX3")
        ' Short from rec 21: the first close under its 5-bar average is the dip at rec 120.
        Assert.Contains("short entry 2020-01-22 (rec 21) at 121: exit 2020-04-30 (rec 120)", sOut)
        ' Long from rec 121: 198 on rec 125 is over the average of 203, 195, 196, 197, 198 (197.8).
        Assert.Contains("long  entry 2020-05-01 (rec 121) at 203: exit 2020-05-05 (rec 125)", sOut)
        Assert.Contains("[enuStopMovAvgXOver]", sOut)
    End Sub

End Class
