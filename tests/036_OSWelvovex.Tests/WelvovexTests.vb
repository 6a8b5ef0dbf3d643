<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the library run as the host runs it (stubs/Host), on bars made here: the close falls 1
''' a bar from 120 (rec 0) to 100 (rec 20), rises to 120 (rec 40) and falls to 100 (rec 60); every bar
''' spans half a point either side of its close. Expected records were worked out by hand.
''' </summary>
Public Class WelvovexTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSWelvovexTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 60
            fClose = If(i <= 20, 120 - i, If(i <= 40, 100 + (i - 20), 120 - (i - 40)))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal nExpected As Integer, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ' With every ROC and SMA period 1 the KST is 10 one-bar rates of change: -1000/101 = -9.90 on
    ' rec 20, +1000/100 = 10 on rec 21, 1000/101 = 9.90 on rec 22.
    Private Shared ReadOnly masOneBarKST() As String = {"Rate of Change Periods 1=1", "Rate of Change Periods 2=1", "Rate of Change Periods 3=1",
                                                        "Rate of Change Periods 4=1", "Simple Moving Average 1=1", "Simple Moving Average 2=1"}

    <Fact>
    Public Sub KstCrossoverSignalsWhereTheKstCrossesItsAverage()
        ' Rec 21: KST 10 above its 3-bar average -3.24 after -9.90 at or under -9.80: long. Rec 23:
        ' KST 9.80 under its average 9.90 after 9.90 above 3.33: short. The KST then keeps falling.
        Dim sOut As String = HostRun(0, "CSystemKST_C", masOneBarKST.Concat({"Moving Average Period=3"}).ToArray())
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   21  enuSignalsLong", sOut)
        Assert.Contains("rec   23  enuSignalsShort", sOut)
        Assert.Contains("2020-01-22  10" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub KstReversalSignalsOnEveryBarTheKstFallsAboveZero()
        ' The KST falls while positive on recs 22..40 (19 shorts); while negative it only falls.
        Dim sOut As String = HostRun(0, "CSystemKST_R", masOneBarKST)
        Assert.Contains("CreateSignals: 19 signals", sOut)
        Assert.Contains("rec   22  enuSignalsShort", sOut)
        Assert.Contains("rec   40  enuSignalsShort", sOut)
        Assert.DoesNotContain("enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub RsiAverageCrossoverSignalsWhenTheRsiAverageTurnsUnderItsAverage()
        ' RSI(3) is 0 on the fall, so the RSI average is 0 up to rec 20 and the upturn is not a
        ' crossing (zeros are skipped). On rec 41 the RSI average drops to 88.86 under its own
        ' 3-bar average after 99.95 above it: short.
        Dim sOut As String = HostRun(0, "CSystemRSM_C", "RSI Periods=3", "Moving Average Periods=3", "Crossover Periods=3")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec   41  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub RsiAverageIndicatorIsTheSimpleAverageOfTheRsi()
        ' Wilder RSI(3) on rec 21: gain 1/3, loss 2/3, RSI 33.33; rec 22: 55.56. Their 3-bar
        ' averages with the zeros before: 11.11 and 29.63.
        Dim sOut As String = HostRun(0, "CIndMovingAverageOfRSIIndicator", "Relative Strength Periods=3", "Moving Average Periods=3")
        Assert.Contains("2020-01-22  11.1111" & vbLf, sOut)
        Assert.Contains("2020-01-23  29.6296" & vbLf, sOut)
        Assert.Contains("PlotFullIndicator recs 6..60", sOut)
    End Sub

    <Fact>
    Public Sub RsiAverageIndicatorRefusesPeriodsUnderThree()
        Dim sOut As String = HostRun(2, "CIndMovingAverageOfRSIIndicator", "Moving Average Periods=2")
        Assert.Contains("Moving Average Periods must be greater than two (2).", sOut)
    End Sub

End Class
