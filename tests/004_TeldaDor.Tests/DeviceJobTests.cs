using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;
using DeviceStandIn;
using TeldaDor;
using Xunit;

namespace TeldaDor.Tests
{
    /// <summary>The device jobs of the font program against the stand-in printer's OpenAPI endpoint on 127.0.0.1.</summary>
    public class DeviceJobTests : System.IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so every test gets its own endpoint and port.
        /// </summary>
        private readonly OpenApiEndpoint device = new OpenApiEndpoint();

        public DeviceJobTests()
        {
            device.Start(0);
            // These are static and shared by all tests, so each test starts from an empty FdInfo
            // in AddDelete mode; the collective tests switch the mode themselves.
            MainForm.fdInfo = new FdInfo();
            MainForm.startupMode = MainForm.StartupMode.AddDelete;
        }

        public void Dispose()
        {
            // Closes the session that DevConnect, DevLogin or a job left open on the shared SDK
            // object before the endpoint it points at is stopped.
            MainForm.fdInfo.cls_lSDKv2.Disconnect();
            device.Stop();
        }

        /// <summary>The current device (Attribute bit 2) on the stand-in, with its credentials.</summary>
        private FdDevInfo CurrentDevice(int port, string password = "password")
        {
            var dev = new FdDevInfo { IpAddress = "127.0.0.1", RegDevName = "stand-in", OpenApiPortNum = port,
                OpenApiLoginName = "user", OpenApiPassword = password, SaveOpenApiPwd = true, AdminPassword = "admin", SaveAdminPwd = true,
                Attribute = (uint)FdDevInfo.eAttribute.laManualAdd };
            // Appended, not replacing: calling this twice, as the collective test does, registers
            // two devices in list order.
            MainForm.fdInfo.DevInfoList.Add(dev);
            return dev;
        }

        private static DialogResult RunJob(FdSDKIF.eOpenAPISDKIFKind kind, OpenAPISDKIFForm.ErrorJobToDeviceDelegete onError = null)
        {
            using (var form = new OpenAPISDKIFForm(MainForm.fdInfo, kind))
            {
                // Attached before ShowDialog, since the job runs and reports its errors while the
                // modal dialog is open.
                if (onError != null)
                    form.ErrorJobEvent += onError;
                return form.ShowDialog();
            }
        }

        private static FdDevFontInfo Pending(string name, string content, FdPdlType pdl, FdFileType type, int id)
        {
            string path = Path.Combine(Path.GetTempPath(), "telda_" + name);
            // Code page 28591 (ISO-8859-1) turns each character, escape included, into one byte of
            // the same value.
            File.WriteAllBytes(path, Encoding.GetEncoding(28591).GetBytes(content));
            // Entries come from disk (Source Hdd) and are marked Adding, the state the add jobs
            // pick up.
            return new FdDevFontInfo { PdlType = pdl, FileType = type, Source = FdSource.Hdd, Name = path, Id = id, ExecFlags = FdExecFlags.Adding };
        }

        [Fact]
        public void ConnectLoginAndGetFontsReadTheDeviceAndItsList()
        {
            var dev = CurrentDevice(device.Port);
            bool all = false;
            Assert.True(MainForm.DevConnect(MainForm.fdInfo.cls_lSDKv2, dev, false, ref all));
            Assert.True(MainForm.DevLogin(MainForm.fdInfo.cls_lSDKv2, dev, false, ref all));

            Assert.Equal(DialogResult.OK, RunJob(FdSDKIF.eOpenAPISDKIFKind.GetFonts));
            // The job writes what it reads into the device entry and fills DevFontInfoList with
            // the device's fonts in the device's order.
            Assert.Equal(device.ModelName, dev.ModelName);
            Assert.True(dev.IsInstalledHdd());
            Assert.Equal(device.Fonts.Select(f => f.Name), MainForm.fdInfo.DevFontInfoList.Cast<FdDevFontInfo>().Select(f => f.Name));
        }

        [Fact]
        public void WrongOpenApiPasswordIsRefusedAndAskedAgainDuringTheConnectionTest()
        {
            MainForm.fdInfo.DevInfoList.Clear();
            var dev = new FdDevInfo { IpAddress = "127.0.0.1", RegDevName = "new", OpenApiPortNum = device.Port, OpenApiLoginName = "user", OpenApiPassword = "wrong" };
            bool all = false, connected = false;
            int asked = 0;
            Ui.WithModals(() => connected = MainForm.DevConnect(MainForm.fdInfo.cls_lSDKv2, dev, true, ref all), f =>
            {
                if (!(f is OpenAPIPasswordForm)) return;
                asked++;
                Ui.Find<TextBox>(f, "PasswordTextBox").Text = "password";
                Ui.Click(f, "OpenAPIPasswordOKButton");
            });
            // One prompt suffices: the first attempt is refused, the retry with the typed password
            // connects, and that password is written back into dev.
            Assert.Equal(1, asked);
            Assert.True(connected);
            Assert.Equal("password", dev.OpenApiPassword);
        }

        [Fact]
        public void AddJobSendsThePendingFilesAndDeleteJobRemovesThem()
        {
            CurrentDevice(device.Port);
            // The entry holds Id -12, the form the dialog gives an automatic ID taken from the
            // file; the PostScript form goes with Id 0.
            var font = Pending("add.sfp", "\x1B*c12D\x1B)s64W@@@@", FdPdlType.PCL5, FdFileType.Font, -12);
            var form = Pending("add.ps", "%!PS-Adobe-3.0\n", FdPdlType.PS, FdFileType.Macro, 0);
            MainForm.fdInfo.DevFontInfoList.Add(font);
            MainForm.fdInfo.DevFontInfoList.Add(form);

            // Kind 1 in AddDelete mode sends the entries marked Adding.
            Assert.Equal(DialogResult.OK, RunJob((FdSDKIF.eOpenAPISDKIFKind)1));
            Assert.Equal(FdExecFlags.Added, font.ExecFlags);
            var sent = device.Fonts.Single(f => f.Source == "Hdd" && f.Pdl == "PCL5");
            // The device gets the file name without the temp directory and the Id without its sign
            // (12), with the file's bytes unchanged.
            Assert.Equal(new object[] { "Font", 12, "telda_add.sfp" }, new object[] { sent.Type, sent.Id, sent.Name });
            Assert.Equal(File.ReadAllBytes(font.Name), sent.Data);
            Assert.Contains(device.Fonts, f => f.Pdl == "PS" && f.Type == "Macro" && f.Name == "telda_add.ps");

            // Deletion works from an entry naming the file as the device lists it, marked
            // Deleting; clearing the list first keeps the added entries out of this run.
            var onDevice = new FdDevFontInfo { PdlType = FdPdlType.PCL5, FileType = FdFileType.Font, Source = FdSource.Hdd, Name = sent.Name, Id = 12, ExecFlags = FdExecFlags.Deleting };
            MainForm.fdInfo.DevFontInfoList.Clear();
            MainForm.fdInfo.DevFontInfoList.Add(onDevice);
            Assert.Equal(DialogResult.OK, RunJob((FdSDKIF.eOpenAPISDKIFKind)2));
            Assert.Equal(FdExecFlags.Deleted, onDevice.ExecFlags);
            Assert.DoesNotContain(device.Fonts, f => f.Pdl == "PCL5" && f.Source == "Hdd");
        }

        [Fact]
        public void CollectiveJobsAfterARetrieveReachEachDeviceOverItsOwnSession()
        {
            using (var other = new OpenApiEndpoint())
            {
                other.Start(0);
                var a = CurrentDevice(device.Port);
                var b = CurrentDevice(other.Port);
                // "Retrieve from device" on B leaves the SDK connected and logged in to B
                bool all = false;
                Assert.True(MainForm.DevConnect(MainForm.fdInfo.cls_lSDKv2, b, false, ref all));
                Assert.True(MainForm.DevLogin(MainForm.fdInfo.cls_lSDKv2, b, false, ref all));
                var errors = new System.Collections.Generic.List<FdErrorDetailsJobToDevice>();
                // as MainForm's collective runs: each ticked device in turn is the current one (bit 2)
                System.Action<FdSDKIF.eOpenAPISDKIFKind> onEachDevice = kind =>
                {
                    foreach (var current in new[] { a, b })
                    {
                        // Clearing bit 2 on both before setting it on one keeps exactly one device
                        // current for each run.
                        a.Attribute &= ~2u; b.Attribute &= ~2u; current.Attribute |= 2u;
                        Assert.Equal(DialogResult.OK, RunJob(kind, (s, e) => errors.Add(e.Detail)));
                    }
                };
                MainForm.startupMode = MainForm.StartupMode.AddCollectively;
                // The collective add takes its entries from DevFontInfoList2 and the collective
                // delete from DevFontInfoList3.
                MainForm.fdInfo.DevFontInfoList2.Add(Pending("both.sfp", "\x1B*c30D\x1B)s64W@@", FdPdlType.PCL5, FdFileType.Font, 30));
                onEachDevice(FdSDKIF.eOpenAPISDKIFKind.AddFonts);
                Assert.Contains(device.Fonts, f => f.Id == 30 && f.Source == "Hdd");
                Assert.Contains(other.Fonts, f => f.Id == 30 && f.Source == "Hdd");

                MainForm.startupMode = MainForm.StartupMode.DeleteCollectively;
                MainForm.fdInfo.DevFontInfoList3.Add(new FdDevFontInfo { PdlType = FdPdlType.PCL5, FileType = FdFileType.Font, Source = FdSource.Hdd,
                    Name = "telda_both.sfp", Id = 30, ExecFlags = FdExecFlags.Deleting });
                onEachDevice(FdSDKIF.eOpenAPISDKIFKind.DeleteFonts);
                Assert.Empty(errors);
                Assert.DoesNotContain(device.Fonts, f => f.Source == "Hdd");
                Assert.DoesNotContain(other.Fonts, f => f.Source == "Hdd");
            }
        }

        [Fact]
        public void CollectiveAddReportsAnUnreachableDeviceThroughTheErrorEvent()
        {
            // Binding to port 0 and stopping again yields a loopback port with nothing listening
            // on it.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int closedPort = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            MainForm.startupMode = MainForm.StartupMode.AddCollectively;
            CurrentDevice(closedPort);
            var entry = Pending("collect.sfp", "\x1B*c20D\x1B)s64W@@", FdPdlType.PCL5, FdFileType.Font, 20);
            MainForm.fdInfo.DevFontInfoList2.Add(entry);

            var errors = new System.Collections.Generic.List<FdErrorDetailsJobToDevice>();
            // The dialog still ends with OK; the failure comes as a single ErrorJobEvent naming
            // the device's address, its registered name and the file's full path.
            Assert.Equal(DialogResult.OK, RunJob(FdSDKIF.eOpenAPISDKIFKind.AddFonts, (s, e) => errors.Add(e.Detail)));
            var error = Assert.Single(errors);
            Assert.Equal(new[] { "127.0.0.1", "stand-in", entry.Name }, new[] { error.DeviceAddress, error.DeviceRegistName, error.FontFileName });
            Assert.Equal(FdExecFlags.Adding, entry.ExecFlags);
        }
    }
}
