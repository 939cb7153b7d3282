/*
 * Tests the command-line parser: switches starting with '-' or '/' fill the device address,
 * registered name, MAC, UI culture and data access number, and a non-numeric number makes Parse
 * fail.
 */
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

            var dns = new FdArgParser();
            Assert.True(dns.Parse(new[] { "-ip", "printer.example" }));
            Assert.False(FdArgParser.IsIpAddress(dns.IpAddressOrDNS));
            // An octet of 256 is out of range, so the string does not count as an IP address.
            Assert.False(FdArgParser.IsIpAddress("127.0.0.256"));
        }

        [Fact]
        public void BadNumberIsRefused()
        {
            Assert.False(new FdArgParser().Parse(new[] { "-ip", "127.0.0.1", "-dan", "12x" }));
        }
    }
}
