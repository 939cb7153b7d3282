/*
 * Loads the plug-in the way the host does and drives it through the host's calls. plugin.xml is
 * read from the build's plugins folder, the class its class attribute names is created by
 * reflection, and Init gets a Bean with language, plug-in id and folder. Each test then calls
 * ConfirmSelectedDevice and GetAction, followed by Init and Execute on the returned action, while
 * Ui.WithModals answers the dialogs that open. The screen tests talk to a local OpenAPI endpoint
 * and check its font list afterwards. RegistryBackup puts back the per-user values the standalone
 * program shares with the plug-in; the import test writes and then removes a machine-wide key
 * itself.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using Microsoft.Win32;
using TeldaDor.PluginGui;
using Xunit;

namespace TeldaDor.Tests
{
    /// <summary>The plug-in as the device manager joins it: the manifest the build puts in its plugins folder, the
    /// class it names made and initialised as CPluginFactory does, then the host's calls.</summary>
    public class PluginTests
    {
        /// <summary>
        /// Five levels up from the test output folder is the repository root. PluginFolder only
        /// exists once the device manager's Debug net48 build has run; without it, Manifest fails
        /// to load and every test stops at its first call.
        /// </summary>
        private static readonly string Root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."));
        private static readonly string PluginFolder = Path.Combine(Root, "001_DRADEVIObtpsdaCoreDeviceManager/src/bin/Debug/net48/plugins/TeldaDor/");
        /// <summary>
        /// The manifest is loaded again on each access, so every read sees the file the last build
        /// wrote; nothing is cached.
        /// </summary>
        private static XElement Manifest { get { return XElement.Load(PluginFolder + "plugin.xml"); } }

        private static IPlugin CreatePlugin()
        {
            // The type is looked up in the assembly that holds FdInfo, so the manifest's class
            // must live there. GetType's true throws when the name is absent, and the second true
            // lets Activator use a non-public parameterless constructor.
            var plugin = (IPlugin)Activator.CreateInstance(typeof(FdInfo).Assembly.GetType((string)Manifest.Attribute("class"), true), true);
            var context = new Bean();
            context.SetValue("Language", "en-US");
            context.SetValue("pluginid", (string)Manifest.Attribute("id"));
            context.SetValue("PluginFolder", PluginFolder);
            // Init has to succeed before any other call; a false here fails every test at setup.
            Assert.True(plugin.Init(context));
            return plugin;
        }

        /// <summary>
        /// Builds a device Bean with the keys the plug-in reads, including a nested OpenAPI Bean
        /// whose port points at the endpoint and an empty SNMP Bean. Both saved-password flags are
        /// true, so the device's own logins are used unless a test clears a flag.
        /// </summary>
        private static Bean Device(string key, string address, int openApiPort)
        {
            var openApi = new Bean();
            openApi.SetValue("OpenApiPort", openApiPort);
            openApi.SetValue("OpenApiLoginName", "user");
            openApi.SetValue("OpenApiPassword", "password");
            openApi.SetValue("IsOpenApiPasswordSaved", true);
            openApi.SetValue("OpenApiVersionList", "3.0");
            var device = new Bean();
            device.SetValue("Key", key);
            device.SetValue("RegistrationName", "stand-in " + key);
            device.SetValue("HostAddress", address);
            device.SetValue("MacAddress", "00:11:22:33:44:55");
            device.SetValue("AdministratorPassword", "admin");
            device.SetValue("IsAdminPasswordSaved", true);
            device.SetValue("OpenAPI", openApi);
            device.SetValue("SNMP", new Bean());
            return device;
        }

        /// <summary>A PCL soft font file that sets ID 123.</summary>
        private static string FontFile(string name)
        {
            string file = Path.Combine(Path.GetTempPath(), name);
            // Code page 28591 maps each character below 256 to one byte of the same value, so the
            // escape characters and the 64 NUL bytes reach the file unchanged.
            File.WriteAllBytes(file, System.Text.Encoding.GetEncoding(28591).GetBytes("\x1B*c123D\x1B)s64W" + new string('\0', 64)));
            return file;
        }

        /// <summary>CPluginFactory.GetActionOperator: ConfirmSelectedDevice, then GetAction.</summary>
        private static List<IAction> Launch(IPlugin plugin, string actionId, List<Bean> devices, params string[] selected)
        {
            var keys = new StringCollection();
            keys.AddRange(selected);
            // Asserting the confirmation fails the test here when the plug-in refuses the
            // selection, rather than later on an action list the host would not have asked for.
            Assert.True(plugin.ConfirmSelectedDevice("FMU.FontManagement", actionId, devices, keys));
            return plugin.GetAction("FMU.FontManagement", actionId, devices, keys);
        }

        [Fact]
        public void TheBuiltManifestNamesTheActionsAndTheImportHookThePluginAnswers()
        {
            Assert.True(File.Exists(PluginFolder + (string)Manifest.Attribute("assembly")));
            var plugin = CreatePlugin();
            var devices = new List<Bean> { Device("k1", "127.0.0.1", 80) };
            // Single throws unless the manifest has exactly one launcher extension.
            var launcher = Manifest.Elements("extension").Single(e => (string)e.Attribute("point") == "launcher");
            // The comparison is ordered, so the manifest must list the three actions in this
            // order.
            Assert.Equal(new[] { "FontAddDelete", "FontBulkAdd", "FontBulkDelete" }, launcher.Elements("action").Select(a => (string)a.Attribute("id")));
            // An id the manifest does not declare still passes ConfirmSelectedDevice but yields an
            // empty action list rather than an exception.
            Assert.Empty(Launch(plugin, "FontOther", devices, "k1"));
            // only the import hook is declared: the delete and is-target hooks throw
            var hookExt = Manifest.Elements("extension").Single(e => e.Element("hook") != null);
            Assert.Equal("devicelistimporthook", (string)hookExt.Attribute("point"));
            // Both ids come from the manifest, so a renamed hook in plugin.xml must match what
            // GetDeviceImportHook accepts.
            Assert.NotNull(plugin.GetDeviceImportHook((string)hookExt.Attribute("id"), (string)hookExt.Element("hook").Attribute("id")));
        }

        [Fact]
        public void AddDeleteScreenListsTheDevicesFontsAndBlocksBulkJobsUntilClosed()
        {
            using (var endpoint = new DeviceStandIn.OpenApiEndpoint())
            using (new RegistryBackup())
            {
                // Start is given 0, and the port actually used is read back from endpoint.Port
                // when the device Beans are built.
                endpoint.Start(0);
                var plugin = CreatePlugin();
                var devices = new List<Bean> { Device("k1", "127.0.0.1", endpoint.Port), Device("k2", "127.0.0.1", endpoint.Port) };
                // k1's OpenAPI login is not saved: the default one the standalone program saved is used
                devices[0].GetValueAsBean("OpenAPI").SetValue("IsOpenApiPasswordSaved", false);
                // Saves a default OpenAPI login the way the standalone program does.
                // DefaultInfoToBinData must run before SetFdDataToBinRegistryKey, because only
                // BinData is written.
                var standalone = new FdInfo();
                standalone.DefaultInfo = new FdDefaultInfo { DefaultOnOff = true, OpenApiLoginName = "user", OpenApiPassword = "password", SaveOpenApiPwd = true };
                standalone.DefaultInfoToBinData();
                standalone.BinData.SetFdDataToBinRegistryKey();
                // Two devices are passed but only k1 is selected, so exactly one action, the
                // add/delete screen, comes back.
                var screen = (AddDeleteMainForm)Assert.Single(Launch(plugin, "FontAddDelete", devices, "k1"));
                var ends = new List<bool>();
                // Each exit event's IsEnd is recorded; closing the screen later must produce
                // exactly one true.
                screen.OnExitAction += (s, e) => ends.Add(e.IsEnd);
                Assert.True(screen.Init(new Bean(), new Bean()));
                // the connection notice (no SSL) is confirmed with OK; the wait window closes itself
                var msgs = Ui.WithModals(() => Assert.True(screen.Execute(null)), Confirm);
                Assert.Empty(msgs);
                Assert.Contains("stand-in k1", screen.Text);
                var list = Ui.Find<ListView>(screen, "FontFormListView");
                // Column 3 holds the font name; the screen lists the three fonts the endpoint
                // reports, in the order shown.
                Assert.Equal(new[] { "Courier", "Line Printer", "Helvetica" }, list.Items.Cast<ListViewItem>().Select(i => i.SubItems[3].Text));

                // add a font with the standalone program's add dialog, read the list again, delete it with the delete dialog
                string file = FontFile("telda_screen.sfp");
                var access = new List<string>();
                // Subscribed after Execute, so only the add, the refresh and the delete below are
                // counted.
                screen.OnDeviceAccess += (s, e) => access.Add(e.IsEnd ? "end" : "start");
                msgs = Ui.WithModals(() => Ui.Click(screen, "AddFontFormButton"), f =>
                {
                    if (f is AddFontForm)
                        f.BeginInvoke((MethodInvoker)(() => { Ui.Click(f, "AddFontFormListButton"); Ui.Click(f, "AddFontFormButton"); }));
                    else if (f is FontSettingForm)
                    {
                        Ui.Find<ComboBox>(f, "FontKindComboBox").SelectedIndex = 0;
                        Ui.Find<TextBox>(f, "FontFileTextBox").Text = file;
                        Ui.Click(f, "FontSettingOKButton");
                    }
                    else Confirm(f);
                });
                Assert.Empty(msgs);
                Assert.Contains(endpoint.Fonts, f => f.Name == "telda_screen.sfp");
                // After the add, a refresh reads the device again: three fonts plus the new one
                // gives four rows.
                Ui.WithModals(() => Ui.Click(screen, "RefreshFontFormListButton"), Confirm);
                Assert.Equal(4, list.Items.Count);
                msgs = Ui.WithModals(() => Ui.Click(screen, "DeleteFontFormButton"), f =>
                {
                    if (f is DeleteFontForm)
                        f.BeginInvoke((MethodInvoker)(() =>
                        {
                            // The row is found by any subitem matching the file name, so the test
                            // does not depend on which column the delete dialog uses.
                            Ui.Find<ListView>(f, "DeleteFontListView").Items.Cast<ListViewItem>().Single(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Any(x => x.Text == "telda_screen.sfp")).Checked = true;
                            Ui.Click(f, "DeleteFontButton");
                        }));
                    else Confirm(f);
                });
                Assert.Empty(msgs);
                Assert.DoesNotContain(endpoint.Fonts, f => f.Name == "telda_screen.sfp");
                // Three device operations (add, refresh, delete) give three start/end pairs, in
                // order.
                Assert.Equal(new[] { "start", "end", "start", "end", "start", "end" }, access);

                var bulk = (BulkAddAction)Assert.Single(Launch(plugin, "FontBulkAdd", devices, "k1"));
                // While the add/delete screen is open, bulk add is blocked. CanOperate is false
                // and Execute returns false after showing the message with resource text
                // TeldaDor_String_OAPIErrorMsg18.
                Assert.False(bulk.CanOperate);
                msgs = Ui.WithModals(() => Assert.False(bulk.Execute(null)));
                Assert.Contains(msgs, m => m.Contains(FdResource.GetString("TeldaDor_String_OAPIErrorMsg18")));

                // Closing the screen raises OnExitAction once with IsEnd true and lifts the block,
                // so bulk delete on k2 can operate again.
                screen.Close();
                Assert.Equal(new[] { true }, ends);
                Assert.True(((BulkDeleteAction)Assert.Single(Launch(plugin, "FontBulkDelete", devices, "k2"))).CanOperate);
            }
        }

        /// <summary>The device manager's window as the bulk actions reach it (MDIMainForm's public lock calls).</summary>
        public class HostWindow : Form
        {
            /// <summary>
            /// Records lock and unlock calls in order. GetLockObject sets only JobID, so the key
            /// that appears in each entry is the one the action put into the lock object.
            /// </summary>
            public readonly List<string> Calls = new List<string>();
            public Bean GetLockObject() { var b = new Bean(); b.SetValue("JobID", "job"); return b; }
            public bool LockDevice(Bean lockObject) { Calls.Add("lock " + lockObject.GetValueAsString("Key")); return true; }
            public bool UnlockDevice(Bean lockObject) { Calls.Add("unlock " + lockObject.GetValueAsString("Key")); return true; }
        }

        /// <summary>
        /// Answers the connection notice and the add/delete confirmations with OK. In the device
        /// choice dialog it selects the first row and clicks OK. Any other form is left for the
        /// caller to handle.
        /// </summary>
        private static void Confirm(Form f)
        {
            if (f is SSLGUI.FSSLNone || f is ConfirmAddFontForm || f is ConfirmDeleteFontForm || f is ConfirmAddFontForm2 || f is ConfirmDeleteFontForm2)
                f.DialogResult = DialogResult.OK;
            else if (f is GetDeviceInfoForm)
            {
                Ui.Find<ListView>(f, "DeviceListView").Items[0].Selected = true;
                Ui.Click(f, "GetDeviceInfoOKButton");
            }
        }

        private static T Open<T>(IAction action, HostWindow host, List<string> access) where T : Form
        {
            // Subscribed before Init and Execute so that any access made at launch is also
            // recorded.
            action.OnDeviceAccess += (s, e) => access.Add(e.IsEnd ? "end" : "start");
            Assert.True(action.Init(new Bean(), new Bean()));
            Ui.WithModals(() => Assert.True(action.Execute(host)), Confirm);
            // Execute has returned by now, so the main form it shows stays open without blocking;
            // Single fails if none or more than one of type T is open.
            return Application.OpenForms.OfType<T>().Single();
        }

        [Fact]
        public void BulkAddSendsTheListToTheTickedDevicesAndBulkDeleteRemovesItWithTheHostToldOfLocksAndAccesses()
        {
            string file = FontFile("telda_bulk.sfp");
            using (var endpoint = new DeviceStandIn.OpenApiEndpoint())
            using (var host = new HostWindow())
            using (new RegistryBackup())
            {
                endpoint.Start(0);
                var plugin = CreatePlugin();
                var devices = new List<Bean> { Device("k1", "127.0.0.1", endpoint.Port) };
                var access = new List<string>();
                var add = Open<BulkAddMainForm>(Assert.Single(Launch(plugin, "FontBulkAdd", devices, "k1")), host, access);
                // the list: a PCL font with ID 100, entered in the font setting dialog (manual ID, the only choice here)
                Ui.WithModals(() => Ui.Click(add, "AddFontFormListButton"), f =>
                {
                    Ui.Find<ComboBox>(f, "FontKindComboBox").SelectedIndex = 0;
                    Ui.Find<TextBox>(f, "FontFileTextBox").Text = file;
                    Ui.Find<TextBox>(f, "FontIDTextBox").Text = "100";
                    Ui.Click(f, "FontSettingOKButton");
                });
                Assert.Single(Ui.Find<ListView>(add, "AddFontFormListView").Items);
                // Ticks the only registered device as the target of the bulk send.
                Ui.Find<ListView>(add, "AddFontFormRegDeviceListView").Items[0].Checked = true;
                var msgs = Ui.WithModals(() => Ui.Click(add, "AddFontFormCollectButtobutton"), Confirm);
                Assert.Empty(msgs);
                // The endpoint holds ID 100 although the file carries 123, so the ID typed in the
                // dialog is the one sent. PCL5 matches the PCL kind at index 0.
                Assert.Contains(endpoint.Fonts, f => f.Name == "telda_bulk.sfp" && f.Id == 100 && f.Pdl == "PCL5");
                // One ticked device gives one lock before the send and one unlock after it.
                Assert.Equal(new[] { "lock k1", "unlock k1" }, host.Calls);
                Assert.Equal(new[] { "start", "end" }, access);
                add.Close();

                // Cleared so the delete phase is checked on its own calls.
                host.Calls.Clear();
                access.Clear();
                var del = Open<BulkDeleteMainForm>(Assert.Single(Launch(plugin, "FontBulkDelete", devices, "k1")), host, access);
                // the device choice cancelled: no device was accessed, so none is ended
                Ui.WithModals(() => Ui.Click(del, "RetrieveDeviceButton"), f => f.DialogResult = DialogResult.Cancel);
                Assert.Empty(access);
                // The second retrieval goes through Confirm, which picks the first device in the
                // device choice dialog.
                msgs = Ui.WithModals(() => Ui.Click(del, "RetrieveDeviceButton"), Confirm);
                Assert.Empty(msgs);
                var fonts = Ui.Find<ListView>(del, "DeleteFontFormListView");
                fonts.Items.Cast<ListViewItem>().Single(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>().Any(x => x.Text == "telda_bulk.sfp")).Checked = true;
                Ui.Find<ListView>(del, "DeleteFontFormRegDeviceListView").Items[0].Checked = true;
                msgs = Ui.WithModals(() => Ui.Click(del, "DeleteFontFormCollectButtobutton"), Confirm);
                Assert.Empty(msgs);
                Assert.DoesNotContain(endpoint.Fonts, f => f.Name == "telda_bulk.sfp");
                // Both the retrieval and the delete lock and unlock k1, giving two pairs.
                Assert.Equal(new[] { "lock k1", "unlock k1", "lock k1", "unlock k1" }, host.Calls);
                del.Close();
            }
        }

        [Fact]
        public void RegistrationPanelStoresRawPort()
        {
            var panel = CreatePlugin().GetRegistDevicePanel("Font");
            var device = Device("k1", "127.0.0.1", 80);
            panel.SetTargetData(device);
            var box = Ui.Find<TextBox>((Control)panel, "txtRawPort");
            // The device Bean has no RawPort, so the panel shows 9100 as its value.
            Assert.Equal("9100", box.Text);
            box.Text = "9101";
            Assert.True(panel.UpdateTargetData(device, true));
            Assert.Equal("9101", device.GetValueAsString("RawPort"));
            // 65536 is one above the largest TCP port, 65535, so the update is refused and the
            // Bean keeps 9101.
            box.Text = "65536";
            bool ok = true;
            var msgs = Ui.WithModals(() => ok = panel.UpdateTargetData(device, true));
            Assert.False(ok);
            Assert.Equal("9101", device.GetValueAsString("RawPort"));
            // the panel shows its message itself; the host's edit screen shows a non-empty GetErrorMessage again
            Assert.Contains(FdResource.GetString("TeldaDor_String_DRErrorMsg11"), Assert.Single(msgs));
            Assert.Equal("", panel.GetErrorMessage());
            Assert.Same(box, panel.GetErrorControl());
        }

        /// <summary>
        /// The old version kept its devices under this machine-wide key.
        /// </summary>
        private const string OldKey = @"SOFTWARE\SYVOZA JALNEVO\Font Management Utility";

        [Fact]
        public void ImportHookReadsTheOldVersionsDevicesIntoBeans()
        {
            var plugin = CreatePlugin();
            var seed = new Bean();
            seed.SetValue("OpenAPI", new Bean());
            seed.SetValue("SNMP", new Bean());
            // Precondition: the key must not exist yet, otherwise its devices would mix into the
            // counts and the finally block would delete it.
            Assert.Null(Registry.LocalMachine.OpenSubKey(OldKey));
            IDeviceImportHook hook = plugin.GetDeviceImportHook("FMU.ImportOldVersion", "FMU.DeviceImportHook");
            Assert.True(hook.Init(new Bean(), seed));
            // With no old key, the hook returns an empty list.
            Assert.Empty(hook.GetOldVersionDeviceList());
            try
            {
                // the old version's data: FdBinData* records encrypted by FdEncript in 255-byte BinData values
                using (new RegistryBackup())
                {
                    var fdInfo = new FdInfo();
                    for (int i = 1; i <= 3; i++)
                        fdInfo.BinData.RegDevList.Add(new FdBinDataRegDev { RegDevName = "old " + i, IpAddress = "127.0.0." + i, ModelName = "Model " + i,
                            SysName = "sys" + i, MacAddress = "00:00:00:00:00:0" + i, DevPassword = "adm" + i, SaveDevPwd = true,
                            OpenApiUserName = "user" + i, OpenApiPassword = "pw" + i, OpenApiPortNum = 8000 + i, SaveOpenApiPwd = i != 2 });
                    fdInfo.BinData.SetFdDataToBinRegistryKey();
                    using (var saved = Registry.CurrentUser.OpenSubKey(FdRegIO.RegistryKeyName))
                    using (var old = Registry.LocalMachine.CreateSubKey(OldKey))
                        foreach (string n in saved.GetValueNames().Where(n => n.StartsWith("BinData")))
                            old.SetValue(n, saved.GetValue(n), RegistryValueKind.Binary);
                }
                var beans = hook.GetOldVersionDeviceList();
                Assert.Equal(3, beans.Count);
                // The order is kept, so beans[1] is "old 2": port 8000 + 2 = 8002,
                // IsOpenApiPasswordSaved false and an empty GroupName.
                var b = beans[1];
                Assert.Equal(new object[] { "old 2", "127.0.0.2", "Model 2", "sys2", "00:00:00:00:00:02", "adm2", true, "" },
                    new object[] { b.GetValueAsString("RegistrationName"), b.GetValueAsString("HostAddress"), b.GetValueAsString("ModelName"),
                        b.GetValueAsString("sysName"), b.GetValueAsString("MacAddress"), b.GetValueAsString("AdministratorPassword"),
                        b.GetValueAsBoolean("IsAdminPasswordSaved"), b.GetValueAsString("GroupName") });
                var o = b.GetValueAsBean("OpenAPI");
                Assert.Equal(new object[] { "user2", "pw2", 8002, false },
                    new object[] { o.GetValueAsString("OpenApiLoginName"), o.GetValueAsString("OpenApiPassword"), o.GetValueAsInteger("OpenApiPort"), o.GetValueAsBoolean("IsOpenApiPasswordSaved") });
                Assert.Equal("user3", beans[2].GetValueAsBean("OpenAPI").GetValueAsString("OpenApiLoginName"));
                // Keys are the zero-based positions in the list, as strings.
                Assert.Equal(new[] { "0", "1", "2" }, beans.Select(x => x.GetValueAsString("Key")));
                Assert.True(hook.NotifyRegisteredDevice(beans));
            }
            finally
            {
                // Removes the whole parent key, not just OldKey; false means no exception when it
                // is already gone.
                Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\SYVOZA JALNEVO", false);
            }
        }
    }
}
