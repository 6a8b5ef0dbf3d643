''' <summary>
''' The report selection dialog as the voting engine opens it: a strategy or symbol report, a time
''' frame and a symbol of the strategy's focus list, then View.
''' </summary>
Public Class SetupDialogTests

    ''' <summary>
    ''' Writes a focus list for the Trend strategy into the global profile database, replaces
    ''' goProfile, then initializes and shows the dialog with one daily period keyed "D". The rows
    ''' go in as BBB then AAA, so the AAA, BBB order the first test expects comes from the dialog,
    ''' not from the insert order.
    ''' </summary>
    Private Shared Function OpenDialog(ByVal oDB As ResultsDB) As frmReportSetup
        Dim oProfile As dao.Database = modUtilityMain.goGlobals.gdbProfile
        ' The table name joins FocusList_ with the Trend strategy handed to Initialize below.
        oProfile.Execute("CREATE TABLE [FocusList_Trend] ([Symbol] TEXT(16))")
        For Each sSymbol As String In {"BBB", "AAA"}
            Dim rs As dao.Recordset = oProfile.OpenRecordset("FocusList_Trend", dao.RecordsetTypeEnum.dbOpenTable)
            rs.AddNew()
            rs.Fields("Symbol").Value = sSymbol
            rs.Update()
            rs.Close()
        Next
        modUtilityMain.goProfile = New CProfile()

        Dim oForm As New frmReportSetup()
        oForm.Initialize(Path.Combine(oDB.Dir, ResultsDB.PROFILE & ".otp"), ResultsDB.PROFILE, {"Trend"}, New SortedList From {{"D", New CPeriod(enuPeriodicity.enuPeriodDaily, 1)}}, oDB.Settings)
        oForm.Show()
        Return oForm
    End Function

    ''' <summary>
    ''' Searches nested controls as well, and Single throws when the name matches no control or more
    ''' than one, so a renamed or duplicated control fails the test here and not at a later step.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True).Single(), T)
    End Function

    <Fact>
    Public Sub AVoteLineReportAsksTheHostForItsDatabaseThenOpens()
        Using oDB As New ResultsDB("AAA", "BBB")
            Dim oEngine As New CReportingEngineLib()
            Dim sAsked As String = Nothing
            ' sAsked stays Nothing unless the dialog raises the event, so the equality check after
            ' View also proves the request was made.
            AddHandler oEngine.GenerateVotingLineReportDB, Sub(sSymbol, nType, nPeriodicity, nCompression) sAsked = sSymbol & "/" & nType.ToString() & "/" & nPeriodicity.ToString()
            Dim oForm As frmReportSetup = OpenDialog(oDB)
            Find(Of TabControl)(oForm, "tabReportsSelection").SelectedIndex = 1
            ' The fourth entry of the symbol report list is the one the assertions below expect to
            ' be the vote line report.
            Find(Of ListBox)(oForm, "lstSymbolReports").SelectedIndex = 3
            Assert.Equal({"AAA", "BBB"}, Find(Of ListBox)(oForm, "lstSymbols").Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray())

            Dim asSeen As List(Of String) = ViewerTests.Shown(Sub() Find(Of Button)(oForm, "cmdView").PerformClick())
            ' No symbol is ever picked, so the request goes out for AAA, the first of the sorted
            ' symbols.
            Assert.Equal("AAA/enuVoteLineReport/enuPeriodDaily", sAsked)
            Assert.StartsWith("Viewing Voteline Report", asSeen.Single())
            oForm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheStrategySummaryCoversTheStoredOrders()
        Using oDB As New ResultsDB("AAA", "BBB")
            OrdersTests.SaveTrend(oDB)
            Dim oForm As frmReportSetup = OpenDialog(oDB)
            ' Index 0 of the strategy reports is the one the assertions expect to be the
            ' performance summary with REPORT_ON Strategy.
            Find(Of ListBox)(oForm, "lstProfileReports").SelectedIndex = 0
            Dim asSeen As List(Of String) = ViewerTests.Shown(Sub() Find(Of Button)(oForm, "cmdView").PerformClick())
            Assert.StartsWith("Viewing Performance Summary Report", asSeen.Single())
            Assert.Contains("REPORT_ON: Strategy", asSeen.Single())
            oForm.Close()
        End Using
    End Sub

End Class
