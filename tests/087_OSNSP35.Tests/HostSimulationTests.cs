using System;
using System.Collections.Generic;
using System.IO;
using Xunit;

namespace OSNSP35.Tests
{
    /// <summary>
    /// The NSP-35 money-management method run as the host runs a simulation method (stubs/Host):
    /// it sizes each order of NAME.orders.csv beside the bars, from an equity of 100,000.
    /// </summary>
    public class HostSimulationTests
    {
        /// <summary>
        /// Bars flat at 100 from 2020-01-01; three orders on Jan 6, four on Jan 7, one on Jan 8. With
        /// 2 positions a bar at 10 % each, an order gets 10,000 unless the order two back is on the
        /// same bar: the third of Jan 6 and the third and fourth of Jan 7 get nothing.
        /// </summary>
        [Fact]
        public void MethodFundsTwoOrdersABar()
        {
            string sFolder = Path.Combine(Path.GetTempPath(), "OSNSP35HostSimulation");
            Directory.CreateDirectory(sFolder);
            var oBars = new List<string> { "Date,Open,High,Low,Close,Volume" };
            for (int i = 0; i < 10; i++)
                oBars.Add(string.Format("{0:yyyy-MM-dd},100,101,99,100,1000", new DateTime(2020, 1, 1).AddDays(i)));
            string sBars = Path.Combine(sFolder, "SIM.csv");
            File.WriteAllLines(sBars, oBars);
            File.WriteAllLines(Path.Combine(sFolder, "SIM.orders.csv"), new[] { "2020-01-06,Long", "2020-01-06,Long", "2020-01-06,Short",
                "2020-01-07,Long", "2020-01-07,Long", "2020-01-07,Long", "2020-01-07,Short", "2020-01-08,Long" });
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out;
            Console.SetOut(oOut);
            try { Assert.Equal(0, global::Host.Program.Main(new[] { "run", typeof(CSimulationMaxPositionsPerBar).Assembly.Location, "CSimulationMaxPositionsPerBar", sBars, "Positions per Bar=2" })); }
            finally { Console.SetOut(oOld); }
            string sOut = oOut.ToString().Replace("\r", "");
            Assert.Contains("CalculateInvestment (8 orders, equity 100000, position unit enuDollars):\n" +
                "  order 1 2020-01-06 long at 100: 10000\n  order 2 2020-01-06 long at 100: 10000\n  order 3 2020-01-06 short at 100: 0\n" +
                "  order 4 2020-01-07 long at 100: 10000\n  order 5 2020-01-07 long at 100: 10000\n  order 6 2020-01-07 long at 100: 0\n" +
                "  order 7 2020-01-07 short at 100: 0\n  order 8 2020-01-08 long at 100: 10000\n", sOut);
        }
    }
}
