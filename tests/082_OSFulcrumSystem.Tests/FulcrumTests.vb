<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Fulcrum System run as the host runs it (stubs/Host), on bars made here: closes up 1 a bar
''' from 100 to 120 (rec 20), down to 110 (rec 30), up to 130 (rec 50), down to 120 (rec 60); each
''' bar spans half a point either side of its close, so ATR(2) is 1.5 and a cushion of 1 ATR takes
''' closes strictly inside 119..122 for the high pivot of rec 20 (120.5).
''' </summary>
Public Class FulcrumTests

    Private Shared Function MakeBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSFulcrumSystemTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 60
            fClose = If(i <= 20, 100 + i, If(i <= 30, 140 - i, If(i <= 50, 80 + i, 180 - i)))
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

    Private Shared Function Run(ByVal sLookback As String) As String
        Return Host("run", GetType(CSystemsLib).Assembly.Location, "CSystemFulcrumSR", MakeBars(), "Lookback=" & sLookback, "ATR Periods=2")
    End Function

    <Fact>
    Public Sub ListShowsTheSystemAndItsParameters()
        Dim sOut As String = Host("list", GetType(CSystemsLib).Assembly.Location)
        Assert.Matches("library\s+OSFulcrumSystem.CSystemsLib\s+ID 224, ""Fulcrum System""", sOut)
        Assert.Matches("""Fulcrum System"" \(FUL-SR\)\s+Pivot Sense = 2\s+Cushion = 1\s+Lookback = 100\s+ATR Periods = 14", sOut)
    End Sub

    ''' <summary>
    ''' The high of rec 20 is a pivot once the close falls 2 ATR (3) under 120. On the next rise the
    ''' closes 120 and 121 (recs 40, 41) lie within the cushion: a signal and a level line from the
    ''' pivot each. The fall back to 121 and 120 (recs 59, 60) is 39 and 40 bars after that pivot,
    ''' beyond a lookback of 30, so it gives nothing.
    ''' </summary>
    <Fact>
    Public Sub SignalsWhereTheCloseReturnsToARecentPivot()
        Dim sOut As String = Run("30")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   40  enuSignalsLong", sOut)
        Assert.Contains("rec   41  enuSignalsLong", sOut)
        Assert.Contains("PlotPriceLine rec 20 at 120.5 to rec 41 at 120.5", sOut)
    End Sub

    ''' <summary>
    ''' A lookback of 45 keeps the rec 20 pivot for recs 59 and 60, and no signal comes before bar 46.
    ''' </summary>
    <Fact>
    Public Sub ALongerLookbackKeepsOlderPivotsAndStartsLater()
        Dim sOut As String = Run("45")
        Assert.Contains("CreateSignals: 2 signals", sOut)
        Assert.Contains("rec   59  enuSignalsLong", sOut)
        Assert.Contains("PlotPriceLine rec 20 at 120.5 to rec 60 at 120.5", sOut)
    End Sub

End Class
