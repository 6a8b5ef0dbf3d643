<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The NSP-33 systems run as the host runs a system (stubs/Host run), on bars made here; each bar's
''' high and low lie the given half-range either side of its close.
''' </summary>
Public Class NSP33Tests

    Private Shared Function Bars(ByVal sName As String, ByVal afClose() As Single, ByVal afHalfRange() As Single) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), sName & ".bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                       New DateTime(2020, 1, 1).AddDays(i), afClose(i), afClose(i) + afHalfRange(i), afClose(i) - afHalfRange(i)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal sClass As String, ByVal sBars As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub LongOnTheHigherLowAfterALowerLow()
        ' Flat at 100 to rec 100, then legs of 1 a bar: lows 95 (rec 105), 90 (rec 130), 93 (rec 147),
        ' highs 105 and 100 between; half-range 0.5. The higher low 92.5 after the lower low 89.5
        ' (17 bars back) is confirmed at rec 149, whose close 95 is over 93 + ATR(10) 1.5.
        Dim oClose As New List(Of Single)(Enumerable.Repeat(100.0F, 101))
        For Each fTo As Single In {95, 105, 90, 100, 93, 103}
            Do While oClose(oClose.Count - 1) <> fTo
                oClose.Add(oClose(oClose.Count - 1) + Math.Sign(fTo - oClose(oClose.Count - 1)))
            Loop
        Next
        oClose.AddRange(Enumerable.Repeat(103.0F, 13))
        Dim sOut As String = HostRun("CNSP33System", Bars("NSP33W", oClose.ToArray(), Enumerable.Repeat(0.5F, oClose.Count).ToArray()))
        Assert.Contains("CreateSignals: 1 signals" & vbLf & "  2020-05-29  rec  149  enuSignalsLong" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub NNLongHoldsOffWhileShortVolatilityRunsHigh()
        ' 200 bars at 100, half-range 0.5 but 3 on recs 150..159: the 10-bar volatility/price ratio
        ' is over 1.25 times the 100-bar one on recs 151..174, so longs stop there; they start at
        ' rec 105 (the warmup).
        Dim afHalf() As Single = Enumerable.Range(0, 200).Select(Function(i) If(i >= 150 AndAlso i < 160, 3.0F, 0.5F)).ToArray()
        Dim sOut As String = HostRun("CNSP33NNLongFilterSystem", Bars("NSP33NN", Enumerable.Repeat(100.0F, 200).ToArray(), afHalf))
        Assert.Contains("CreateSignals: 71 signals" & vbLf & "  2020-04-15  rec  105  enuSignalsLong" & vbLf, sOut)
        Assert.Contains("rec  150  enuSignalsLong" & vbLf & "  2020-06-24  rec  175  enuSignalsLong" & vbLf, sOut)
    End Sub

End Class
