using System;
using System.IO;
using EldeLin;
using HostApp;
using Xunit;

namespace OTControl2010.Tests
{
    /// <summary>
    /// The walk-forward control as a script drives it, on the host application stand-in.
    /// </summary>
    [Collection("host application")]
    public class WalkForwardTests : IDisposable
    {
        private readonly string msFolder;
        private readonly CHostApp moApp;

        public WalkForwardTests()
        {
            msFolder = Path.Combine(Path.GetTempPath(), "otwalk-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(msFolder, "Profiles"));
            Directory.CreateDirectory(Path.Combine(msFolder, "Data"));
            File.WriteAllText(Path.Combine(msFolder, "Profiles", "Stocks.ini"),
                "[Profile]\nDate=2024-03-08\nLimitDataToFTBTPeriod=True\n[Symbols]\nABC=\n");
            // This file has no header line, unlike the one in ControlTests, and GetDP still counts
            // all three rows.
            File.WriteAllText(Path.Combine(msFolder, "Data", "ABC.csv"),
                "2024-03-04,10,11,9,10.5,1000\n2024-03-05,10.5,12,10,11.5,1100\n2024-03-06,11.5,12.5,11,12,1200\n");
            moApp = CHostApp.Start(msFolder);
        }

        public void Dispose()
        {
            Directory.Delete(msFolder, true);
        }

        [Fact]
        public void RunToDoPassesTheSevenFlagsToTheirStepsAndWaits()
        {
            var oControl = new CCTRLWalkForward();
            // Commands stays empty while CommandsRun lists the steps in order. So RunToDo runs its
            // steps before it returns, rather than queueing them as RunAutoMode does.
            oControl.RunToDo(true, false, false, true, true, false, true);
            Assert.Empty(moApp.Commands);
            Assert.Equal(new[] { "UpdateCOT", "DownloadData", "Analyze", "AnalyzeCurrentListOnly", "Train" }, moApp.CommandsRun);
        }

        [Fact]
        public void GetDPHandsOnTheSymbolsBars()
        {
            var oControl = new CCTRLWalkForward();
            COTDPBase oDP = oControl.GetDP("ABC", "USA", "NYSE", enuSymbolType.enuSymbolTypeStock);
            Assert.Equal(3, oDP.NumRec);
            // Records are zero-based: record 2 is the 6 March bar, with a close of 12. An unknown
            // symbol gives null.
            Assert.Equal(12f, oDP.get_Close(2));
            Assert.Null(oControl.GetDP("NONE", "USA", "NYSE", enuSymbolType.enuSymbolTypeStock));
        }

        [Fact]
        public void AProfileIsOpenedWithItsSettingsAndReopened()
        {
            var oControl = new CCTRLWalkForward();
            // A missing profile returns false here, where CCTRLLanbeTro.OpenProfile throws.
            Assert.False(oControl.OpenProfile("Futures"));
            Assert.True(oControl.OpenProfile("Stocks"));
            Assert.Equal("Stocks", oControl.ProfileName);
            Assert.Equal(Path.Combine(msFolder, "Profiles", "Stocks.ini"), oControl.ProfileDBPath);
            Assert.True(oControl.LimitDataToFTBTPeriod);
            // This profile does not set FloatingBackTestPeriod, so it reads false.
            Assert.False(oControl.FloatingBackTestPeriod);
            oControl.ChangeMode(enuMode.LAB_MODE);
            oControl.ReOpenProfile();
            Assert.Equal("Stocks", oControl.ProfileName);
            // A new CCTRLLanbeTro sees LAB_MODE, so the mode lives in the application rather than
            // in the control. Spaces are stripped so that the check matches both "Mode=LAB_MODE"
            // and "Mode = LAB_MODE" in the saved file.
            Assert.Equal(enuMode.LAB_MODE, new CCTRLLanbeTro().Mode);
            Assert.Contains("Mode=LAB_MODE", File.ReadAllText(oControl.ProfileDBPath).Replace(" ", ""));
        }

        [Fact]
        public void CloseOTEndsTheApplicationWithoutSavingTheProfile()
        {
            var oControl = new CCTRLWalkForward();
            Assert.True(oControl.OTInitialized());
            Assert.Equal(msFolder, oControl.OTPath());
            oControl.OpenProfile("Stocks");
            // XYZ is added to the open profile through the other control. The file check after
            // CloseOT shows that the change was dropped, not saved.
            new CCTRLLanbeTro().AddSymbol("XYZ", "USA", "NYSE", enuSymbolType.enuSymbolTypeStock);
            oControl.CloseOT();
            Assert.False(oControl.OTInitialized());
            Assert.DoesNotContain("XYZ", File.ReadAllText(Path.Combine(msFolder, "Profiles", "Stocks.ini")));
        }
    }
}
