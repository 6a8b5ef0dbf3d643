' Shown hooks Application.Idle so that, while a report call runs a window's message loop, every
' idle pass looks through the open forms, finds a CrystalReportViewer with the recursive
' FindViewer, records the form's title and the viewer's report text, and closes that form. The
' report tests build a ResultsDB, mostly save orders through OrdersTests, initialize a report
' object and run its GenerateReport inside Shown. They then check the title and parameter lines in
' what Shown collected. The last two tests touch no window: one catches the event the engine
' raises to ask its host for a vote line database, and one reads the engine's private security
' object by reflection.
Imports CrystalDecisions.Windows.Forms

''' <summary>
''' The reports as the report dialogs show them: the viewer window a report opens in (closed here as
''' soon as it is up), the report's parameters, and the engine's entry point.
''' </summary>
Public Class ViewerTests

    ''' <summary>Runs the action; each report window it opens is read (title, viewer text) and closed.</summary>
    Friend Shared Function Shown(ByVal oAction As Action) As List(Of String)
        Dim asSeen As New List(Of String)
        Dim oIdle As EventHandler =
            Sub(sender, e)
                ' The forms are copied to an array first, because closing one changes
                ' Application.OpenForms during the loop.
                For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    Dim oViewer As CrystalReportViewer = FindViewer(oForm)
                    ' A form with no viewer, or whose viewer has no report yet, is left open and
                    ' looked at again on a later idle pass.
                    If oViewer Is Nothing OrElse oViewer.ReportSource Is Nothing Then Continue For
                    asSeen.Add(oForm.Text & vbLf & oViewer.ReportText)
                    oForm.Close()
                Next
            End Sub
        ' Idle is raised only while a message loop runs, so only windows shown modally by the
        ' action, or pumped during it, are caught. A window opened after the action returns is
        ' never recorded.
        AddHandler Application.Idle, oIdle
        Try
            oAction()
        Finally
            ' Removed in Finally, so a throwing action does not leave the handler closing windows
            ' in later tests.
            RemoveHandler Application.Idle, oIdle
        End Try
        Return asSeen
    End Function

    ''' <summary>
    ''' Depth first; returns the first viewer found, or Nothing when none is nested under the
    ''' parent.
    ''' </summary>
    Private Shared Function FindViewer(ByVal oParent As Control) As CrystalReportViewer
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is CrystalReportViewer Then Return DirectCast(oControl, CrystalReportViewer)
            Dim oFound As CrystalReportViewer = FindViewer(oControl)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TheStrategySummaryReportOpensWithItsParameters()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim oSummary As New CPerformanceSummary(oDB.Results)
            Assert.True(oSummary.Initialize(enuScanList.enuScanListAll, ResultsDB.PROFILE, {"Trend"}, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))
            Dim asSeen As List(Of String) = Shown(Sub() oSummary.GenerateReport(False, enuReportTypes.enuStrategyPerformanceSummary))
            Assert.Single(asSeen)
            Assert.StartsWith("Viewing Performance Summary Report", asSeen(0))
            Assert.Contains("PROFILE_NAME: Test", asSeen(0))
            Assert.Contains("SYMBOL: ALL SYMBOLS", asSeen(0))
            Assert.Contains("REPORT_ON: Strategy", asSeen(0))
            ' Closing the window kept its state (normal or maximized) for the next strategy summary.
            Dim oIni As New CIni(Path.Combine(oDB.Dir, "OT.otd"), "INI")
            ' A missing entry reads back as -1 and fails the check, so this proves closing the
            ' window wrote a state.
            Assert.Contains(CInt(oIni.LoadData("frmReport_StrategyPerformanceSummary", "WindowState", -1)), {CInt(FormWindowState.Normal), CInt(FormWindowState.Maximized)})
            oIni.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub TheSymbolDetailViewerOpensOnTheFirstSymbolWithOrders()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim oDetail As New CPerformanceDetail(oDB.Results)
            Assert.True(oDetail.Initialize(ResultsDB.PROFILE, "Trend", enuPeriodicity.enuPeriodDaily, 1, oDB.Settings))
            Dim asSeen As List(Of String) = Shown(Sub() oDetail.GenerateReport(False, enuReportTypes.enuSymbolPerformanceDetail))
            Assert.Single(asSeen)
            Assert.StartsWith("Symbol Performance Detail Viewer", asSeen(0))
            Assert.Contains("STRATEGY_NAME: Trend", asSeen(0))
            Assert.Contains("SYMBOL: AAA", asSeen(0))
        End Using
    End Sub

    <Fact>
    Public Sub TheVoteLineReportsOpenAndSaySo()
        Using oDB As New ResultsDB("AAA")
            Dim oVoteline As New CVoteline()
            Dim bShown As Boolean
            Dim asSeen As List(Of String) = Shown(Sub() bShown = oVoteline.GenerateReport(enuReportTypes.enuVoteLineSummary, False))
            Assert.True(bShown)
            Assert.StartsWith("Viewing Voteline Summary Report", asSeen.Single())
            ' A report type the voteline does not handle gives False.
            Assert.False(oVoteline.GenerateReport(enuReportTypes.enuStrategyPerformanceDetail, False))
        End Using
    End Sub

    <Fact>
    Public Sub TheGARuleReportCarriesTheBlockAndRule()
        Using oDB As New ResultsDB("AAA")
            Dim oReport As New CGARulesReport()
            oReport.Initialize("Trend Block", 3, New DataSet("GARules"))
            Dim asSeen As List(Of String) = Shown(Sub() oReport.GenerateReport(False))
            Assert.Contains("REPORT_TITLE: GA Rule Summary for the 'Trend Block' block", asSeen.Single())
            Assert.Contains("RULE_NUMBER: 3", asSeen.Single())
        End Using
    End Sub

    <Fact>
    Public Sub TheEngineRaisesTheVoteLineDatabaseRequestForTheHost()
        Dim oEngine As New CReportingEngineLib()
        Dim sAsked As String = Nothing
        ' Unlike the dialog test, this handler records the compression, so the 1 passed in shows
        ' up in the text.
        AddHandler oEngine.GenerateVotingLineReportDB, Sub(sSymbol, nType, nPeriodicity, nCompression) sAsked = sSymbol & "/" & nType.ToString() & "/" & nCompression
        oEngine.GenerateVoteLineReportDB("AAA", enuReportTypes.enuVoteLineReport, enuPeriodicity.enuPeriodDaily, 1)
        Assert.Equal("AAA/enuVoteLineReport/1", sAsked)
    End Sub

    <Fact>
    Public Sub TheEngineAuthorizesNothingTheHostDoesNotGrant()
        Dim oEngine As New CReportingEngineLib()
        oEngine.Initialize()
        ' Reads the private shared goSecurity field of MiviVio.modMain. A renamed type or field
        ' throws here, before any assertion runs.
        Dim oSecurity As OSIndi.CSecurity = CType(GetType(CReportingEngineLib).Assembly.GetType("MiviVio.modMain").GetField("goSecurity", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), OSIndi.CSecurity)
        Assert.NotNull(oSecurity)
        Assert.False(oSecurity.AuthorizedPairTrader)
        Assert.False(oSecurity.AuthorizedSystem(200))
        Assert.False(oSecurity.AuthorizedProfitView)
    End Sub

End Class
