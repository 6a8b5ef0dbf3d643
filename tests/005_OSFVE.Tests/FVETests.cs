/*
 * Runs the FVE systems of CSystemsLib through the host's command-line entry point on generated
 * bars, then checks the printed output and the exit codes. WaveBars writes the bar file. Run
 * builds the argument list: the library path, the class name, the bar file and any Name=value
 * parameters. Host captures everything Main prints. Parallel runs are turned off for the whole
 * assembly because Host swaps the process-wide Console writers and every run rewrites the same
 * temp file.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace OSFVE.Tests
{
    /// <summary>
    /// The FVE library run as the host runs it (stubs/Host), on bars made here: two price cycles
    /// (40 and 95 bars) with a 23-bar volume cycle; each bar spans 1 below to 1.5 above its close.
    /// </summary>
    public class FVETests
    {
        /// <summary>
        /// Writes 300 daily bars from 2020-01-01 and returns the file's path. Open and close are
        /// the same value, the high is 0.5 to 1.5 above it and the low is 1 below. For i = 0 the
        /// line is 2020-01-01,100.00,101.00,99.00,100.00,10000.
        /// </summary>
        private static string WaveBars()
        {
            // The name is fixed, so each call overwrites the file of the previous run.
            string sPath = Path.Combine(Path.GetTempPath(), "OSFVETests.wave.csv");
            var oLines = new List<string> { "Date,Open,High,Low,Close,Volume" };
            for (int i = 0; i < 300; i++)
            {
                double fClose = 100 + 10 * Math.Sin(2 * Math.PI * i / 40) + 5 * Math.Sin(2 * Math.PI * i / 95);
                double fVolume = 10000 + 4000 * Math.Sin(2 * Math.PI * i / 23);
                oLines.Add(string.Format(CultureInfo.InvariantCulture, "{0:yyyy-MM-dd},{1:0.00},{2:0.00},{3:0.00},{1:0.00},{4:0}",
                    new DateTime(2020, 1, 1).AddDays(i), fClose, fClose + 1 + 0.5 * Math.Sin(i), fClose - 1, fVolume));
            }
            File.WriteAllLines(sPath, oLines);
            return sPath;
        }

        /// <summary>
        /// Error output goes to the same writer, so refused parameters show up in the returned
        /// text. The writers are restored in finally even when the exit-code assert throws. Line
        /// endings become \n so that expectations ending in \n hold on every platform.
        /// </summary>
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

        private static string Run(int nExpected, string sClass, params string[] asParams) =>
            Host(nExpected, new[] { "run", typeof(CSystemsLib).Assembly.Location, sClass, WaveBars() }.Concat(asParams).ToArray());

        [Fact]
        public void OscillatorIsTheShareOfSignedVolumeOverThePeriod()
        {
            string sOut = Run(0, "CFVEOscillator");
            Assert.Contains("one array for long and short", sOut);
            // Dates map to bar indexes counted from 2020-01-01: 2020-01-23 is bar 22, 2020-01-24
            // is bar 23 and 2020-01-27 is bar 26.
            Assert.Contains("2020-01-23  0\n", sOut);
            Assert.Contains("2020-01-24  20.4252\n", sOut);
            Assert.Contains("2020-01-27  -13.8223\n", sOut);
        }

        [Fact]
        public void OscillatorRefusesAPeriodBelowOne()
        {
            // A refused parameter makes the host exit with 2 and print the reason.
            Assert.Contains("parameters not valid: Periods cannot be less than one.", Run(2, "CFVEOscillator", "Periods=0"));
        }

        [Fact]
        public void CrossoverSignalsWhereTheShortFveCrossesTheLong()
        {
            string sOut = Run(0, "CFVECSystem");
            Assert.Contains("CreateSignals: 13 signals", sOut);
            Assert.Contains("rec   43  enuSignalsLong", sOut);
            Assert.Contains("rec   60  enuSignalsShort", sOut);
            // Record 299 is the last of the 300 generated bars.
            Assert.Contains("PlotFullIndicator recs 36..299", sOut);
        }

        [Fact]
        public void DivergenceSignalsWhereTheFveSlopeTurnsAgainstThePriceSlope()
        {
            string sOut = Run(0, "CFVEDSystem");
            Assert.Contains("CreateSignals: 4 signals", sOut);
            Assert.Contains("rec   86  enuSignalsLong", sOut);
            Assert.Contains("rec  108  enuSignalsShort", sOut);
            // An FVE period longer than the bars leaves no oscillator to regress: no signals, and no failure.
            Assert.Contains("CreateSignals: 0 signals", Run(0, "CFVEDSystem", "FVE period=400", "FVE Reg line period=10"));
        }

        [Fact]
        public void OptimisationStartsAtTheMinimumAndStepsByTheIncrement()
        {
            // The system object is read directly here, without the host. Parameter index 1 has a
            // minimum of 5 and an increment of 10.
            var oSystem = new CFVECSystem();
            Assert.Equal(5F, oSystem.get_ParameterMinValue(1));
            Assert.Equal(10F, oSystem.get_ParameterIncrementValue(1));
        }
    }
}
