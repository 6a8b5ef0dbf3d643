<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The option module's indicators run as the host runs them (stubs/Host), on daily bars made here:
''' closes alternating 100 / 101 (one a day from 2020-01-01). No option data stands beside the bars
''' file, so only the historical volatility has data; the chain indicators must draw nothing.
''' </summary>
Public Class OptionSupportTwoTests

    Private Shared Function Run(ByVal sClass As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSOptionSupportTwoTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 29
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), 100 + i Mod 2, 100.5 + i Mod 2, 99.5 + i Mod 2))
        Next
        File.WriteAllLines(sPath, oLines)
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sPath}))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    ''' <summary>
    ''' One-bar returns alternate +1% and -0.990%: over 10 bars their (population) deviation is
    ''' 0.00995, times the square root of 260 = 0.1604, from rec 10 on; earlier records stay 0.
    ''' </summary>
    <Fact>
    Public Sub HistoricalVolatilityIsTheAnnualisedDeviationOfDailyReturns()
        Dim sOut As String = Run("CHistoricalVolatility")
        Assert.Contains("  2020-01-10  0" & vbLf, sOut)
        Assert.Contains("  2020-01-21  0.1604" & vbLf, sOut)
        Assert.Contains("  2020-01-30  0.1604" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub ChainIndicatorsDrawNothingWithoutOptionData()
        Dim sOut As String = Run("CPutCallRatio")
        Assert.Contains("GetEntryFilterData: returned False", sOut)
        Assert.Contains("(nothing plotted)", sOut)
    End Sub

End Class
