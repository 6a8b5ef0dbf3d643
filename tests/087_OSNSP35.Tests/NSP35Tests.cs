using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using EldeLin;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OSNSP35.Tests
{
    /// <summary>
    /// The NSP-35 library: its system run as the host runs it (stubs/Host) on bars made here, and its
    /// money-management method asked for the investment of one order as the equity run asks it.
    /// Bars: close up 0.5 % a bar from 100, but +3 % on rec 220 and -2 % on recs 226-228; an up bar
    /// spans its close +-s, where s is 1 and shrinks by 2 % a bar from rec 170 (so the Mass Index
    /// stays near 23); a down bar runs from its open + s to its close - 0.02 s (close at its low).
    /// </summary>
    public class NSP35Tests
    {
        private static string Bars()
        {
            string sPath = Path.Combine(Path.GetTempPath(), "OSNSP35Tests.bars.csv");
            var oLines = new List<string> { "Date,Open,High,Low,Close,Volume" };
            double c = 100, s = 1;
            for (int i = 0; i < 240; i++)
            {
                double o = c;
                if (i == 220) c *= 1.03; else if (i >= 226 && i <= 228) c *= 0.98; else if (i > 0) c *= 1.005;
                if (i >= 170) s *= 0.98;
                double h = c >= o ? c + s : o + s, l = c >= o ? c - s : c - 0.02 * s;
                oLines.Add(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.####},{2:0.####},{3:0.####},{4:0.####},1000",
                    new DateTime(2020, 1, 1).AddDays(i), o, h, l, c));
            }
            File.WriteAllLines(sPath, oLines);
            return sPath;
        }

        private static string Host(params string[] asArgs)
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out;
            Console.SetOut(oOut);
            try { Assert.Equal(0, global::Host.Program.Main(asArgs)); }
            finally { Console.SetOut(oOld); }
            return oOut.ToString();
        }

        [Fact]
        public void ListShowsTheLibraryAndItsSystem()
        {
            string sOut = Host("list", typeof(CSystemsLib).Assembly.Location);
            Assert.Matches("library\\s+OSNSP35.CSystemsLib\\s+ID 225, \"NSP-35\"", sOut);
            Assert.Matches("system\\s+OSNSP35.CNSP35System\\s+\"NSP35 System\" \\(NSP35\\)", sOut);
        }

        /// <summary>
        /// Rec 220: up 3 % on the day, 5 % on 5 bars, CCI(9) 200, Mass Index 23, %K 95: a short.
        /// Recs 227, 228: close at the bottom of its bar and of 5 bars, down 2.5 % and 5 % on 5
        /// bars, far over the 200 EMA after a strong 50-bar rise: buys (rec 226 is down only 0.03 %).
        /// </summary>
        [Fact]
        public void SystemBuysPullbacksAndShortsSpikesInAStrongRise()
        {
            string sOut = Host("run", typeof(CSystemsLib).Assembly.Location, "CNSP35System", Bars());
            Assert.Contains("CreateSignals: 3 signals", sOut);
            Assert.Contains("rec  220  enuSignalsShort", sOut);
            Assert.Contains("rec  227  enuSignalsLong", sOut);
            Assert.Contains("rec  228  enuSignalsLong", sOut);
        }

        /// <summary>
        /// 10 % of the equity per order, until the order 4 places back is on the same bar: the 5th
        /// order of a bar gets nothing, the 5th of the run does when the one 4 back is an earlier bar.
        /// </summary>
        [Fact]
        public void MethodFundsUpToFourOrdersPerBar()
        {
            var oMethod = new CSimulationMaxPositionsPerBar();
            DateTime dToday = new DateTime(2020, 3, 2);
            var aoOrders = new CEquityOrder[5];
            for (int i = 0; i < 5; i++) aoOrders[i] = new CEquityOrder { dDate = dToday };
            var oRun = new CEquityRunDetails { nEquityIndex = 4, dCurrentDate = dToday, dCurrentEquity = 50000 };

            Assert.Equal(0, oMethod.CalculateInvestment(null, null, oRun, aoOrders, 0, aoOrders));
            aoOrders[0].dDate = dToday.AddDays(-1);
            Assert.Equal(5000, oMethod.CalculateInvestment(null, null, oRun, aoOrders, 0, aoOrders));
            oRun.nEquityIndex = 3;
            Assert.Equal(5000, oMethod.CalculateInvestment(null, null, oRun, aoOrders, 0, aoOrders));
            Assert.Equal(enuPositionUnit.enuDollars, oMethod.PositionUnit);
        }
    }
}
