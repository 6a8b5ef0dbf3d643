<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The divergence systems run as the host runs them (stubs/Host), on bars made here: 45 bars
''' alternating 99/101, then legs of 10 bars down 3 a bar (low 69, rec 54), 6 up 2, 10 down 2 (low
''' 61, rec 70), 6 up 2, 10 down 1, 12 up 2, and the same mirrored upward (highs 117 at rec 108 and
''' 125 at rec 124); each bar spans half a point either side of its close. The second leg of each
''' kind makes the new extreme more slowly, so the indicator does not follow price there.
''' </summary>
Public Class DivergenceTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSDivergenceTradingModuleTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim anLegs(,) As Integer = {{10, -3}, {6, 2}, {10, -2}, {6, 2}, {10, -1}, {12, 2},
                                    {10, 3}, {6, -2}, {10, 2}, {6, -2}, {10, 1}, {12, -2}}
        Dim anCloses As New List(Of Integer)
        For i As Integer = 0 To 44
            anCloses.Add(If(i Mod 2 = 0, 99, 101))
        Next
        For nLeg As Integer = 0 To anLegs.GetUpperBound(0)
            For i As Integer = 1 To anLegs(nLeg, 0)
                anCloses.Add(anCloses(anCloses.Count - 1) + anLegs(nLeg, 1))
            Next
        Next
        For i As Integer = 0 To anCloses.Count - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), anCloses(i), anCloses(i) + 0.5, anCloses(i) - 0.5))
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
    Public Sub RsiDivergenceSignalsInTheIndicatorsDirection()
        Dim sOut As String = Run("CSystemRSIDS")
        ' Price low 68.5 (rec 54) then 60.5 (rec 70); RSI low 18.26 then 22.36: long once both second
        ' pivots are confirmed (rec 72). Highs 117.5 then 125.5 against a lower RSI high: short.
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   72  enuSignalsLong", sOut)
        Assert.Contains("rec  126  enuSignalsShort", sOut)
        Assert.Contains("PlotFullLine rec 54 at 18.2634 to rec 70 at 22.3599", sOut)
        Assert.Contains("PlotPriceLine rec 54 at 68.5 to rec 70 at 60.5", sOut)
    End Sub

    <Fact>
    Public Sub RocDivergenceSignalsInTheIndicatorsDirection()
        Dim sOut As String = Run("CSystemROCDS")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   74  enuSignalsLong", sOut)
        Assert.Contains("rec  129  enuSignalsShort", sOut)
        Assert.Contains("PlotPriceLine rec 108 at 117.5 to rec 124 at 125.5", sOut)
    End Sub

    <Fact>
    Public Sub ALaterStartFindsTheSameDivergences()
        ' From rec 20 the RSI has no value before rec 34; its lead-in of zeros makes no pivot.
        Dim oDP As Host.CBarsDP = Host.CBarsDP.FromCsv(MakeBars())
        Dim oSignals As New OSUtility.CSignals()
        Call New CSystemRSIDS().CreateSignals(20, oDP.NumRec - 1, oDP, oSignals, New OSIndi.CIndicatorLib())
        Assert.Equal(2, oSignals.NumberOfSignals)
        Assert.Equal(72, oSignals.ArrRecordNumbers(0))
        Assert.Equal(126, oSignals.ArrRecordNumbers(1))
    End Sub

End Class
