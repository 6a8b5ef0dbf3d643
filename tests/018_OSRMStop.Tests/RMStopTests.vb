<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Relative Minimum Stop run as the host runs it (stubs/Host: long from bar 20, each exit turns
''' the trade the other way on the next bar), on bars made here: closes 116 down 2 a bar to 100
''' (rec 8), up 2 to 128 (rec 22), down 2.5 to 108 (rec 30), up 2 to 132 (rec 42); highs and lows
''' half a point either side of the close.
''' </summary>
Public Class RMStopTests

    Private Shared Function HostRun(ByVal ParamArray asParams() As String) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSRMStopTests.bars.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        Dim fClose As Single
        For i As Integer = 0 To 42
            fClose = If(i < 9, 116 - 2 * i, If(i < 23, 100 + 2 * (i - 8), If(i < 31, 128 - 2.5F * (i - 22), 108 + 2 * (i - 30))))
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 0.5, fClose - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)

        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"run", GetType(CRMStop).Assembly.Location, "CRMStop", sPath}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
        End Try
        Return oOut.ToString()
    End Function

    ''' <summary>
    ''' The level for a bar is the lowest low of the 8 bars before the bar before it: on rec 26 that
    ''' is rec 17's low of 117.5, touched by rec 26's own low; the short's level is the highest high
    ''' of recs 26-33 (118.5, rec 26), reached on rec 35.
    ''' </summary>
    <Fact>
    Public Sub StopSitsOnThePriorLowestLowOrHighestHigh()
        Dim sOut As String = HostRun()
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-27 (rec 26) at level 117.5 [enuStopFixedLoss]", sOut)
        Assert.Contains("short entry 2020-01-28 (rec 27) at 115.5: exit 2020-02-05 (rec 35) at level 118.5 [enuStopFixedLoss]", sOut)
    End Sub

    ''' <summary>
    ''' In ATR units a stop dragged to 107.5 on rec 26, 12 under the lowest low of recs 18-25 (119.5),
    ''' is a cushion of 12 ATRs of rec 25, the ATR that the stop on rec 26 is made with.
    ''' </summary>
    <Fact>
    Public Sub CalculateParamDividesByTheAtrOfTheEndRecord()
        HostRun()
        Dim oDP As Global.Host.CBarsDP = Global.Host.CBarsDP.FromCsv(Path.Combine(Path.GetTempPath(), "OSRMStopTests.bars.csv"))
        Dim oStop As New CRMStop()
        oStop.Unit = EldeLin.enuPriceUnit.enuPriceUnitATR
        oStop.CalculateParam(124, 107.5, oDP, Nothing, 20, 26, True)
        Assert.Equal(12 / oDP.ATREx(25, 14), oStop.ParameterValue(1), 2)
    End Sub

    ''' <summary>
    ''' A cushion of one point moves the level under the low: rec 26 (low 117.5) stays above 116.5,
    ''' and rec 27 falls through 118.5 (recs 18-25 lowest low 119.5, less 1).
    ''' </summary>
    <Fact>
    Public Sub CushionMovesTheLevelAway()
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 124: exit 2020-01-28 (rec 27) at level 118.5 [enuStopFixedLoss]", HostRun("Cushion=1"))
    End Sub

End Class
