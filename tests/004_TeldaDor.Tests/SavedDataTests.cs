/*
 * Round-trips the saved device list and search ranges through the per-user registry. An FdInfo is
 * filled in memory and saved in MainForm's order: ClearRegDevInfoDEL, DevInfoListToBinData, then
 * SetFdDataToBinRegistryKey. A fresh FdInfo then reads them back with GetFdDataToBinFile,
 * BinDataToDevInfoList and BinDataToDevSrchInfo, in that order. The second test deletes the key
 * first and checks that the read gives empty lists and defaults off. RegistryBackup restores the
 * key afterwards.
 */
using System.Collections;
using TeldaDor;
using Xunit;

namespace TeldaDor.Tests
{
    public class SavedDataTests
    {
        /// <summary>What the device list and search range saves write is what the start reads
        /// (MainForm.Main: GetFdDataToBinFile, BinDataToDevInfoList, BinDataToDevSrchInfo).</summary>
        [Fact]
        public void SavedDevicesAndRangesAreReadAtTheNextStart()
        {
            using (new RegistryBackup())
            {
                var fdInfo = new FdInfo();
                var dev = new FdDevInfo { RegDevName = "stand-in", IpAddress = "127.0.0.1", ModelName = "Model A", OpenApiLoginName = "user",
                    OpenApiPassword = "secret", SaveOpenApiPwd = true, OpenApiPortNum = 8080, AdminPassword = "12345678", SaveAdminPwd = false,
                    Attribute = (uint)(FdDevInfo.eAttribute.laNew | FdDevInfo.eAttribute.laManualAdd) };
                // The 300-character model name alone is longer than one 255-byte value, which
                // forces the data into BinData2.
                var dns = new FdDevInfo { RegDevName = "by name", DnsName = "localhost", ModelName = new string('m', 300), Attribute = (uint)FdDevInfo.eAttribute.laExist };
                // Neither the deleted entry nor the search-only one is saved: four entries go in
                // and two come back.
                var deleted = new FdDevInfo { RegDevName = "gone", IpAddress = "127.0.0.2", Attribute = (uint)FdDevInfo.eAttribute.laDelete };
                var searched = new FdDevInfo { RegDevName = "search only", IpAddress = "127.0.0.3", Attribute = 4u };   // picked from a search, not registered
                fdInfo.DevInfoList.AddRange(new[] { dev, dns, deleted, searched });
                fdInfo.DevSrchInfoList.Add(new FdDevSrchInfo { IPAddress = "127.0.0.1", SubnetMask = "255.0.0.0", Snmpv1ComName = "private", SnmpPortNum = 16100 });

                // MainForm's save of the device list (the default passwords: FormTests.DefaultDevicePasswordsAreStored)
                fdInfo.ClearRegDevInfoDEL();
                fdInfo.DevInfoListToBinData();
                fdInfo.BinData.SetFdDataToBinRegistryKey();

                using (var key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(FdRegIO.RegistryKeyName))
                    Assert.NotNull(key.GetValue("BinData2"));   // more than one 255-byte value

                var next = new FdInfo();
                next.BinData.GetFdDataToBinFile();
                next.BinDataToDevInfoList();
                next.BinDataToDevSrchInfo();

                Assert.Equal(2, next.DevInfoList.Count);
                var d0 = (FdDevInfo)next.DevInfoList[0];
                // DnsName stays null for a device added by address, and AdminPassword reads back
                // empty because SaveAdminPwd is false.
                Assert.Equal(new object[] { "stand-in", "127.0.0.1", null, "Model A", "user", "secret", 8080, "" },
                    new object[] { d0.RegDevName, d0.IpAddress, d0.DnsName, d0.ModelName, d0.OpenApiLoginName, d0.OpenApiPassword, d0.OpenApiPortNum, d0.AdminPassword });
                Assert.Equal(2, next.CountRegDevInfo());
                Assert.Equal("localhost", ((FdDevInfo)next.DevInfoList[1]).DnsName);
                // An upper-case name finds the entry saved as "localhost" and returns the same
                // object.
                Assert.Same(next.DevInfoList[1], next.GetDevInfoWithDnsName("LOCALHOST", true));

                var s = (FdDevSrchInfo)Assert.Single(next.DevSrchInfoList);
                Assert.Equal(new object[] { "127.0.0.1", "255.0.0.0", "private", 16100 }, new object[] { s.IPAddress, s.SubnetMask, s.Snmpv1ComName, s.SnmpPortNum });
            }
        }

        [Fact]
        public void NothingSavedReadsAsEmpty()
        {
            using (new RegistryBackup())
            {
                // false means no exception when there is no key to delete.
                Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(FdRegIO.RegistryKeyName, false);
                var fdInfo = new FdInfo();
                fdInfo.BinData.GetFdDataToBinFile();
                fdInfo.BinDataToDevInfoList();
                fdInfo.BinDataToDevSrchInfo();
                Assert.Empty(fdInfo.DevInfoList);
                Assert.Empty(fdInfo.DevSrchInfoList);
                Assert.False(fdInfo.DefaultInfo.DefaultOnOff);
            }
        }
    }
}
