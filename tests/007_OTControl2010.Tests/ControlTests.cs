/*
 * Drives CCTRLLanbeTro against a CHostApp started on a fresh temporary folder for each test. Each
 * test checks both the control's answers and what the application recorded or wrote to disk. The
 * constructor lays out a Stocks profile naming IBM and a two-week ABC bar file. xUnit builds a new
 * instance for each test, so no test sees another's files, and Dispose removes the folder. Both
 * test classes share the "host application" collection, so they never drive the application at the
 * same time.
 */
using System;
using System.IO;
using System.Linq;
using EldeLin;
using HostApp;
using Xunit;

namespace OTControl2010.Tests
{
    /// <summary>
    /// The controls as a script or .NET client drives them: each creates the host application's
    /// automation object by its ProgId (the stand-in stubs/HostApp, found beside the library) and
    /// works on the application started here in a folder of its own.
    /// </summary>
    [Collection("host application")]
    public class ControlTests : IDisposable
    {
        private readonly string msFolder;
        private readonly CHostApp moApp;

        public ControlTests()
        {
            // A GUID makes the folder unique to this instance, so leftovers from an aborted run
            // cannot collide with it.
            msFolder = Path.Combine(Path.GetTempPath(), "otcontrol-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(msFolder, "Profiles"));
            Directory.CreateDirectory(Path.Combine(msFolder, "Data"));
            File.WriteAllText(Path.Combine(msFolder, "Profiles", "Stocks.ini"),
                "[Profile]\nDate=2024-03-08\nChartBars=120\nFloatingBackTestPeriod=True\n[Symbols]\nIBM=\n");
            // Two weeks of weekday bars, Monday 4 to Friday 15 March 2024.
            File.WriteAllText(Path.Combine(msFolder, "Data", "ABC.csv"),
                "Date,Open,High,Low,Close,Volume\n" +
                "2024-03-04,10,11,9,10.5,1000\n2024-03-05,10.5,12,10,11.5,1100\n2024-03-06,11.5,12.5,11,12,1200\n" +
                "2024-03-07,12,13,11.5,12.5,1300\n2024-03-08,12.5,13.5,12,13,1400\n2024-03-11,13,14,12.5,13.5,1500\n" +
                "2024-03-12,13.5,14,13,13.25,1600\n2024-03-13,13.25,13.5,12,12.5,1700\n2024-03-14,12.5,13,12,12.75,1800\n" +
                "2024-03-15,12.75,13.25,12.25,13.1,1900\n");
            moApp = CHostApp.Start(msFolder);
        }

        public void Dispose()
        {
            // Recursive, because the tests rewrite the profile and add Settings.ini beside the
            // data.
            Directory.Delete(msFolder, true);
        }

        [Fact]
        public void AProfileIsOpenedChartedAndSavedWithTheSymbolAdded()
        {
            var oControl = new CCTRLLanbeTro();
            oControl.OpenProfile("Stocks");
            Assert.Equal(new DateTime(2024, 3, 8), oControl.ProfileDate);
            Assert.Equal(120, oControl.ChartBars);
            Assert.True(oControl.get_SymbolExists("IBM"));

            // Adding ABC succeeds once. The second call returns false for the duplicate instead of
            // adding it again.
            Assert.True(oControl.AddSymbol("ABC", "USA", "NYSE", enuSymbolType.enuSymbolTypeStock));
            Assert.False(oControl.AddSymbol("ABC", "USA", "NYSE", enuSymbolType.enuSymbolTypeStock));
            // ABC is now in the profile, so it is charted even with the third argument false.
            oControl.ReplaceChart("ABC", true, false);
            oControl.SetupChart("Courier", 9f, enuChartType.enuChartTypeCandle, enuChartColorScheme.enuChartColorSchemeDark, 640, 480);
            // Single also proves that exactly one chart window was opened.
            CChartWindow oChart = moApp.Charts.Single();
            Assert.Equal(oChart.Handle, oControl.ActiveChartHandle);
            Assert.Equal("ABC", oChart.Symbol);
            Assert.Equal(640, oChart.Width);
            Assert.Equal(480, oChart.Height);

            // Closing sets the active chart handle back to 0 and saves the profile, which now
            // lists ABC beside IBM.
            oControl.CloseProfile();
            Assert.Equal(0, oControl.ActiveChartHandle);
            string sSaved = File.ReadAllText(Path.Combine(msFolder, "Profiles", "Stocks.ini"));
            Assert.Contains("IBM", sSaved);
            Assert.Contains("ABC", sSaved);
        }

        [Fact]
        public void AMissingProfileIsReportedToTheCaller()
        {
            var oControl = new CCTRLLanbeTro();
            // Here the missing profile file surfaces as an exception, whereas
            // CCTRLWalkForward.OpenProfile returns false.
            Assert.Throws<FileNotFoundException>(() => oControl.OpenProfile("Futures"));
        }

        [Fact]
        public void ASymbolOutsideTheProfileIsChartedOnlyWhereAllowed()
        {
            var oControl = new CCTRLLanbeTro();
            oControl.OpenProfile("Stocks");
            // XYZ is not in the profile. With the third argument false no chart opens and the
            // handle stays 0. With it true, the chart opens and XYZ joins the profile.
            oControl.ReplaceChart("XYZ", true, false);
            Assert.Equal(0, oControl.ActiveChartHandle);
            oControl.ReplaceChart("XYZ", true, true);
            Assert.NotEqual(0, oControl.ActiveChartHandle);
            Assert.True(oControl.get_SymbolExists("XYZ"));
        }

        [Fact]
        public void TradeDatesSkipTheWeekend()
        {
            var oControl = new CCTRLLanbeTro();
            // 2024-03-09 is a Saturday, so it falls back to Friday the 8th and the 15:00 time is
            // dropped. Friday's next trade date is Monday the 11th, and Monday's previous one is
            // Friday again.
            Assert.Equal(new DateTime(2024, 3, 8), oControl.MakeTradeDate(new DateTime(2024, 3, 9, 15, 0, 0)));
            Assert.Equal(new DateTime(2024, 3, 11), oControl.NextTradeDate(new DateTime(2024, 3, 8)));
            Assert.Equal(new DateTime(2024, 3, 8), oControl.PrevTradeDate(new DateTime(2024, 3, 11)));
        }

        [Fact]
        public void RealTimeFieldsAndTheLastDateComeFromTheSymbolsBars()
        {
            var oControl = new CCTRLLanbeTro();
            // No profile is opened, so the fields come straight from Data/ABC.csv. Last is the 15
            // March close of 13.1, PrevClose is the 14 March close of 12.75 and Volume is 1900.
            Assert.Equal("13.1", oControl.GetRTField("ABC", enuField.enuFieldLast));
            Assert.Equal("12.75", oControl.GetRTField("ABC", enuField.enuFieldPrevClose));
            Assert.Equal("1900", oControl.get_GetField("ABC", "Volume"));
            Assert.Equal(new DateTime(2024, 3, 15), oControl.get_LastDPDate("ABC", enuPeriodicity.enuPeriodDaily, 1));
            // The weekly bar covering 11 to 15 March is dated by its Monday.
            Assert.Equal(new DateTime(2024, 3, 11), oControl.get_LastDPDate("ABC", enuPeriodicity.enuPeriodWeekly, 1));
            // An unknown symbol gives an empty string, not an exception.
            Assert.Equal("", oControl.GetRTField("NONE", enuField.enuFieldLast));
        }

        [Fact]
        public void IniItemsAreWrittenAndReadBack()
        {
            var oControl = new CCTRLLanbeTro();
            // The ini file name is resolved in the application folder, as the check on msFolder
            // below shows. A key that was never set reads back as empty.
            oControl.set_IniFile("Settings.ini", "Charts", "Font", "Courier");
            Assert.Equal("Courier", oControl.get_IniFile("Settings.ini", "Charts", "Font"));
            Assert.Equal("", oControl.get_IniFile("Settings.ini", "Charts", "Size"));
            Assert.Contains("Font", File.ReadAllText(Path.Combine(msFolder, "Settings.ini")));
        }

        [Fact]
        public void AutoModeQueuesTheCheckedStepsOfEachProfile()
        {
            var oControl = new CCTRLLanbeTro();
            string[] asProfiles = { "Stocks", "Futures" };
            // Only the first and third check states are enuChecked, and they become CollectData
            // and Analyze for each profile. That gives 2 profiles × (OpenProfile + 2 steps) = 6
            // queued commands. The missing Futures profile is queued as well, since nothing runs
            // yet.
            oControl.RunAutoMode(2, ref asProfiles, IOTLanbeTro.enuCheckState.enuChecked, IOTLanbeTro.enuCheckState.enuUnchecked,
                IOTLanbeTro.enuCheckState.enuChecked, IOTLanbeTro.enuCheckState.enuUnchecked);
            Assert.Equal(enuMode.AUTO_MODE, oControl.Mode);
            Assert.Equal(6, oControl.CommandCount);
            Assert.Equal(new[] { "OpenProfile Stocks", "CollectData", "Analyze", "OpenProfile Futures", "CollectData", "Analyze" }, moApp.Commands);
        }

        [Fact]
        public void TheFocusListFilterIsSwitchedPerProfileAndTheCallersArrayStays()
        {
            var oControl = new CCTRLLanbeTro();
            string[] asProfiles = { "Stocks", "Futures" };
            string[] asMine = asProfiles;
            // The ref array comes back as the same array, which Assert.Same checks by reference.
            oControl.DisableFLFilter(2, ref asProfiles);
            Assert.Same(asMine, asProfiles);
            Assert.True(moApp.FLFilterDisabled.SetEquals(new[] { "Stocks", "Futures" }));
            string[] asOne = { "Futures" };
            // Enabling Futures removes only that profile from the disabled set, leaving Stocks.
            oControl.EnableFLFilter(1, ref asOne);
            Assert.Equal(new[] { "Stocks" }, moApp.FLFilterDisabled.ToArray());
        }

        [Fact]
        public void ACallAfterDisposeFails()
        {
            var oControl = new CCTRLLanbeTro();
            oControl.Dispose();
            // After Dispose the control fails any further call with NullReferenceException.
            Assert.Throws<NullReferenceException>(() => oControl.CloseCharts());
        }
    }
}
