// Sexagesimal text to radians, as the server reads a mount target's RA and Dec
// (utilDisplayNum.ConvertHMS2Rad, ConvertDMS2Rad).
using System;
using Xunit;

namespace CALNONO.Tests
{
    public class UtilDisplayNumTests
    {
        [Fact]
        public void MarksWithNothingOrASpaceAfterThemParse()
        {
            Assert.Equal(-12.0 * Math.PI / 180, utilDisplayNum.ConvertDMS2Rad("-12°"), 12);
            Assert.Equal((12 + 30 / 60.0 + 15 / 3600.0) * Math.PI / 180, utilDisplayNum.ConvertDMS2Rad("+12° 30' 15\""), 12);
            Assert.Equal(5 * Math.PI / 12, utilDisplayNum.ConvertHMS2Rad("5h"), 12);
            Assert.Equal((5 + 30 / 60.0 + 15 / 3600.0) * Math.PI / 12, utilDisplayNum.ConvertHMS2Rad("5h 30m 15s"), 12);
        }
    }
}
