using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OSPositionTrader.Tests
{
    /// <summary>
    /// The Position Trader library run as the host runs it (stubs/Host), on bars made here: flat at
    /// 100 to rec 29, up 1 a bar from 102 (rec 30) to 111 (rec 39), then 95 to the end; each bar
    /// spans 1 either side of its close.
    /// </summary>
    public class PositionTraderTests
    {
        private static string Bars()
        {
            string sPath = Path.Combine(Path.GetTempPath(), "OSPositionTraderTests.bars.csv");
            var oLines = new List<string> { "Date,Open,High,Low,Close,Volume" };
            for (int i = 0; i < 50; i++)
            {
                int nClose = i < 30 ? 100 : i < 40 ? 102 + (i - 30) : 95;
                oLines.Add(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                    new DateTime(2020, 1, 1).AddDays(i), nClose, nClose + 1, nClose - 1));
            }
            File.WriteAllLines(sPath, oLines);
            return sPath;
        }

        private static string Host(params string[] asArgs)
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out, oOldErr = Console.Error;
            Console.SetOut(oOut);
            Console.SetError(oOut);
            try { Assert.Equal(0, global::Host.Program.Main(asArgs)); }
            finally { Console.SetOut(oOld); Console.SetError(oOldErr); }
            return oOut.ToString().Replace("\r\n", "\n");
        }

        [Fact]
        public void LibraryNamesItselfAndItsSystem()
        {
            string sOut = Host("list", typeof(CSystemsLib).Assembly.Location);
            Assert.Contains("ID 243, \"Position Trader\"", sOut);
            Assert.Contains("\"Position Trader Donchian Breakout\" (PT-DB)", sOut);
        }

        [Fact]
        public void SignalsOnTheFirstCloseOutsideThePriorBarsChannel()
        {
            // The close of rec 30 (102) is over the 20-bar high of rec 29 (101): long; the rising
            // closes after it never pass the high of the bar before. The close of rec 40 (95) is under
            // the 20-bar low of rec 39 (99): short; the flat 95s after it stay inside.
            string sOut = Host("run", typeof(CSystemsLib).Assembly.Location, "CPTDonchianBreakout", Bars());
            Assert.Contains("CreateSignals: 2 signals\n", sOut);
            Assert.Contains("2020-01-31  rec   30  enuSignalsLong", sOut);
            Assert.Contains("2020-02-10  rec   40  enuSignalsShort", sOut);
            Assert.Contains("PlotPriceIndicator recs 21..49\n    2020-01-22  101\n", sOut);
        }
    }
}
