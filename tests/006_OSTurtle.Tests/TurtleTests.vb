<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the Turtle library run as the host runs it (stubs/Host), on bars made here: flat at
''' 100 for 30 bars, up 1 a bar to 130 (rec 59), down 1 a bar to 90 (rec 99), up again to 120; every
''' bar spans half a point either side of its close. Expected records were worked out by hand.
''' </summary>
Public Class TurtleTests

    Friend Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSTurtleTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 129
            fClose = If(i < 30, 100, If(i < 60, 100 + (i - 29), If(i < 100, 130 - (i - 59), 90 + (i - 99))))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Runs Host.exe with these arguments and returns what it printed; the exit code must be nExpected.
    ''' </summary>
    Friend Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' Host.exe run of one class of this library on the bars above; the exit code must be nExpected.
    ''' </summary>
    Friend Shared Function HostRun(ByVal sClass As String, ByVal nExpected As Integer, ByVal ParamArray asParams() As String) As String
        Return Host(nExpected, {"run", GetType(CSystemsLib).Assembly.Location, sClass, MakeBars()}.Concat(asParams).ToArray())
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return HostRun(sClass, 0, asParams)
    End Function

    <Fact>
    Public Sub DualSmaSignalsWhereTheFastAverageCrossesTheSlow()
        Dim sOut As String = Run("CTurtleDualSMA", "Fast Periods=5", "Slow Periods=20")
        Assert.Contains("CreateSignals: 3 signals", sOut)
        Assert.Contains("rec   30  enuSignalsLong", sOut)
        Assert.Contains("rec   67  enuSignalsShort", sOut)
        Assert.Contains("rec  107  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub AtrChannelSignalsWhereTheCloseLeavesTheBand()
        Dim sOut As String = Run("CTurtleATRChannel", "Periods=20", "Upper Bandwidth=1", "Lower Bandwidth=1", "ATR Periods=5")
        Assert.Contains("rec   31  enuSignalsLong", sOut)
        Assert.Contains("rec   66  enuSignalsShort", sOut)
        ' On the flat bars the upper band is the average plus one ATR of 1.
        Assert.Contains("2020-01-22  101", sOut)
    End Sub

    <Fact>
    Public Sub BollingerBreakoutSignalsWhereTheCloseLeavesTheBand()
        Dim sOut As String = Run("CTurtleBollingerBreak", "Periods=20", "Bandwidth=1")
        Assert.Contains("rec   30  enuSignalsLong", sOut)
        Assert.Contains("rec   68  enuSignalsShort", sOut)
        Assert.Contains("rec  108  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub SystemsRunFromALaterStartRecordGiveTheSignalsOfAFullRun()
        ' From rec 40 on, each system warms up again and then signals as on all the bars.
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oIndicators As New OSIndi.CIndicatorLib()
        For Each oCase In {Tuple.Create(CType(New CTurtleDualSMA(), CSystemBase), New Single() {5, 20}),
                           Tuple.Create(CType(New CTurtleBollingerBreak(), CSystemBase), New Single() {20, 1}),
                           Tuple.Create(CType(New CTurtleATRChannel(), CSystemBase), New Single() {20, 1, 1, 5})}
            For i As Integer = 0 To oCase.Item2.Length - 1
                oCase.Item1.ParameterValue(i) = oCase.Item2(i)
            Next
            Dim asFull As New List(Of String), asLater As New List(Of String)
            For Each nStart As Integer In {0, 40}
                Dim oSignals As New OSUtility.CSignals()
                oCase.Item1.CreateSignals(nStart, oDP.NumRec - 1, oDP, oSignals, oIndicators)
                For n As Integer = 0 To oSignals.NumberOfSignals - 1
                    If oSignals.ArrRecordNumbers(n) > 60 Then
                        If nStart = 0 Then asFull.Add(oSignals.ArrRecordNumbers(n) & " " & oSignals.ArrSignals(n).ToString())
                    End If
                    If nStart = 40 Then asLater.Add(oSignals.ArrRecordNumbers(n) & " " & oSignals.ArrSignals(n).ToString())
                Next
            Next
            Assert.NotEmpty(asFull)
            Assert.Equal(asFull, asLater)
        Next
    End Sub

    <Fact>
    Public Sub StopExitsAtThePriorTenBarLowOrHigh()
        Dim sOut As String = Run("CTurtleStop")
        Assert.Contains("entry 2020-01-31 (rec 30) at 101: exit 2020-03-05 (rec 64) at level 124.5", sOut)
        Assert.Contains("entry 2020-03-06 (rec 65) at 124: exit 2020-04-14 (rec 104) at level 95.5", sOut)
        Assert.Contains("PlotPriceIndicator recs 30..64", sOut)
    End Sub

    <Fact>
    Public Sub ShortIndicatorShowsTheProfitOfTheLastClosedShortBreakout()
        ' Short at 119 on rec 70 (below the 20-bar low), covered at 96 on rec 105 (above the 10-bar high).
        Dim sOut As String = Run("CShortTurtleInd")
        Assert.Contains("one array for long and short", sOut)
        Assert.Contains("2020-04-14  0" & vbLf, sOut.Replace(vbCrLf, vbLf))
        Assert.Contains("2020-04-15  23" & vbLf, sOut.Replace(vbCrLf, vbLf))
    End Sub

End Class
