' Builds a bar file here, runs the host's Main in process with the console captured, and asserts
' on the text it prints. Each test goes through Run, which rewrites the bar file with WaveBars and
' hands the host its arguments; Host checks the exit code and returns the output. Tests run one at
' a time because Host swaps the process-wide Console streams and each run rewrites the same temp
' file.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Rhino library run as the host runs it (stubs/Host), on bars made here: two price cycles
''' (40 bars, peaks on recs 10, 50, 90..., and 95 bars); each bar spans 1 below to 1.5 above its
''' close. Values were checked against a separate calculation of the same formulas.
''' </summary>
Public Class RhinoTests

    ''' <summary>
    ''' Writes 300 consecutive daily bars to one fixed temp path, overwriting it on every call, and
    ''' returns that path.
    ''' </summary>
    Private Shared Function WaveBars() As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSRhinoSuiteTwoTests.wave.csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 299
            ' Sum of a 40-bar and a 95-bar sine around 100; at i = 0 both terms are zero, so the
            ' first close is 100.
            Dim fClose As Double = 100 + 10 * Math.Sin(2 * Math.PI * i / 40) + 5 * Math.Sin(2 * Math.PI * i / 95)
            ' Index 1 fills both Open and Close. High sits 0.5 to 1.5 over the close and Low 1
            ' under it. Volume swings between 6000 and 14000 on a 23-bar cycle. InvariantCulture
            ' keeps the decimal point a dot on any machine.
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},{4:0}",
                                     New Date(2020, 1, 1).AddDays(i), fClose, fClose + 1 + 0.5 * Math.Sin(i), fClose - 1, 10000 + 4000 * Math.Sin(2 * Math.PI * i / 23)))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    ''' <summary>
    ''' nExpected is the exit code Main must return. Error goes to the same writer, so messages
    ''' printed there land in the returned text. The Finally restores both streams even when the
    ''' assertion fails.
    ''' </summary>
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
        ' Line ends are turned to LF so that expectations written with vbLf match.
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    Private Shared Function Run(ByVal nExpected As Integer, ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        ' Arguments in the order the host reads them: verb, library path, class, bar file, then
        ' any Name=Value parameters.
        Return Host(nExpected, {"run", GetType(CSystemsLib).Assembly.Location, sClass, WaveBars()}.Concat(asParams).ToArray())
    End Function

    <Fact>
    Public Sub LibraryGivesTheHostItsIdAndName()
        Assert.Contains("ID 303, ""Rhino Method Suite Two""", Host(0, "list", GetType(CSystemsLib).Assembly.Location))
    End Sub

    <Fact>
    Public Sub BandsIndicatorGivesThePlaceInTheBandsAndTheTriggerBeyondThem()
        Dim sOut As String = Run(0, "CRhinoBands")
        Assert.Contains("2020-01-19  0  0" & vbLf, sOut)
        Assert.Contains("2020-01-21  -196.6757  -0.1732" & vbLf, sOut)
        Assert.Contains("PlotPriceIndicator recs 19..299", sOut)
    End Sub

    <Fact>
    Public Sub BandsSystemSignalsWhereTheTriggerComesBackInsideTheBands()
        ' After the troughs (recs 30, 70) a buy, after the peaks (recs 50, 90) a sell.
        Dim sOut As String = Run(0, "CSystemRhinoBands")
        Assert.Contains("CreateSignals: 14 signals", sOut)
        Assert.Contains("rec   37  enuSignalsLong", sOut)
        Assert.Contains("rec   55  enuSignalsShort", sOut)
        Assert.Contains("rec   76  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub BandsStopExitsWhereTheTriggerLeavesTheOtherBand()
        Dim sOut As String = Run(0, "CStopRhinoBands")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 104.85: exit 2020-02-10 (rec 40)", sOut)
        Assert.Contains("short entry 2020-02-11 (rec 41) at 103.65: exit 2020-02-28 (rec 58)", sOut)
    End Sub

    <Fact>
    Public Sub SynapseIndicatorProjectsTheBandPassCycle()
        Dim sOut As String = Run(0, "CRhinoSynapse")
        Assert.Contains("2020-02-01  -0.1622  -0.0098" & vbLf, sOut)
        Assert.Contains("2020-02-03  0.378  0.0121" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub SynapseSystemSignalsAheadOfTheTurns()
        ' Troughs on recs 30, 70, peaks on recs 50, 90.
        Dim sOut As String = Run(0, "CSystemRhinoSynapse")
        Assert.Contains("CreateSignals: 14 signals", sOut)
        Assert.Contains("rec   46  enuSignalsShort", sOut)
        Assert.Contains("rec   63  enuSignalsLong", sOut)
        Assert.Contains("rec   85  enuSignalsShort", sOut)
    End Sub

    <Fact>
    Public Sub SynapseRefusesAPredictBelowOne()
        ' A Predict of 0 must make Main return 2 and print the validation message, which the
        ' shared writer captures whichever stream carries it.
        Assert.Contains("parameters not valid: Predict must be a positive number", Run(2, "CRhinoSynapse", "Predict=0"))
    End Sub

    <Fact>
    Public Sub SummaryCountsBullishAndBearishVotes()
        ' Rec 18: Williams %R(14) -100 * (113.91 - 107.73) / (113.91 - 106.73) = -86.1 is under -80,
        ' a short vote.
        Dim sOut As String = Run(0, "CRhinoSummary2")
        Assert.Contains("2020-01-19  8  -4" & vbLf, sOut)
        ' The split count less one is the number of occurrences, so exactly two histograms must
        ' span all 300 recs.
        Assert.Equal(2, sOut.Split({"PlotFullHistogramWithColors recs 0..299"}, StringSplitOptions.None).Length - 1)
    End Sub

End Class
