using System;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OSTrendBreak.Tests
{
    /// <summary>
    /// The Trend Break library run as the host runs it (stubs/Host), on eight bars made here: a rise,
    /// an inside bar (rec 4) and a fall.
    /// </summary>
    public class TrendBreakTests
    {
        private static string Bars()
        {
            string sPath = Path.Combine(Path.GetTempPath(), "OSTrendBreakTests.csv");
            File.WriteAllLines(sPath, new[] { "Date,Open,High,Low,Close,Volume",
                "2021-03-01,10,11,9,10,1000", "2021-03-02,10,12,10,11,1000", "2021-03-03,11,13,11,12.5,1000",
                "2021-03-04,12.5,14,12,13.5,1000", "2021-03-05,13,13.5,12.5,13,1000", "2021-03-08,12,12.5,10,10.5,1000",
                "2021-03-09,10.5,11,9,9.5,1000", "2021-03-10,9.5,10,8,8.5,1000" });
            return sPath;
        }

        private static string Run(int nExpected, string sClass, params string[] asParams)
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out, oOldErr = Console.Error;
            Console.SetOut(oOut);
            Console.SetError(oOut);
            try
            {
                string[] asArgs = new[] { "run", typeof(CSystemsLib).Assembly.Location, sClass, Bars() }.Concat(asParams).ToArray();
                Assert.Equal(nExpected, global::Host.Program.Main(asArgs));
            }
            finally { Console.SetOut(oOld); Console.SetError(oOldErr); }
            return oOut.ToString().Replace("\r\n", "\n");
        }

        [Fact]
        public void LineStepsToTheLowSideAboveAndTheHighSideBelow()
        {
            // Seed = open of rec 1; rises take the lowest open, the inside bar keeps 12.5, the
            // close under the line on rec 5 switches to the highest open of the lower-low bars.
            string sOut = Run(0, "CTBIndicator", "Periods=2");
            Assert.Contains("2021-03-02  10\n  2021-03-03  11\n  2021-03-04  12.5\n  2021-03-05  12.5\n" +
                            "  2021-03-08  12.5\n  2021-03-09  12\n  2021-03-10  10.5\n", sOut);
            // The plotted line starts at the seed, with no zero before it.
            Assert.Contains("PlotPriceIndicator recs 1..7\n    2021-03-02  10\n", sOut);
        }

        [Fact]
        public void IndicatorRefusesPeriodsBelowOneWithAReason()
        {
            Assert.Contains("parameters not valid: Periods cannot be less than one.", Run(2, "CTBIndicator", "Periods=0"));
        }

        [Fact]
        public void SystemReversesWhenTheCloseCrossesTheLine()
        {
            string sOut = Run(0, "CTBRSystem", "Look back Period=2");
            Assert.Contains("CreateSignals: 2 signals\n  2021-03-03  rec    2  enuSignalsLong\n  2021-03-08  rec    5  enuSignalsShort\n", sOut);
            Assert.Contains("PlotPriceIndicator recs 2..7", sOut);
        }

        [Fact]
        public void InsideBarsAreEvenedOutWithoutChangingTheHostsBars()
        {
            var oDP = global::Host.CBarsDP.FromCsv(Bars());
            float[] afLong = null, afShort = null;
            bool bSeparate = true;
            var oIndicator = new CTBIndicator();
            oIndicator.set_ParameterValue(0, 2F);
            Assert.True(oIndicator.GetEntryFilterData(oDP, new OSIndi.CIndicatorLib(), ref afLong, ref afShort, ref bSeparate));
            Assert.Equal(13.5F, oDP.get_High(4));
            Assert.Equal(12.5F, oDP.get_Low(4));
            Assert.Equal(13F, oDP.get_Open(4));
        }
    }
}
