using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OSHurstCycleTrader.Tests
{
    /// <summary>
    /// The Shifted Moving Average Envelope run as the host runs an indicator (stubs/Host), on bars
    /// made here: closes 100, 101, ... 159 (rec 0 to 59), each bar spanning 1 either side of its
    /// close, so from rec 13 the 14-bar simple average is close - 6.5 and the 14-bar ATR is 2.
    /// </summary>
    public class ShiftedMATests
    {
        private static string Bars()
        {
            string sPath = Path.Combine(Path.GetTempPath(), "OSHurstCycleTraderTests.bars.csv");
            var oLines = new List<string> { "Date,Open,High,Low,Close,Volume" };
            for (int i = 0; i < 60; i++)
            {
                oLines.Add(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1},{2},{3},{1},1000",
                    new DateTime(2020, 1, 1).AddDays(i), 100 + i, 101 + i, 99 + i));
            }
            File.WriteAllLines(sPath, oLines);
            return sPath;
        }

        private static string Run(params string[] asParams)
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out, oOldErr = Console.Error;
            Console.SetOut(oOut);
            Console.SetError(oOut);
            try
            {
                Assert.Equal(0, global::Host.Program.Main(new[] { "run", typeof(CShiftedMA).Assembly.Location, "CShiftedMA", Bars() }.Concat(asParams).ToArray()));
            }
            finally { Console.SetOut(oOld); Console.SetError(oOldErr); }
            return oOut.ToString().Replace("\r\n", "\n");
        }

        [Fact]
        public void EnvelopeIsTheAverageOffsetByAtrShiftedBackWithAProjectedTail()
        {
            // Rec k holds the average of rec k + 7 (50% of 14) plus/minus 5 ATR: 110.5 + k and 90.5 + k.
            string sOut = Run();
            Assert.Contains("GetEntryFilterData: long, short\n", sOut);
            Assert.Contains("2020-01-06  0  0\n  2020-01-07  116.5  96.5\n", sOut);
            Assert.Contains("2020-02-22  162.5  142.5\n", sOut);
            // The last 7 recs are the parabola through three band points; on a straight band it
            // carries the line on.
            string[] asLast = sOut.Split('\n').First(s => s.StartsWith("  2020-02-29")).Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            Assert.Equal(169.5, double.Parse(asLast[1], CultureInfo.InvariantCulture), 1);
            Assert.Equal(149.5, double.Parse(asLast[2], CultureInfo.InvariantCulture), 1);
            Assert.Contains("PlotPriceIndicator recs 0..59\n", sOut);
        }

        [Fact]
        public void ShowProjectionFitsEachBarFromTheShiftedBandsBeforeIt()
        {
            // From rec 22 (shift + interpolation bars) each bar is the fit evaluated at that bar;
            // once the window is past the warm-up it is the band line itself.
            string sOut = Run("Show Projection=-1");
            Assert.Contains("2020-01-22  0  0\n", sOut);
            Assert.Contains("2020-01-30  139.5  119.5\n", sOut);
            Assert.Contains("2020-02-06  146.5  126.5\n", sOut);
        }

        [Fact]
        public void NoEnvelopeWhenTheShiftRoundsToNoBars()
        {
            // 1% of 1 period is 0 bars.
            string sOut = Run("Periods=1", "Shift (%)=1");
            Assert.Contains("GetEntryFilterData: returned False", sOut);
            Assert.Contains("(nothing plotted)", sOut);
        }
    }
}
