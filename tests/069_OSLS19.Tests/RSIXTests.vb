<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The RSI Extreme system run as the host runs it (stubs/Host), on bars made here: closes up 1 a
''' bar from 100 to 120 (rec 20), down 1 a bar to 105 (rec 35), up 1 a bar to 130 (rec 60). RSI(3)
''' has its first value on rec 3 (100 on the rise); on the fall 66.67, 44.44, 29.63, 19.75, 13.17,
''' 8.78 (rec 26)...; on the second rise it is back over 90 from rec 41.
''' </summary>
Public Class RSIXTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSLS19Tests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 60
            fClose = If(i <= 20, 100 + i, If(i <= 35, 140 - i, 70 + i))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function Host(ByVal ParamArray asArgs() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main(asArgs))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    <Fact>
    Public Sub ListShowsTheSystemAndItsParameters()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSLS19.CSystemsLib\s+ID 268, ""XLS-19""", sOut)
        Assert.Matches("""Relative Strength Index Extreme"" \(RSI-X\)\s+Periods = 3\s+Low Level = 10\s+High Level = 90", sOut)
    End Sub

    ''' <summary>
    ''' A short on every bar with RSI at or over 90 (recs 3-20, 41-60), a long on every bar at or
    ''' under 10 (recs 26-35); nothing before rec 3, where RSI has no value. The RSI line is plotted.
    ''' </summary>
    <Fact>
    Public Sub SignalsOnEveryBarInTheExtremeZones()
        Dim sOut As String = Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemRSIX", MakeBars())
        Assert.Contains("CreateSignals: 48 signals", sOut)
        Assert.Matches("CreateSignals: 48 signals\s+2020-01-04  rec    3  enuSignalsShort", sOut)
        Assert.Contains("rec   26  enuSignalsLong", sOut)
        Assert.Contains("rec   41  enuSignalsShort", sOut)
        Assert.Contains("PlotFullIndicator recs 0..60", sOut)
        Assert.Contains("2020-01-22  66.6667", sOut)
    End Sub

    ''' <summary>
    ''' A later window starts on its own first record: the RSI is taken from record 0.
    ''' </summary>
    <Fact>
    Public Sub ALaterWindowSignalsFromItsFirstRecord()
        Dim oSignals As New OSUtility.CSignals()
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(MakeBars())
        Dim oSystem As New CSystemRSIX()
        oSystem.CreateSignals(28, 45, oDP, oSignals, New OSIndi.CIndicatorLib())
        Assert.Equal(28, oSignals.ArrRecordNumbers(0))
        Assert.Equal(13, oSignals.NumberOfSignals)
    End Sub

End Class
