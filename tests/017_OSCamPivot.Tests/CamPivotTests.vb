<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The CamPivot library run as the host runs it (stubs/Host), on daily bars made here, on which
''' each session is one day (HostIntradayTests runs it on minute bars).
''' </summary>
Public Class CamPivotTests

    ''' <summary>
    ''' Weekday bars from 2021-03-01; the second bar has high 110, low 90 and close 100.
    ''' </summary>
    Private Shared Function MakeBars(ByVal nBars As Integer) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSCamPivotTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim dDay As Date = New Date(2021, 3, 1)
        For i As Integer = 0 To nBars - 1
            oLines.Add(String.Format("{0:yyyy-MM-dd},{1},{2},{3},{1},1000", dDay, If(i = 1, 100, 100 + i Mod 7), If(i = 1, 110, 104), If(i = 1, 90, 98)))
            dDay = dDay.AddDays(If(dDay.DayOfWeek = DayOfWeek.Friday, 3, 1))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Run(ByVal nBars As Integer, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(indCamPivot).Assembly.Location, sClass, MakeBars(nBars)}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    <Fact>
    Public Sub CamPivotDrawsTheLevelsOfThePreviousDay()
        ' C 100, H 110, L 90: a range of 22 after the 1.1 factor.
        Dim sOut As String = Run(3, "indCamPivot")
        For Each sLevel As String In {"122.2222", "111", "77.7778", "89", "105.5", "103.6667", "101.8333", "94.5", "96.3333", "98.1667"}
            Assert.Contains("PlotPriceMultiPolyLine rec 1 at " & sLevel & " to rec 2 at " & sLevel & vbLf, sOut)
        Next
    End Sub

    <Fact>
    Public Sub CamPivotLeavesOutTheOuterLevelsWhenSwitchedOff()
        Dim sOut As String = Run(3, "indCamPivot", "Show 1st And 2nd Levels=0")
        Assert.Equal(6, Regex.Matches(sOut, "PlotPriceMultiPolyLine").Count)
        Assert.DoesNotContain(" at 111 ", sOut)
    End Sub

    <Fact>
    Public Sub CamPivotDrawsEverySessionOfALongChart()
        ' 700 sessions, each but the first with the previous day's range: ten levels on 699.
        Dim sOut As String = Run(700, "indCamPivot", "Show Current Only=0")
        Assert.Equal(6990, Regex.Matches(sOut, "PlotPriceMultiPolyLine").Count)
    End Sub

    <Fact>
    Public Sub TimeAxisAndBounceNeedIntradayBars()
        Dim sOut As String = Run(3, "indTimeAxis")
        Assert.Contains("GetEntryFilterData: returned False" & vbLf & "Plot:" & vbLf & "  (nothing plotted)", sOut)
        sOut = Run(3, "sysCamBounce")
        Assert.Contains("CreateSignals: 0 signals" & vbLf & "CreatePlot:" & vbLf & "  (nothing plotted)", sOut)
    End Sub

End Class
