using TeldaDor;
using Xunit;

namespace TeldaDor.Tests
{
    public class FdEncriptTests
    {
        [Fact]
        public void AesRoundTripGivesBackTheBytesAndHidesThem()
        {
            byte[] plain = System.Text.Encoding.UTF8.GetBytes("device list: 127.0.0.1 admin");
            byte[] enc = FdEncript.EncryptAES(plain);
            Assert.NotEqual(plain, enc);
            Assert.Equal(plain, FdEncript.DecryptAES(enc));
        }

        [Fact]
        public void StringRoundTripWithTheFixedKey()
        {
            string enc = FdEncript.EncryptString("password");
            Assert.NotEqual("password", enc);
            Assert.Equal("password", FdEncript.DecryptString(enc));
        }
    }
}
