using TeldaDor;
using Xunit;

namespace TeldaDor.Tests
{
    public class ArgParserTests
    {
        [Fact]
        public void SwitchesGiveTheDeviceCultureAndNumber()
        {
            var p = new FdArgParser();
            Assert.True(p.Parse(new[] { "-ip", "127.0.0.1", "/NAME", "Printer 1", "-mac", "00-11-22-33-44-55", "-culture", "fr", "-dan", "4711" }));
            Assert.Equal(new[] { "127.0.0.1", "Printer 1", "00-11-22-33-44-55", "fr", "4711" },
                new[] { p.IpAddressOrDNS, p.RegDevName, p.MacAddress, p.CultureUI, p.DataAccessNumber });
            Assert.True(FdArgParser.IsIpAddress(p.IpAddressOrDNS));
            Assert.Equal("4711", new FdEncriptPassword().GetAdminPassword(System.Convert.ToInt32(p.DataAccessNumber, 10)));

            var dns = new FdArgParser();
            Assert.True(dns.Parse(new[] { "-ip", "printer.example" }));
            Assert.False(FdArgParser.IsIpAddress(dns.IpAddressOrDNS));
            Assert.False(FdArgParser.IsIpAddress("127.0.0.256"));
        }

        [Theory]
        [InlineData("-dan", "12x")]
        [InlineData("-dan", "-5")]
        [InlineData("-colour", "en")]
        public void BadNumberOrSwitchIsRefused(string sw, string value)
        {
            Assert.False(new FdArgParser().Parse(new[] { "-ip", "127.0.0.1", sw, value }));
        }
    }
}
