<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The volume systems run as the host runs them (stubs/Host), on bars made here. Each signal is
''' added twice (indicator zone and price), so each record shows up twice in the host's list.
''' </summary>
Public Class VolumeSystemTests

    ''' <summary>
    ''' Writes fnClose/fnVolume for records 0..nBars-1 as a bars file; each bar spans half a point.
    ''' </summary>
    Private Shared Function MakeBars(ByVal sName As String, ByVal nBars As Integer, ByVal fnClose As Func(Of Integer, Double), ByVal fnVolume As Func(Of Integer, Double)) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSVolumeSystemTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To nBars - 1
            Dim fClose As Double = Math.Round(fnClose(i), 2)
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},{4:0}",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5, fnVolume(i)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' Two price cycles (40 and 95 bars) with a 23-bar volume cycle.
    ''' </summary>
    Private Shared Function WaveBars() As String
        Return MakeBars("wave", 300, Function(i) 100 + 10 * Math.Sin(2 * Math.PI * i / 40) + 5 * Math.Sin(2 * Math.PI * i / 95),
                        Function(i) 10000 + 4000 * Math.Sin(2 * Math.PI * i / 23))
    End Function

    Private Shared Function Host(ByVal nExpected As Integer, ByVal ParamArray asArgs() As String) As String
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

    Private Shared Function Run(ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Return Host(0, {"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub LibraryGivesTheHostItsIdAndName()
        Assert.Contains("ID 200, ""Volume Systems Library""", Host(0, "list", GetType(CSystemsLib).Assembly.Location))
    End Sub

    <Fact>
    Public Sub CrossoverSignalsWhereTheShortAverageOfTheVptCrossesTheLong()
        Dim sOut As String = Run("CSystemVPTC", WaveBars())
        Assert.Contains("CreateSignals: 20 signals", sOut)
        Assert.Contains("rec  102  enuSignalsShort", sOut)
        Assert.Contains("rec  116  enuSignalsLong", sOut)
        Assert.Contains("PlotFullIndicator recs 85..299", sOut)
    End Sub

    <Fact>
    Public Sub CrossoverNeedsTheFirstAverageShorterThanTheSecond()
        Dim sOut As String = Run("CSystemVPTC", WaveBars(), "Mov Avg #1 Periods=40")
        Assert.Contains("CreateSignals: 0 signals", sOut)
        Assert.Contains("(nothing plotted)", sOut)
    End Sub

    <Fact>
    Public Sub DivergenceSignalsALowerVptPeakUnderAHigherPricePeak()
        ' Rising prices on falling volume: each VPT peak is lower while each price peak is higher.
        Dim sOut As String = Run("CSystemVPTD", MakeBars("divergence", 300, Function(i) 100 + 0.15 * i + 6 * Math.Sin(2 * Math.PI * i / 40), Function(i) 20000 - 50 * i))
        Assert.Contains("CreateSignals: 10 signals", sOut)
        Assert.Contains("rec  132  enuSignalsShort", sOut)
        Assert.DoesNotContain("enuSignalsLong", sOut)
        Assert.Contains("PlotPriceLine rec 85 at 116.99 to rec 125 at 122.99", sOut)
    End Sub

    <Fact>
    Public Sub PeakSignalsNeedThreeBarsBeyondTheBound()
        ' Quiet bars, then a one-bar drop on rec 120 that puts the VPT below the lower bound for
        ' only two bars before it turns up; then a rise to rec 149, a fall to 179, a rise to 209.
        Dim sOut As String = Run("CSystemVPTP", MakeBars("peaks", 260, AddressOf PeakClose, Function(i) 1000))
        Assert.Contains("CreateSignals: 6 signals", sOut)
        Assert.Contains("rec  154  enuSignalsShort", sOut)
        Assert.Contains("rec  194  enuSignalsLong", sOut)
        Assert.Contains("rec  232  enuSignalsShort", sOut)
    End Sub

    Private Shared Function PeakClose(ByVal i As Integer) As Double
        If i < 120 Then Return 100 + 0.01 * (i Mod 2)
        If i < 150 Then Return 99 + 0.3 * (i - 120)
        If i < 180 Then Return 107.7 - 0.4 * (i - 149)
        If i < 210 Then Return 95.7 + 0.4 * (i - 179)
        Return 107.7 - 0.4 * (i - 209)
    End Function

    <Fact>
    Public Sub TrendSignalsWhereTheVptCrossesZeroBeyondTheBound()
        Dim sOut As String = Run("CSystemVPTT", WaveBars())
        Assert.Contains("CreateSignals: 20 signals", sOut)
        Assert.Contains("rec   96  enuSignalsShort", sOut)
        Assert.Contains("rec  112  enuSignalsLong", sOut)
        Assert.Contains("PlotFullIndicator recs 90..299", sOut)
    End Sub

End Class
