using System;
using System.IO;
using Xunit;

namespace OSRTFuturesStrategy.Tests
{
    /// <summary>
    /// The library as the host lists it (stubs/Host): the library class alone, with its ID and name, no plug-in classes.
    /// </summary>
    public class RTFuturesStrategyTests
    {
        [Fact]
        public void LibraryListsAloneWithItsIdAndName()
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out;
            Console.SetOut(oOut);
            try { Assert.Equal(0, global::Host.Program.Main(new[] { "list", typeof(CSystemsLib).Assembly.Location })); }
            finally { Console.SetOut(oOld); }
            Assert.Equal("library        OSRTFuturesStrategy.CSystemsLib\n               ID 223, \"RT Futures Strategy Suite\"\n", oOut.ToString().Replace("\r\n", "\n"));
        }
    }
}
