using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OSRisingStop.Tests
{
    /// <summary>
    /// The Rising Stop run as the host runs a stop (stubs/Host: long from rec 20, then each exit opens
    /// the other way on the next bar), on bars made here: flat at 100 to rec 19, up 1 a bar to 140
    /// (rec 59), down 1 a bar to 100 (rec 99), up 1 a bar again; each bar spans half a point either
    /// side of its close, so from rec 20 on every true range is 1.5.
    /// </summary>
    public class RisingStopTests
    {
        private static string Bars()
        {
            string sPath = Path.Combine(Path.GetTempPath(), "OSRisingStopTests.bars.csv");
            var oLines = new List<string> { "Date,Open,High,Low,Close,Volume" };
            for (int i = 0; i < 130; i++)
            {
                int nClose = i < 20 ? 100 : i < 60 ? 100 + (i - 19) : i < 100 ? 140 - (i - 59) : 100 + (i - 99);
                oLines.Add(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                    new DateTime(2020, 1, 1).AddDays(i), nClose, nClose + 0.5, nClose - 0.5));
            }
            File.WriteAllLines(sPath, oLines);
            return sPath;
        }

        private static string Run(params string[] asParams)
        {
            var asArgs = new List<string> { "run", typeof(CSystemsLib).Assembly.Location, "CRisingStop", Bars() };
            asArgs.AddRange(asParams);
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out, oOldErr = Console.Error;
            Console.SetOut(oOut);
            Console.SetError(oOut);
            try { Assert.Equal(0, global::Host.Program.Main(asArgs.ToArray())); }
            finally { Console.SetOut(oOld); Console.SetError(oOldErr); }
            return oOut.ToString().Replace("\r\n", "\n");
        }

        [Fact]
        public void StopStartsOneAtrAwayAndClosesInByAQuarterAtrEachBar()
        {
            // ATR Periods 1: the ATR is the bar's true range, 1.5. Long at 101 (rec 20): stop 99.5,
            // +0.375 a bar, 120.875 on rec 77; the low of rec 78 (120.5) is under it. Short at 120
            // (rec 79): stop 121.5, -0.375 a bar, 110.25 on rec 109; the high of rec 110 (111.5) is over it.
            string sOut = Run("ATR Periods=1");
            Assert.Contains("long  entry 2020-01-21 (rec 20) at 101: exit 2020-03-19 (rec 78)", sOut);
            Assert.Contains("short entry 2020-03-20 (rec 79) at 120: exit 2020-04-20 (rec 110)", sOut);
            Assert.Contains("long  entry 2020-04-21 (rec 111) at 112: no exit up to the last bar", sOut);
            // The line of each closed trade runs from two bars after entry to the exit bar, each point
            // the stop that guarded that bar.
            Assert.Contains("PlotPricePolyLine rec 22 at 99.875 to rec 23 at 100.25\n", sOut);
            Assert.Contains("PlotPricePolyLine rec 77 at 120.5 to rec 78 at 120.875\n", sOut);
            Assert.Contains("PlotPricePolyLine rec 109 at 110.625 to rec 110 at 110.25\n", sOut);
            Assert.DoesNotContain("to rec 79 at", sOut);
        }
    }
}
