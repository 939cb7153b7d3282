/*
 * Drives the program's dialogs and file helpers as a user would and checks what they accept,
 * refuse and store. It covers the font setting dialog's format, ID range and duplicate checks,
 * format detection and ID reading in KMFnt2Data, the export and re-import of a font list, the
 * search range dialogs and the default device passwords. Dialogs are shown without blocking,
 * filled in through their named controls and confirmed. The messages raised while a button is
 * handled are collected and searched for the program's own resource texts. The two tests that
 * store settings run inside a RegistryBackup and read the result back through a new FdInfo.
 */
using System.Collections;
using System.IO;
using System.Text;
using System.Windows.Forms;
using TeldaDor;
using Xunit;

namespace TeldaDor.Tests
{
    public class FormTests
    {
        private static string WriteFile(string name, string content)
        {
            string path = Path.Combine(Path.GetTempPath(), "telda_" + name);
            // Code page 28591 maps each character to one byte of the same value, so escapes and
            // NUL characters land in the file unchanged.
            File.WriteAllBytes(path, Encoding.GetEncoding(28591).GetBytes(content));
            return path;
        }

        private static FdInfo InfoWithCurrentDevice()
        {
            var fdInfo = new FdInfo();
            // A single device with RAM installed, which GetCurConDevInfo hands to the dialog; the
            // accepted font below is expected on Ram.
            fdInfo.DevInfoList.Add(new FdDevInfo { IpAddress = "127.0.0.1", InstalledRam = true, Attribute = (uint)FdDevInfo.eAttribute.laManualAdd });
            return fdInfo;
        }

        /// <summary>Opens the font setting as the add dialog does, fills it and presses OK; returns the dialog and the messages shown.</summary>
        private static FontSettingForm RunFontSetting(FdInfo fdInfo, string file, int idMode, string id, out System.Collections.Generic.List<string> messages)
        {
            var form = new FontSettingForm(null, fdInfo.GetCurConDevInfo(), fdInfo);
            form.Show();
            // Lets the messages queued by showing the form be handled before its controls are
            // changed.
            Application.DoEvents();
            Ui.Find<ComboBox>(form, "FontKindComboBox").SelectedIndex = 0;
            Ui.Find<TextBox>(form, "FontFileTextBox").Text = file;
            // automatic is preselected: choosing it again (after manual) takes the ID from the file
            Ui.Find<ComboBox>(form, "FontIDComboBox").SelectedIndex = 1;
            // Index 0 is automatic and 1 manual, as the calls below use them.
            Ui.Find<ComboBox>(form, "FontIDComboBox").SelectedIndex = idMode;
            if (id != null)
                Ui.Find<TextBox>(form, "FontIDTextBox").Text = id;
            // Messages shown while OK is handled are collected; a refused entry leaves the dialog
            // without DialogResult OK.
            messages = Ui.WithModals(() => Ui.Click(form, "FontSettingOKButton"));
            return form;
        }

        [Fact]
        public void FontSettingTakesAPclFontAndRefusesWrongFormatOrId()
        {
            // The PCL file sets font ID 123, which the automatic case reads back; the PostScript
            // font is refused as the wrong format.
            string pcl = WriteFile("font.sfp", "\x1B*c123D\x1B)s64W" + new string('\0', 64));
            string ps = WriteFile("font.pfa", "%!PS-AdobeFont-1.0: Test 001\n");
            var fdInfo = InfoWithCurrentDevice();
            System.Collections.Generic.List<string> msgs;

            using (var ok = RunFontSetting(fdInfo, pcl, 1, "100", out msgs))
            {
                Assert.Empty(msgs);
                Assert.Equal(DialogResult.OK, ok.DialogResult);
                var f = ok.fdDevFontInfo;
                // A manual ID is stored as typed and positive, with the file's full path and state
                // Adding.
                Assert.Equal(new object[] { FdPdlType.PCL5, FdFileType.Font, FdSource.Ram, pcl, 100, FdExecFlags.Adding },
                    new object[] { f.PdlType, f.FileType, f.Source, f.Name, f.Id, f.ExecFlags });
            }
            using (var wrong = RunFontSetting(fdInfo, ps, 1, "100", out msgs))
            {
                Assert.NotEqual(DialogResult.OK, wrong.DialogResult);
                Assert.Contains(msgs, m => m.Contains(FdResource.GetString("TeldaDor_String_FSWarningMsg5")));
            }
            // 100 is accepted, but 32768 is refused with the range message.
            using (var range = RunFontSetting(fdInfo, pcl, 1, "32768", out msgs))
            {
                Assert.NotEqual(DialogResult.OK, range.DialogResult);
                Assert.Contains(msgs, m => m.Contains(FdResource.GetString("TeldaDor_String_FSWarningMsg100")));
            }
            // automatic: the ID the file sets, kept negative
            using (var auto = RunFontSetting(fdInfo, pcl, 0, null, out msgs))
            {
                Assert.Equal("123", Ui.Find<TextBox>(auto, "FontIDTextBox").Text);
                Assert.Equal(DialogResult.OK, auto.DialogResult);
                // The text box shows 123 while the entry stores -123.
                Assert.Equal(-123, auto.fdDevFontInfo.Id);
            }
        }

        [Fact]
        public void FontSettingRefusesAnIdPendingInTheListAndAsksForOneOnTheDevice()
        {
            // Unlike the first file, this one has no ID command, so the automatic case has nothing
            // to read.
            string pcl = WriteFile("font2.sfp", "\x1B)s64W" + new string('\0', 64));
            var fdInfo = InfoWithCurrentDevice();
            // A pending entry with Id -5 blocks a manual 5: the sign is ignored when IDs are
            // compared.
            fdInfo.DevFontInfoList.Add(new FdDevFontInfo { PdlType = FdPdlType.PCL5, FileType = FdFileType.Font, Id = -5, Name = "a.sfp", ExecFlags = FdExecFlags.Adding });
            // Id 7 is already on the device, so a manual 7 raises a question rather than a plain
            // refusal.
            fdInfo.DevFontInfoList.Add(new FdDevFontInfo { PdlType = FdPdlType.PCL5, FileType = FdFileType.Font, Id = 7, Name = "Device font", Source = FdSource.Ram });
            System.Collections.Generic.List<string> msgs;

            using (var pending = RunFontSetting(fdInfo, pcl, 1, "5", out msgs))
            {
                Assert.NotEqual(DialogResult.OK, pending.DialogResult);
                Assert.Contains(msgs, m => m.Contains(FdResource.GetString("TeldaDor_String_FSWarningMsg2")));
            }
            // the question about the device's ID is closed, i.e. cancelled: the dialog stays
            using (var onDevice = RunFontSetting(fdInfo, pcl, 1, "7", out msgs))
            {
                Assert.NotEqual(DialogResult.OK, onDevice.DialogResult);
                Assert.Contains(msgs, m => m.Contains(FdResource.GetString("TeldaDor_String_FSWarningMsg1")));
            }
            // automatic with no ID in the file: the next free one
            using (var auto = RunFontSetting(fdInfo, pcl, 0, null, out msgs))
                Assert.Equal("1", Ui.Find<TextBox>(auto, "FontIDTextBox").Text);
        }

        [Fact]
        public void FontFileFormatsAreToldApartByContent()
        {
            // Format and ID come from the file's content, not its extension.
            var lib = new KMFnt2Data.Fnt2Data();
            string macro = WriteFile("form.mac", "\x1B&f7y0X\x1B&l0O\x1B&f1X");
            string form = WriteFile("form.ps", "%!PS-Adobe-3.0\n/box {} def\n");
            Assert.True(lib.IsFileFormat(macro, KMFnt2Data.eFileFormat.PCL5_MACRO));
            Assert.False(lib.IsFileFormat(macro, KMFnt2Data.eFileFormat.PCL5_FONT));
            Assert.True(lib.IsFileFormat(form, KMFnt2Data.eFileFormat.PS_MACRO));
            Assert.False(lib.IsFileFormat(form, KMFnt2Data.eFileFormat.PS_FONT));
            // The macro's ID, 7, is read from it; a PostScript form with no ID and a missing file
            // both give -1.
            Assert.Equal(7, lib.GetIDFromFile(macro, 0));
            Assert.Equal(-1, lib.GetIDFromFile(form, 0));
            Assert.Equal(-1, lib.GetIDFromFile(Path.Combine(Path.GetTempPath(), "telda_none"), 0));
        }

        [Fact]
        public void FontListExportThenImportGivesTheSameEntries()
        {
            // Three entries are exported: two marked Adding and one Internal entry with no
            // ExecFlags. Only the first two come back.
            var list = new ArrayList {
                new FdDevFontInfo { PdlType = FdPdlType.PCL5, FileType = FdFileType.Font, Source = FdSource.Hdd, Id = -12, Name = "/tmp/a b.sfp", ExecFlags = FdExecFlags.Adding },
                new FdDevFontInfo { PdlType = FdPdlType.PS, FileType = FdFileType.Macro, Source = FdSource.Ram, Id = 0, Name = "/tmp/form.ps", ExecFlags = FdExecFlags.Adding },
                new FdDevFontInfo { PdlType = FdPdlType.PCL5, FileType = FdFileType.Font, Source = FdSource.Internal, Id = 3, Name = "Courier" } };
            string file = Path.Combine(Path.GetTempPath(), "telda_list.txt");
            var io = new FdFontFormDataIO();
            // Export reports FdResult.Success, while Import below reports success as 1.
            Assert.Equal((int)FdResult.Success, io.Export(file, list));

            var back = new ArrayList();
            // With false, imported entries are marked Adding, and the space in a name and the
            // negative Id survive; with true, they come back as None.
            Assert.Equal(1, io.Import(file, false, ref back));
            Assert.Equal(2, back.Count);
            for (int i = 0; i < 2; i++)
            {
                var a = (FdDevFontInfo)list[i]; var b = (FdDevFontInfo)back[i];
                Assert.Equal(new object[] { a.PdlType, a.FileType, a.Source, a.Id, a.Name, FdExecFlags.Adding },
                    new object[] { b.PdlType, b.FileType, b.Source, b.Id, b.Name, b.ExecFlags });
            }
            var forDelete = new ArrayList();
            Assert.Equal(1, io.Import(file, true, ref forDelete));
            Assert.Equal(FdExecFlags.None, ((FdDevFontInfo)forDelete[0]).ExecFlags);

            var none = new ArrayList();
            // A file that is not an exported list and a missing file both fail and add nothing to
            // the list.
            Assert.NotEqual(1, io.Import(WriteFile("garbage.txt", "\x1B)s64W\0\0\0"), false, ref none));
            Assert.NotEqual(1, io.Import(Path.Combine(Path.GetTempPath(), "telda_missing.txt"), false, ref none));
            Assert.Empty(none);
        }

        /// <summary>The search range list adds a range through DetectSettingForm; a bad port is refused first.</summary>
        [Fact]
        public void SearchRangeListAddsARangeAndRefusesABadPort()
        {
            using (new RegistryBackup())
            {
                var fdInfo = new FdInfo();
                var messages = new System.Collections.Generic.List<string>();
                using (var form = new SearchRangeListForm(fdInfo))
                {
                    form.Show();
                    Application.DoEvents();
                    bool badTried = false;
                    // The range dialog opens as a modal from the Add button. It is first confirmed
                    // with port 65536, one above the highest port, 65535, and then with 16161.
                    Ui.WithModals(() => Ui.Click(form, "SearchRangeAddButton"), modal =>
                    {
                        Ui.Find<TextBox>(modal, "IPAddressTextBox").Text = "127.0.0.1";
                        Ui.Find<TextBox>(modal, "SubnetMaskTextBox").Text = "255.255.255.0";
                        Ui.Find<TextBox>(modal, "SNMPPortNumTextBox").Text = "65536";
                        Ui.WithModals(() => Ui.Click(modal, "DetectRangeSettingOKButton")).ForEach(messages.Add);
                        // A refused port keeps the dialog open, and its result is not OK.
                        badTried = modal.Visible && modal.DialogResult != DialogResult.OK;
                        Ui.Find<TextBox>(modal, "SNMPPortNumTextBox").Text = "16161";
                        Ui.Click(modal, "DetectRangeSettingOKButton");
                    });
                    Assert.True(badTried);
                    Assert.Single(Ui.Find<ListView>(form, "SearchRangeListView").Items);
                    Ui.Click(form, "SearchRangeOKButton");
                    Assert.Equal(DialogResult.OK, form.DialogResult);
                }
                Assert.Contains(messages, m => m.Contains(FdResource.GetString("TeldaDor_String_DRErrorMsg11")));

                // Nothing here saves explicitly, so confirming the list must have stored the
                // range; a new FdInfo reads it back and turns the stored data into
                // DevSrchInfoList.
                var next = new FdInfo();
                next.BinData.GetFdDataToBinFile();
                next.BinDataToDevSrchInfo();
                var s = (FdDevSrchInfo)Assert.Single(next.DevSrchInfoList);
                Assert.Equal(new object[] { "127.0.0.1", "255.255.255.0", 16161 }, new object[] { s.IPAddress, s.SubnetMask, s.SnmpPortNum });

                // Without a list to check against, the entered range still comes back.
                using (var dialog = new DetectSettingForm(null, null))
                {
                    dialog.Show();
                    Ui.Find<TextBox>(dialog, "IPAddressTextBox").Text = "127.0.0.2";
                    Ui.Find<TextBox>(dialog, "SubnetMaskTextBox").Text = "255.255.255.0";
                    Ui.Click(dialog, "DetectRangeSettingOKButton");
                    Assert.Equal(DialogResult.OK, dialog.DialogResult);
                    Assert.Equal("127.0.0.2", dialog.fdDevSrchInfo.IPAddress);
                }
            }
        }

        /// <summary>As the Device menu does: the dialog's result becomes DefaultInfo and is saved.</summary>
        [Fact]
        public void DefaultDevicePasswordsAreStored()
        {
            using (new RegistryBackup())
            {
                var fdInfo = new FdInfo();
                using (var form = new DefaultDevPswdForm(fdInfo.DefaultInfo))
                {
                    form.Show();
                    Application.DoEvents();
                    Ui.Find<CheckBox>(form, "DefaultOnOffCheckBox").Checked = true;
                    Ui.Find<TextBox>(form, "txtOpenAPIUserName").Text = "admin";
                    // The password contains a space, which must come through storing unchanged.
                    Ui.Find<TextBox>(form, "txtOpenAPIPassword").Text = "pass word";
                    Ui.Find<CheckBox>(form, "chkSaveOpenAPIIdPwd").Checked = true;
                    Ui.Find<TextBox>(form, "txtAdminPassword").Text = "12345678";
                    Ui.Find<CheckBox>(form, "chkSaveAdminPwd").Checked = true;
                    Assert.Empty(Ui.WithModals(() => Ui.Click(form, "DefaultDevPswdOKButton")));
                    Assert.Equal(DialogResult.OK, form.DialogResult);
                    fdInfo.DefaultInfo = form.pFdDefaultInfo;
                }
                // Unlike the search range, the defaults are converted and stored by the caller,
                // not by the dialog.
                fdInfo.DefaultInfoToBinData();
                fdInfo.BinData.SetFdDataToBinRegistryKey();

                var next = new FdInfo();
                // Reading the stored data is enough here: DefaultInfo is filled without a separate
                // conversion call like BinDataToDevSrchInfo.
                next.BinData.GetFdDataToBinFile();
                Assert.True(next.DefaultInfo.DefaultOnOff);
                Assert.Equal(new[] { "admin", "pass word", "12345678" },
                    new[] { next.DefaultInfo.OpenApiLoginName, next.DefaultInfo.OpenApiPassword, next.DefaultInfo.AdminPassword });
            }
        }
    }
}
