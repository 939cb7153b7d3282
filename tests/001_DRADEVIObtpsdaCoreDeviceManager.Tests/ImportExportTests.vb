Imports System.Linq
Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist

Public Class ImportExportTests

    ''' <summary>
    ''' Builds an unsaved device whose name, host and password tell it apart after a round trip; for
    ''' example, "Printer A" gets the password "admin-Printer A". ImportWizardTests also uses it.
    ''' </summary>
    Friend Shared Function newDevice(ByVal app As CMyApp, ByVal name As String, ByVal host As String) As Bean
        Dim device = app.GetNewDevice()
        device.SetValue("RegistrationName", name)
        device.SetValue("HostAddress", host)
        device.SetValue("AdministratorPassword", "admin-" & name)
        device.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", "161")
        Return device
    End Function

    <Fact>
    Public Sub ExportedListIsEncryptedAndReadBackOnlyWithItsPassword()
        Dim app = TestApp.FreshStart()
        Dim file = Path.Combine(AppUtility.CMyApp.GetCoreDocumentFolder(), "list.psa")
        Dim saver As New CDeviceListManager(app.AppContext, app.ManifestList)
        saver.DeviceList = New List(Of Bean) From {newDevice(app, "Printer A", "127.0.0.1"), newDevice(app, "Printer B", "127.0.0.2")}
        saver.SaveAsWithCrypto(file, "s3cret")

        ' Reading the file back as UTF-8 text and finding neither a name nor a password shows the
        ' list is not written in plain text.
        Dim content = IO.File.ReadAllText(file, System.Text.Encoding.UTF8)
        Assert.DoesNotContain("Printer A", content)
        Assert.DoesNotContain("admin-Printer", content)

        Dim loader As New CDeviceListManager(app.AppContext, app.ManifestList)
        ' A wrong password must return False and leave DeviceList empty. The same loader then
        ' succeeds, so a failed load leaves it usable.
        Assert.False(loader.LoadWithCrypto(file, "wrong"))
        Assert.Empty(loader.DeviceList)
        Assert.True(loader.LoadWithCrypto(file, "s3cret"))
        Assert.Equal(2, loader.DeviceList.Count)
        ' Order is kept (index 1 is the second device saved), and nested beans such as SNMP come
        ' back too.
        Assert.Equal("Printer B", loader.DeviceList(1).GetValueAsString("RegistrationName"))
        Assert.Equal("admin-Printer A", loader.DeviceList(0).GetValueAsString("AdministratorPassword"))
        Assert.Equal("161", loader.DeviceList(0).GetValueAsBean("SNMP").GetValueAsString("SnmpUdpPort"))
    End Sub

    <Fact>
    Public Sub ExportWizardRefusesNoDeviceAndEmptyPasswordThenReturnsTheChoice()
        Dim app = TestApp.FreshStart()
        Dim devices = New List(Of Bean) From {newDevice(app, "A", "127.0.0.1"), newDevice(app, "B", "127.0.0.2"), newDevice(app, "C", "127.0.0.3")}
        Using wizard As New Export.ExportDeviceWizard
            wizard.RegisteredDeviceList = devices
            wizard.Filename = "/tmp/x.psa"
            wizard.Show()
            ' Show plus DoEvents lets the wizard put its first page in WizardPanel before
            ' Controls(0) is read.
            Application.DoEvents()
            Dim page1 = CType(wizard.WizardPanel.Controls(0), Export.ExportDeviceWizardPanel1)
            Assert.Equal(3, page1.lstDevice.Items.Count)

            ' デバイスを選ばないと進めない
            TestApp.AnswerMessageBox(DialogResult.OK)
            ' With nothing checked, Next shows a message and the same page stays in place.
            wizard.btnNext.PerformClick()
            Assert.Same(page1, wizard.WizardPanel.Controls(0))
            page1.lstDevice.SetItemChecked(0, True)
            page1.lstDevice.SetItemChecked(2, True)
            wizard.btnNext.PerformClick()

            ' パスワードが空か確認と違うと完了できない
            Dim page2 = CType(wizard.WizardPanel.Controls(0), Export.ExportDeviceWizardPanel2)
            ' The Filename set on the wizard is carried into page 2's text box.
            Assert.Equal("/tmp/x.psa", page2.txtFilename.Text)
            TestApp.AnswerMessageBox(DialogResult.OK)
            ' An empty password is refused with a message, and page 2 stays.
            wizard.btnNext.PerformClick()
            Assert.Same(page2, wizard.WizardPanel.Controls(0))
            page2.txtPassword.Text = "pw"
            page2.txtPasswordConfirm.Text = "pX"
            TestApp.AnswerMessageBox(DialogResult.OK)
            wizard.btnNext.PerformClick()
            Assert.Same(page2, wizard.WizardPanel.Controls(0))
            page2.txtPasswordConfirm.Text = "pw"
            ' No answer is queued before this click, because a matching pair is expected to close
            ' the wizard with OK.
            wizard.btnNext.PerformClick()

            Assert.Equal(DialogResult.OK, wizard.DialogResult)
            Assert.Equal("pw", wizard.Password)
            ' SelectedDeviceList holds the Key strings of the checked rows, not the beans, in list
            ' order (here devices 0 and 2).
            Assert.Equal(New String() {devices(0).GetValueAsString("Key"), devices(2).GetValueAsString("Key")}, wizard.SelectedDeviceList.Cast(Of String)().ToArray())
        End Using
    End Sub

End Class
