''' <summary>
''' The pair indicators on a pair chart: the host takes the bars as the first leg and reads the
''' second from NAME.pair.csv beside them (stubs/Host). Leg 1 closes at 100 + n on day n from
''' 2020-01-01; leg 2 closes at fnLeg2(n).
''' </summary>
Public Class HostPairTests

    ''' <summary>
    ''' Leg 2 follows leg 1 to rec 19 and mirrors it from rec 20 (200 - leg 1).
    ''' </summary>
    Private Shared ReadOnly MIRRORED As Func(Of Integer, Integer) = Function(n) If(n < 20, 100 + n, 100 - n)

    Private Shared Function Run(ByVal sClass As String, ByVal nBars As Integer, ByVal fnLeg2 As Func(Of Integer, Integer), Optional ByVal nLeg2Missing As Integer = -1) As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "OSPairTraderHostPair")
        Directory.CreateDirectory(sFolder)
        Dim oLeg1 As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim oLeg2 As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For n As Integer = 0 To nBars - 1
            Dim dDay As Date = New Date(2020, 1, 1).AddDays(n)
            Dim nLeg2 As Integer = fnLeg2(n)
            oLeg1.Add(String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, 100 + n, 101 + n, 99 + n))
            If n <> nLeg2Missing Then oLeg2.Add(String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, nLeg2, nLeg2 + 1, nLeg2 - 1))
        Next
        Dim sBars As String = Path.Combine(sFolder, "LEG.csv")
        File.WriteAllLines(sBars, oLeg1)
        File.WriteAllLines(Path.Combine(sFolder, "LEG.pair.csv"), oLeg2)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CPairTraderRatio).Assembly.Location, sClass, sBars}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCr, "")
    End Function

    ''' <summary>
    ''' Leg 1 over leg 2: 1 while they move together, 130 / 70 = 1.8571 on rec 30.
    ''' </summary>
    <Fact>
    Public Sub PriceRatioIsTheFirstLegOverTheSecond()
        Dim sOut As String = Run("CPairTraderRatio", 50, MIRRORED)
        Assert.Contains("  2020-01-20  1" & vbLf, sOut)
        Assert.Contains("  2020-01-31  1.8571" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Over 14 bars the legs correlate fully while they move together (1 on rec 19) and inversely
    ''' once the window holds only mirrored bars (-1 from rec 33).
    ''' </summary>
    <Fact>
    Public Sub CorrelationTurnsWhenTheSecondLegMirrorsTheFirst()
        Dim sOut As String = Run("CPairCorrelation", 50, MIRRORED)
        Assert.Contains("  2020-01-20  1" & vbLf, sOut)
        Assert.Contains("  2020-02-03  -1" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' Leg 2 (50 + n) is drawn times the pair ratio, (100 + n) / (50 + n), on leg 1's level: 53
    ''' on rec 3 becomes 103. The labels sit at the lowest value, 100: leg 1's on rec 1; on 12 bars
    ''' its width in pixels is more than the bars left, so it is turned into bars on the 800-pixel
    ''' chart (some 0.4 of a 67-pixel bar) and leg 2's label follows on rec 2.
    ''' </summary>
    <Fact>
    Public Sub PairsDrawsTheSecondLegOnTheFirstLegsLevelAndLabelsBoth()
        Dim sOut As String = Run("CPairTrader", 12, Function(n) 50 + n)
        Dim sLeg2 As String = sOut.Substring(sOut.LastIndexOf("PlotFullIndicator recs 0..11"))
        Assert.Contains("    2020-01-04  103" & vbLf, sLeg2)
        Assert.Contains("  PlotFullText rec 1 at 100: -LEG" & vbLf, sOut)
        Assert.Contains("  PlotFullText rec 2 at 100: -LEG.pair" & vbLf, sOut)
    End Sub

    ''' <summary>
    ''' On two bars the second label would start past the last bar, so it is left out.
    ''' </summary>
    <Fact>
    Public Sub PairsLeavesOutTheSecondLabelWhereNoBarIsLeft()
        Dim sOut As String = Run("CPairTrader", 2, Function(n) 50 + n)
        Assert.Contains("  PlotFullText rec 1 at 100: -LEG" & vbLf, sOut)
        Assert.DoesNotContain("-LEG.pair", sOut)
    End Sub

    ''' <summary>
    ''' Leg 2 has no bar on rec 5, so it gives one value fewer than leg 1 over the chart's dates:
    ''' Pairs hands no entry filter data rather than two arrays of different lengths.
    ''' </summary>
    <Fact>
    Public Sub PairsGivesNoFilterDataWhereTheSecondLegMissesADay()
        Assert.Contains("GetEntryFilterData: returned False", Run("CPairTrader", 12, Function(n) 50 + n, 5))
    End Sub

End Class
