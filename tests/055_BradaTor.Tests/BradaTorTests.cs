using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BradaTor.Tests
{
    /// <summary>
    /// The VelveZo library as the host runs it (stubs/Host), on nine bars made here (open, close):
    /// down 101 to 100, up to 101 (a turn up), up to 102, down from 102.5 to 102 (a turn down), up
    /// to 103 (a turn up), down to 100 (a turn down), up to 100.5 (a turn up), up to 101, down to
    /// 100.8 (a turn down); each bar spans half a point past its open and close.
    /// </summary>
    public class BradaTorTests
    {
        private static readonly float[,] mafBars = {
            { 101, 100, 1000 }, { 100, 101, 2000 }, { 101, 102, 3000 }, { 102.5f, 102, 1000 }, { 102, 103, 1000 },
            { 103, 100, 1000 }, { 100, 100.5f, 1000 }, { 100.5f, 101, 1000 }, { 101, 100.8f, 1000 } };

        private static string MakeBars()
        {
            string sPath = Path.Combine(Path.GetTempPath(), "BradaTorTests.bars.csv");
            var oLines = new List<string> { "Date,Open,High,Low,Close,Volume" };
            for (int i = 0; i < mafBars.GetLength(0); i++)
                oLines.Add(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{4},{5}", new DateTime(2020, 1, 1).AddDays(i),
                    mafBars[i, 0], Math.Max(mafBars[i, 0], mafBars[i, 1]) + 0.5f, Math.Min(mafBars[i, 0], mafBars[i, 1]) - 0.5f, mafBars[i, 1], mafBars[i, 2]));
            File.WriteAllLines(sPath, oLines);
            return sPath;
        }

        private static string Host(int nExpected, params string[] asArgs)
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out, oOldErr = Console.Error;
            Console.SetOut(oOut);
            Console.SetError(oOut);
            try { Assert.Equal(nExpected, global::Host.Program.Main(asArgs)); }
            finally { Console.SetOut(oOld); Console.SetError(oOldErr); }
            return oOut.ToString().Replace("\r\n", "\n");
        }

        private static string Run(int nExpected, string sClass, params string[] asParams)
        {
            return Host(nExpected, new[] { "run", typeof(CSystemsLib).Assembly.Location, sClass, MakeBars() }.Concat(asParams).ToArray());
        }

        /// <summary>
        /// Periods 3: the turn up to 103 on rec 4 is above the one to 101 on rec 1, a long; the turn
        /// down to 100 on rec 5 is below the one to 102 on rec 3, a short. The turn up to 100.5
        /// (rec 6) is under 103 and the turn down to 100.8 (rec 8) over 100: no signal.
        /// </summary>
        [Fact]
        public void HigherLowLongsOnAHigherTurnUpAndShortsOnALowerTurnDown()
        {
            string sOut = Run(0, "CSystemHIRLO", "Periods=3");
            Assert.Matches("CreateSignals: 2 signals[^\n]*\n(?:[^\n]*warm-up[^\n]*\n)?  2020-01-05  rec    4  enuSignalsLong\n  2020-01-06  rec    5  enuSignalsShort\nCreatePlot:", sOut);
        }

        [Fact]
        public void HigherLowRefusesPeriodsUnderOne()
        {
            Assert.Contains("Periods cannot be less than one (1).", Run(2, "CSystemHIRLO", "Periods=0"));
        }

        /// <summary>
        /// EMA(3) of the closes (100, 100.5, 101.25 ...) times EMA(3) of the volumes (1000, 1500,
        /// 2250 ...), both seeded at the first bar.
        /// </summary>
        [Fact]
        public void MoneyFlowIsTheAverageCloseTimesTheAverageVolume()
        {
            string sOut = Run(0, "CMFLO", "Periods=3");
            Assert.Contains("GetEntryFilterData: one array for long and short\n  2020-01-01  100000\n  2020-01-02  150750\n  2020-01-03  227812.5\n  2020-01-04  165140.6", sOut);
            Assert.Matches("PlotFullIndicator recs 0..8\\s+2020-01-01  100000\\s", sOut);
        }
    }
}
