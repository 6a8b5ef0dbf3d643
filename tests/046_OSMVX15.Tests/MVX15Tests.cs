using System;
using System.IO;
using Xunit;

namespace OSMVX15.Tests
{
    /// <summary>
    /// The MVX-15 library as the host lists it (stubs/Host): the library class alone, no plug-in classes.
    /// </summary>
    public class MVX15Tests
    {
        [Fact]
        public void LibraryListsAloneWithItsIdAndName()
        {
            var oOut = new StringWriter();
            TextWriter oOld = Console.Out;
            Console.SetOut(oOut);
            try { Assert.Equal(0, global::Host.Program.Main(new[] { "list", typeof(CSystemsLib).Assembly.Location })); }
            finally { Console.SetOut(oOld); }
            Assert.Equal("library        OSMVX15.CSystemsLib\n               ID 260, \"MVX-15\"\n", oOut.ToString().Replace("\r\n", "\n"));
        }
    }
}
