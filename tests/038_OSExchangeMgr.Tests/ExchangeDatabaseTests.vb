Imports System.Windows.Forms

''' <summary>
''' The exchange manager's database jobs as the host runs them: InitializeADO on an ExchangeInfo
''' database made here (75 time zones, NYSE and LSE with their sessions in GMT, a NYSE holiday),
''' then the date services and lists.
''' </summary>
Public Class ExchangeDatabaseTests

    Private Shared Function MakeExchangeDb() As String
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "ExchangeInfo" & Guid.NewGuid().ToString("N") & ".otd")
        Dim oDB As dao.Database = New dao.DBEngine().CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [TimeZoneInfo] ([TimeZoneId] LONG, [DefaultTimeZone] BIT, [RegIDWIN9X] TEXT(64), [RegIDWINNT] TEXT(64), [RegIDWIN2K] TEXT(64), [RegIDVISTA] TEXT(64), " &
                    "[DisplayName] TEXT(128), [Bias] DOUBLE, [SupportDaylight] BIT, [StandardBias] DOUBLE, [DaylightBias] DOUBLE, [DaylightDate] DATETIME, [StandardDate] DATETIME)")
        For nId As Integer = 1 To 74
            Dim sName As String = "Zone " & nId
            Dim dBias As Double = 0
            Dim bDaylight As Boolean = False
            If nId = enuNSTimeZone.enuTZEastern Then
                ' UTC-5, daylight from the second Sunday of March to the first Sunday of November.
                sName = "(GMT-05:00) Eastern Time (US & Canada)" : dBias = 300 : bDaylight = True
            ElseIf nId = enuNSTimeZone.enuTZGMT Then
                sName = "(GMT) Greenwich Mean Time : London"
            End If
            oDB.Execute(String.Format("INSERT INTO [TimeZoneInfo] VALUES ({0}, {1}, 'z{0}', 'z{0}', 'z{0}', 'z{0}', '{2}', {3}, {4}, 0, {5}, #3/11/2007 2:00#, #11/4/2007 2:00#)",
                                      nId, If(nId = enuNSTimeZone.enuTZEastern, "True", "False"), sName, dBias, If(bDaylight, "True", "False"), If(bDaylight, -60, 0)))
        Next
        oDB.Execute("CREATE TABLE [ExchangeInfo] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [TickSize] DOUBLE, [PriceModifier] DOUBLE, [TimeZoneId] SHORT, " &
                    "[Time Zone] SHORT, [DailyBarsInWeekend] SHORT, [NumberOfSessions] SHORT, [FenveLio] BIT, [Type] TEXT(50))")
        oDB.Execute("INSERT INTO [ExchangeInfo] VALUES ('US', 'NYSE', 1, 0.01, 1, " & enuNSTimeZone.enuTZEastern & ", -5, 0, 5, False, 'Stocks')")
        oDB.Execute("INSERT INTO [ExchangeInfo] VALUES ('GB', 'LSE', 2, 0.25, 1, " & enuNSTimeZone.enuTZGMT & ", 0, 0, 5, False, 'Stocks')")
        oDB.Execute("CREATE TABLE [Exchanges] ([Country] TEXT(50), [Name] TEXT(50), [IndexOfTradeSession] SHORT, [Start Time] DATETIME, [End Time] DATETIME)")
        ' One session a weekday, Monday 1/3/2000 to Friday, in GMT: 14:30-21:00 is 9:30-16:00 in
        ' New York; LSE 8:00-16:30.
        For nDay As Integer = 3 To 7
            oDB.Execute(String.Format("INSERT INTO [Exchanges] VALUES ('US', 'NYSE', 1, #1/{0}/2000 14:30#, #1/{0}/2000 21:00#)", nDay))
            oDB.Execute(String.Format("INSERT INTO [Exchanges] VALUES ('GB', 'LSE', 2, #1/{0}/2000 8:00#, #1/{0}/2000 16:30#)", nDay))
        Next
        oDB.Execute("CREATE TABLE [Holidays] ([Country] TEXT(50), [Exchange] TEXT(50), [Start Time] DATETIME, [End Time] DATETIME, [FenveLio] BIT)")
        ' Thanksgiving 2026, the whole day in New York (05:00 GMT to 05:00 GMT the next day).
        oDB.Execute("INSERT INTO [Holidays] VALUES ('US', 'NYSE', #11/26/2026 5:00#, #11/27/2026 4:59#, False)")
        oDB.Execute("CREATE TABLE [CurrencySymbols] ([Symbol] TEXT(10), [Name] TEXT(50))")
        oDB.Execute("INSERT INTO [CurrencySymbols] VALUES ('$', 'US Dollar')")
        oDB.Close()
        Return sPath
    End Function

    ''' <summary>A GMT time in this machine's time, the zone the calendar is kept in.</summary>
    Private Shared Function Utc(ByVal dGmt As Date) As Date
        Return TimeZoneInfo.ConvertTimeFromUtc(dGmt, TimeZoneInfo.Local)
    End Function

    Private Shared Function Started(ByVal sDb As String) As CTradePeriodMgr
        modMain.goProcess = New Host.CHostProcess()
        modOTError.InitError(IO.Path.GetTempPath(), "ExchangeDatabaseTests.log")
        Dim oMgr As New CTradePeriodMgr()
        oMgr.DefaultCountry = "US"
        oMgr.DefaultExchange = "NYSE"
        oMgr.InitializeADO(sDb)
        Return oMgr
    End Function

    <Fact>
    Public Sub DateServicesFollowTheExchangeSessionsAndHolidays()
        Dim sDb As String = MakeExchangeDb()
        Dim oMgr As CTradePeriodMgr = Started(sDb)
        Try
            ' The calendar is kept in this machine's zone; the times here are GMT ones (Utc), so New
            ' York's day session opens at 14:30. A daily bar is dated by its session open; before the
            ' open a time belongs to the previous trading day.
            Assert.Equal(Utc(#11/25/2026 2:30:00 PM#), oMgr.MakeTradeDate("US", "NYSE", Utc(#11/26/2026#), enuPeriodicity.enuPeriodDaily, 1))
            Assert.Equal(Utc(#11/27/2026 2:30:00 PM#), oMgr.MakeTradeDate("US", "NYSE", Utc(#11/28/2026#), enuPeriodicity.enuPeriodDaily, 1))
            ' Two bars after 11/24's: 11/25 and, over Thanksgiving, 11/27.
            Assert.Equal(Utc(#11/27/2026 2:30:00 PM#), oMgr.DateBarsAfter("US", "NYSE", Utc(#11/25/2026#), 2, enuPeriodicity.enuPeriodDaily, 1))
            Assert.Equal(3, oMgr.NumTradeBarsBetween("US", "NYSE", Utc(#11/24/2026#), Utc(#11/30/2026#), enuPeriodicity.enuPeriodDaily, 1))
            ' London keeps that Thursday.
            Assert.Equal(4, oMgr.NumTradeBarsBetween("GB", "LSE", Utc(#11/24/2026#), Utc(#11/30/2026#), enuPeriodicity.enuPeriodDaily, 1))
            Assert.Equal(Utc(#11/25/2026 8:00:00 AM#), oMgr.MakeTradeDate("GB", "LSE", Utc(#11/26/2026#), enuPeriodicity.enuPeriodDaily, 1))
            ' 30-minute bars: 17:07 is in the bar of 17:00; 10:07 is before the open, so the last bar
            ' of the day before; two bars after 15:30 is 16:30.
            Assert.Equal(Utc(#12/1/2026 5:00:00 PM#), oMgr.MakeTradeDate("US", "NYSE", Utc(#12/1/2026 5:07:00 PM#), enuPeriodicity.enuPeriodMinutes, 30))
            Assert.Equal(Utc(#11/30/2026 8:30:00 PM#), oMgr.MakeTradeDate("US", "NYSE", Utc(#12/1/2026 10:07:00 AM#), enuPeriodicity.enuPeriodMinutes, 30))
            Assert.Equal(Utc(#12/1/2026 4:30:00 PM#), oMgr.DateBarsAfter("US", "NYSE", Utc(#12/1/2026 3:30:00 PM#), 2, enuPeriodicity.enuPeriodMinutes, 30))

            Assert.Equal(New String() {"GB|LSE", "US|NYSE"}, oMgr.ExchangesCountriesList.ToArray())
            Assert.Equal("GB", oMgr.GetExchangeCountry("lse"))
            Assert.Equal(New String() {"NYSE"}, oMgr.ExchangesForCountry("US").ToArray())
            Assert.Equal(1, oMgr.CurrencySymbols.Count)
            ' Eastern time is 5 hours behind GMT in winter, 4 in summer.
            Assert.Equal(#1/5/2026 9:30:00 AM#, oMgr.ConvertDate(#1/5/2026 2:30:00 PM#, enuNSTimeZone.enuTZGMT, enuNSTimeZone.enuTZEastern, True))
            Assert.Equal(#7/6/2026 10:30:00 AM#, oMgr.ConvertDate(#7/6/2026 2:30:00 PM#, enuNSTimeZone.enuTZGMT, enuNSTimeZone.enuTZEastern, True))
        Finally
            oMgr.Terminate()
            IO.File.Delete(sDb)
        End Try
    End Sub

    ''' <summary>
    ''' Runs oAct on the dialog titled sTitle once the modal call has shown it, then closes it.
    ''' </summary>
    Private Shared Function OnDialog(ByVal sTitle As String, ByVal oAct As Action(Of Form)) As Timer
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        If oForm.Text = sTitle Then
                                            oTimer.Stop()
                                            oAct(oForm)
                                            Exit For
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    Private Shared Function Find(Of T As Control)(ByVal oParent As Control, ByVal sName As String) As T
        Return CType(oParent.Controls.Find(sName, True)(0), T)
    End Function

    <Fact>
    Public Sub ExchangeSettingsDialogSetsTheDefaultExchange()
        Dim sDb As String = MakeExchangeDb()
        Dim oMgr As CTradePeriodMgr = Started(sDb)
        Try
            Dim asCountries As New List(Of String)
            OnDialog("Exchange Settings", Sub(oForm)
                                              Dim cboCountry As ComboBox = CType(oForm.Controls(1), ComboBox)
                                              For Each o As Object In cboCountry.Items
                                                  asCountries.Add(CStr(o))
                                              Next
                                              cboCountry.SelectedItem = "GB"
                                              CType(oForm.AcceptButton, Button).PerformClick()
                                          End Sub)
            oMgr.DoExchangeSettings(False)
            Assert.Equal(New String() {"GB", "US"}, asCountries.ToArray())
            Assert.Equal("GB", oMgr.DefaultCountry)
            Assert.Equal("LSE", oMgr.DefaultExchange)
        Finally
            oMgr.Terminate()
            IO.File.Delete(sDb)
        End Try
    End Sub

    <Fact>
    Public Sub HolidayEditorListsAnExchangesHolidaysInItsTime()
        Dim sDb As String = MakeExchangeDb()
        Dim oMgr As CTradePeriodMgr = Started(sDb)
        Try
            Dim asExchanges As New List(Of String), asHolidays As New List(Of String)
            OnDialog("Edit Exchange Holidays", Sub(oForm)
                                                   Dim lstExchanges As ListBox = Find(Of ListBox)(oForm, "lstExchanges")
                                                   For Each o As Object In lstExchanges.Items
                                                       asExchanges.Add(CStr(o))
                                                   Next
                                                   lstExchanges.SelectedItem = "NYSE"
                                                   For Each o As Object In Find(Of ListBox)(oForm, "lstHolidays").Items
                                                       asHolidays.Add(o.ToString())
                                                   Next
                                                   oForm.Close()
                                               End Sub)
            oMgr.DoHolidaySettings()
            ' The default country US is selected; its exchanges follow "(All Exchanges)".
            Assert.Equal("NYSE", asExchanges(asExchanges.Count - 1))
            Assert.Equal(2, asExchanges.Count)
            ' Thanksgiving, stored 05:00-04:59 GMT, is listed in New York time.
            Assert.Single(asHolidays)
            Assert.Contains("11/26/2026", asHolidays(0))
        Finally
            oMgr.Terminate()
            IO.File.Delete(sDb)
        End Try
    End Sub
End Class
