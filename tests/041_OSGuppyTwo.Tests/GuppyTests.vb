<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job of the Guppy library run as the host runs it (stubs/Host; stops: long from rec 20, then
''' each exit opens a trade the other way on the next bar), on bars made here: the close rises 1 a
''' bar from 100 (rec 0) to 130 (rec 30), falls to 100 (rec 60), and so on every 60 bars; every bar
''' spans half a point either side of its close. Expected levels were worked out by hand.
''' </summary>
Public Class GuppyTests

    Private Shared Function Zigzag(ByVal i As Integer) As Single
        Return If(i Mod 60 < 30, 100 + i Mod 60, 130 - (i Mod 60 - 30))
    End Function

    Private Shared Function MakeBars(ByVal sName As String, ByVal fnClose As Func(Of Integer, Single)) As String
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "OSGuppyTwoTests." & sName & ".csv")
        Dim oLines As New List(Of String) From {"Date,Open,High,Low,Close,Volume"}
        For i As Integer = 0 To 149
            oLines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                                     New Date(2020, 1, 1).AddDays(i), fnClose(i), fnClose(i) + 0.5, fnClose(i) - 0.5))
        Next
        File.WriteAllLines(sPath, oLines)
        Return sPath
    End Function

    Private Shared Function HostRun(ByVal nExpected As Integer, ByVal sClass As String, ByVal sBars As String, ByVal ParamArray asParams() As String) As String
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Dim oOldErr As TextWriter = Console.Error
        Console.SetOut(oOut)
        Console.SetError(oOut)
        Try
            Assert.Equal(nExpected, Global.Host.Program.Main({"run", GetType(CSystemsLib).Assembly.Location, sClass, sBars}.Concat(asParams).ToArray()))
        Finally
            Console.SetOut(oOld)
            Console.SetError(oOldErr)
        End Try
        Return oOut.ToString().Replace(vbCrLf, vbLf)
    End Function

    Private Shared Function Run(ByVal sClass As String, ByVal ParamArray asParams() As String) As String
        Return HostRun(0, sClass, MakeBars("zigzag", AddressOf Zigzag), asParams)
    End Function

    <Fact>
    Public Sub CountBackLineFollowsTheThirdLowBackThenFlipsToTheHighs()
        ' Rising, the third lower low counting back is the low two bars back: 118.5 on rec 21,
        ' 127.5 on rec 30. The close of 127 on rec 33 breaks 127.5: that bar keeps the broken
        ' level, and the line turns to the third higher high back (128.5 on rec 34).
        Dim sOut As String = Run("CGuppyCBL")
        Assert.Contains("2020-01-22  118.5" & vbLf, sOut)
        Assert.Contains("2020-01-31  127.5" & vbLf, sOut)
        Assert.Contains("2020-02-03  127.5" & vbLf, sOut)
        Assert.Contains("2020-02-04  128.5" & vbLf, sOut)
    End Sub

    <Fact>
    Public Sub CountBackLineRefusesACountOverFour()
        Dim sOut As String = HostRun(2, "CGuppyCBL", MakeBars("zigzag", AddressOf Zigzag), "Count=5")
        Assert.Contains("The Count parameter must be between 0 and 4.", sOut)
    End Sub

    <Fact>
    Public Sub SystemSignalsCountBackBreaksFromBarOneHundred()
        ' The line breaks on recs 33 (short), 63 (long), 93 (short) and 123 (long: the close of
        ' 103 over the high line 102.5, under the safe line 2 * 102.5 - 99.5 = 105.5). Only
        ' rec 123 is from bar 100 on.
        Dim sOut As String = Run("CGuppyCBLSystem")
        Assert.Contains("CreateSignals: 1 signals", sOut)
        Assert.Contains("rec  123  enuSignalsLong", sOut)
    End Sub

    <Fact>
    Public Sub SystemSkipsABreakBeyondTheSafeLineUnlessTurnedOff()
        ' From rec 121 the close jumps to 110, over the line 102.5 but past the safe line 105.5.
        Dim sBars As String = MakeBars("jump", Function(i) If(i > 120, 110 + (i - 121), Zigzag(i)))
        Assert.Contains("CreateSignals: 0 signals", HostRun(0, "CGuppyCBLSystem", sBars))
        Assert.Contains("rec  121  enuSignalsLong", HostRun(0, "CGuppyCBLSystem", sBars, "Enforce Safe Line=0"))
    End Sub

    <Fact>
    Public Sub FixedStopHoldsTheCountBackLineOfTheEntryBar()
        ' Long from rec 20 (close 120): the third lower low back is 117.5, touched on rec 42.
        ' Short from rec 43 (close 117): the third higher high back is 119.5, touched on rec 79.
        Dim sOut As String = Run("CGuppyFixedCBLStop")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-02-12 (rec 42) at level 117.5", sOut)
        Assert.Contains("short entry 2020-02-13 (rec 43) at 117: exit 2020-03-20 (rec 79) at level 119.5", sOut)
    End Sub

    <Fact>
    Public Sub TrailingStopRisesWithEachNewHigh()
        ' The long from rec 20 trails to the low two bars back on each new high, 127.5 at the
        ' peak (rec 30); the low of 127.5 on rec 32 touches it. The short from rec 33 trails down
        ' to 102.5 at the trough (rec 60), touched on rec 62.
        Dim sOut As String = Run("CGuppyTrailingCBLStop")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-02-02 (rec 32) at level 127.5", sOut)
        Assert.Contains("short entry 2020-02-03 (rec 33) at 127: exit 2020-03-03 (rec 62) at level 102.5", sOut)
    End Sub

    <Fact>
    Public Sub TrailingStopHoldsAShortThatMakesANewLowOnItsLastBar()
        ' From the peak of 130 (rec 30) the close falls 0.5 a bar to 70.5 on the last bar (rec 149).
        ' The long from rec 20 stops on rec 34; the short from rec 35 trails down with every bar
        ' and is never touched, the last bar's new low included.
        Dim sBars As String = MakeBars("fall", Function(i) If(i <= 30, 100 + i, 130 - (i - 30) * 0.5F))
        Dim sOut As String = HostRun(0, "CGuppyTrailingCBLStop", sBars)
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-02-04 (rec 34) at level 127.5", sOut)
        Assert.Contains("short entry 2020-02-05 (rec 35) at 127.5: no exit up to the last bar", sOut)
    End Sub

    <Fact>
    Public Sub TrendVolatilityStopTrailsTheFastAverageOnceArmed()
        ' With EMAs of 2 and 3 bars the slow one passes the entry close of 120 on rec 21 and arms
        ' the stop; it then trails the 2-bar EMA of the bar before, 0.5 under that close on a
        ' rise: 129.5 after the peak (rec 30), touched by the low of 128.5 on rec 31.
        Dim sOut As String = Run("CGuppyTVLStop", "Short Periods=2", "Long Periods=3")
        Assert.Contains("long  entry 2020-01-21 (rec 20) at 120: exit 2020-02-01 (rec 31) at level 129.5", sOut)
    End Sub

End Class
