''' <summary>
''' The two automation wrappers as a .NET client uses them: each makes the host application's
''' object through its ProgID (here the application stand-in, started in a folder of its own with a
''' profile and the bars of one symbol) and drives it.
''' </summary>
Public Class ControlTests
    Implements IDisposable

    Private ReadOnly msAppPath As String
    Private ReadOnly moApp As HostApp.CHostApp

    Public Sub New()
        msAppPath = Path.Combine(Path.GetTempPath(), "otcontrol2021-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(msAppPath, "Profiles"))
        Directory.CreateDirectory(Path.Combine(msAppPath, "Data"))
        File.WriteAllText(Path.Combine(msAppPath, "Profiles", "Demo.ini"),
                          "[Profile]" & vbLf & "Date=2026-03-06" & vbLf & "ChartBars=120" & vbLf & "FloatingBackTestPeriod=True" & vbLf &
                          "[Symbols]" & vbLf & "MSFT=" & vbLf)
        File.WriteAllText(Path.Combine(msAppPath, "Data", "MSFT.csv"),
                          "Date,Open,High,Low,Close,Volume" & vbLf &
                          "2026-03-02,100.0,101.5,99.5,101.0,1000" & vbLf &
                          "2026-03-03,101.0,102.0,100.5,101.75,1200" & vbLf &
                          "2026-03-04,101.75,103.0,101.0,102.5,1500" & vbLf &
                          "2026-03-05,102.5,104.0,102.0,103.25,1100" & vbLf &
                          "2026-03-06,103.25,104.5,102.75,103.5,900" & vbLf)
        moApp = HostApp.CHostApp.Start(msAppPath)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(msAppPath, True)
    End Sub

    <Fact>
    Public Sub TheChartControlOpensAProfileAndWorksItsCharts()
        Dim oControl As New CCTRLLanbeTro()

        oControl.OpenProfile("Demo", False)
        Assert.Equal(CShort(120), oControl.ChartBars)
        Assert.True(oControl.SymbolExists("MSFT"))
        Assert.True(oControl.AddSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))
        Assert.False(oControl.AddSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock))

        Assert.Equal(0, oControl.ActiveChartHandle)
        oControl.ReplaceChart("MSFT", True, False)
        Assert.NotEqual(0, oControl.ActiveChartHandle)
        Assert.Equal("103.5", oControl.GetRTField("MSFT", enuField.enuFieldClose))
        Assert.Equal(#3/6/2026#, oControl.LastDPDate("MSFT", enuPeriodicity.enuPeriodDaily, 1))
        Assert.Equal(#3/9/2026#, oControl.NextTradeDate(#3/6/2026#))
        Assert.Equal(#3/6/2026#, oControl.MakeTradeDate(#3/8/2026#))

        oControl.RunAutoMode(1, {"Demo"}, IOTLanbeTro.enuCheckState.enuChecked, IOTLanbeTro.enuCheckState.enuUnchecked,
                             IOTLanbeTro.enuCheckState.enuChecked, IOTLanbeTro.enuCheckState.enuUnchecked)
        Assert.Equal(enuMode.AUTO_MODE, oControl.Mode)
        Assert.Equal(3, oControl.CommandCount)

        oControl.CloseProfile()
        Assert.Contains("IBM", File.ReadAllText(Path.Combine(msAppPath, "Profiles", "Demo.ini")))
        Assert.Equal(0, oControl.ActiveChartHandle)
    End Sub

    <Fact>
    Public Sub TheChartControlGetsTheVotingSignalsOfAProfileStrategy()
        ' The application keeps the voting engine and the suite's libraries in Dlls; the profile names the strategy's
        ' blocks: MV2C at periods 1 and 3 (the close against its 3-bar EMA), voted.
        Directory.CreateDirectory(Path.Combine(msAppPath, "Dlls"))
        For Each sDll As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            File.Copy(sDll, Path.Combine(msAppPath, "Dlls", Path.GetFileName(sDll)))
        Next
        File.AppendAllText(Path.Combine(msAppPath, "Profiles", "Demo.ini"), "[Strategy Trend]" & vbLf & "Blocks=CBlockSystemTesting+CBlockVoting" & vbLf &
                           "MV2C.Enabled=True" & vbLf & "MV2C.Periods 1.DefaultValue=1" & vbLf & "MV2C.Periods 2.DefaultValue=3" & vbLf)
        File.WriteAllLines(Path.Combine(msAppPath, "Data", "TREND.csv"), {"Date,Open,High,Low,Close,Volume",
                           "2024-01-01,10,10,10,10,100", "2024-01-02,11,11,11,11,100", "2024-01-03,12,12,12,12,100", "2024-01-04,13,13,13,13,100",
                           "2024-01-05,12,12,12,12,100", "2024-01-08,11,11,11,11,100", "2024-01-09,10,10,10,10,100", "2024-01-10,9,9,9,9,100",
                           "2024-01-11,10,10,10,10,100", "2024-01-12,11,11,11,11,100"})
        Dim oControl As New CCTRLLanbeTro()
        oControl.OpenProfile("Demo", False)

        ' The close falls below its EMA on 2024-01-05 (12 < 12.0625) and climbs back over it on 2024-01-11 (10 > 9.9414);
        ' the long still open on the last bar is closed there.
        Dim oSignals As INSVotingSignals = oControl.GetVotingSignals("Trend", "TREND", enuPeriodicity.enuPeriodDaily, 1)
        Dim anSig() As Integer = Nothing, anRec() As Integer = Nothing
        Dim atPattern() As TypePatternSystemInfo = Nothing, anLong() As Short = Nothing, anShort() As Short = Nothing
        Assert.Equal(3, oSignals.VotedSignals(enuPeriodicity.enuPeriodDaily, 1, anSig, anRec, atPattern, anLong, anShort))
        Assert.Equal({4, 8, 9}, anRec.Take(3).ToArray())
        Assert.Equal({CInt(enuSignals.enuSignalsShort), CInt(enuSignals.enuSignalsLong), CInt(enuSignals.enuSignalsExit)}, anSig.Take(3).ToArray())
        ' A strategy the profile does not name gives none.
        Assert.Null(oControl.GetVotingSignals("Other", "TREND", enuPeriodicity.enuPeriodDaily, 1))
    End Sub

    <Fact>
    Public Sub TheWalkForwardControlRunsTheToDoListAndShutsTheHostDown()
        Dim oControl As New CCTRLWalkForward()

        Assert.True(oControl.OpenProfile("Demo", True))
        Assert.Equal("Demo", oControl.ProfileName)
        Assert.True(oControl.OTInitialized())
        Assert.True(oControl.FloatingBackTestPeriod)
        Assert.Equal(msAppPath, oControl.OTPath())

        ' The seven steps a caller picks; the wrapper fixes the rest (analyze the current list only,
        ' wait for completion).
        oControl.RunToDo(False, True, False, True, True, False, False)
        Assert.Equal({"UpdatePortfolio", "DownloadData", "Analyze", "AnalyzeCurrentListOnly"}, moApp.CommandsRun.ToArray())

        Dim oDP As COTDPBase = oControl.GetDP("MSFT", "US", "NASDAQ", enuSymbolType.enuSymbolTypeStock)
        Assert.Equal(5, oDP.NumRec)
        Assert.Equal(103.5F, oDP.Close(4))

        ' Closing ends the process without prompts: the profile is not saved.
        oControl.ChangeMode(enuMode.LAB_MODE)
        oControl.CloseOT()
        Assert.False(oControl.OTInitialized())
        Assert.Equal("", oControl.ProfileName)
        Assert.DoesNotContain("LAB_MODE", File.ReadAllText(Path.Combine(msAppPath, "Profiles", "Demo.ini")))
    End Sub

End Class
