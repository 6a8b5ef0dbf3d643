''' <summary>
''' The indicators of this library as the host creates and runs them (stubs/Host list and run).
''' </summary>
Public Class IndicatorHostTests

    ''' <summary>
    ''' Runs Host.exe with these arguments and returns what it printed; the exit code must be 0.
    ''' </summary>
    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New IO.StringWriter()
        Dim oOld As IO.TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub ListNamesEveryIndicatorWithItsParametersSized()
        Dim oAssembly As Reflection.Assembly = GetType(CSimpleMovAvg).Assembly
        Dim sOut As String = Host("list", oAssembly.Location)
        Dim aoTypes() As Type = oAssembly.GetTypes().Where(Function(t) GetType(EldeLin.CIndicatorBase).IsAssignableFrom(t) AndAlso Not t.IsAbstract).ToArray()
        Assert.True(aoTypes.Length > 100)
        For Each oType As Type In aoTypes
            Assert.Matches("indicator\s+" & Text.RegularExpressions.Regex.Escape(oType.FullName) & "\s+""[^""]+""", sOut)
            Dim oInd As EldeLin.CIndicatorBase = CType(Activator.CreateInstance(oType), EldeLin.CIndicatorBase)
            Assert.Equal(oInd.NumParameters, oInd.ArrParameterValue.Length)
        Next
        Assert.Matches("OSIndi.CBollingerBands\s+""Bollinger Bands"" \(BOL\)\s+Periods = 20\s+Std. Dev. = 1.96", sOut)
    End Sub

    <Fact>
    Public Sub BollingerBandsThroughTheHostMatchAHandComputation()
        ' The last five closes 13 7 11 9 10: the mean is 10 and the deviations 3 -3 1 -1 0 give a
        ' standard deviation of sqrt(20 / 5) = 2, so two deviations put the bands at 14 and 6. The
        ' library needs one bar more than the periods.
        Dim sBars As String = IO.Path.Combine(IO.Path.GetTempPath(), "OSIndiTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim afClose() As Single = {12, 13, 7, 11, 9, 10}
        For i As Integer = 0 To afClose.Length - 1
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), afClose(i), afClose(i) + 0.5, afClose(i) - 0.5))
        Next
        IO.File.WriteAllLines(sBars, oLines)

        Dim sOut As String = Host("run", GetType(CBollingerBands).Assembly.Location, "CBollingerBands", sBars, "Periods=5", "Std. Dev.=2")
        Assert.Contains("GetEntryFilterData: long, short", sOut)
        Assert.Contains("2020-01-06  14  6", sOut)
        ' The middle band is the 5-bar average.
        Assert.Matches("PlotPriceIndicator recs 0..5(\s+\S+\s+\S+){5}\s+2020-01-06  10\s", sOut)
    End Sub

End Class
