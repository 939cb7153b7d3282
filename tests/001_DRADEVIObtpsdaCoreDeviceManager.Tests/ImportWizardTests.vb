Imports System.IO
Imports System.Net
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist
Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel

Public Class ImportWizardTests

    ''' <summary>条件が満たされるまで画面の処理を回す (最長 30 秒)</summary>
    Private Shared Sub waitFor(ByVal condition As Func(Of Boolean))
        ' Processes messages every 20 ms until the condition holds or 30 seconds pass, then
        ' asserts it, so a timeout fails the test instead of hanging.
        Dim limit = DateTime.Now.AddSeconds(30)
        While Not condition() AndAlso DateTime.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Assert.True(condition())
    End Sub

    <Fact>
    Public Sub ImportReadsTheFileChecksTheDevicesOnlineAndAddsTheReachableOnes()
        Using agent As New DeviceStandIn.SnmpAgent(), openApi As New DeviceStandIn.OpenApiEndpoint(agent)
            ' Port 0 lets the system pick free ports. The devices are later pointed at agent.Port
            ' and openApi.Port.
            agent.Start(IPAddress.Loopback, 0)
            openApi.Start(0)
            Dim app = TestApp.FreshStart()
            ' 検索設定は空にして、機器ごとの SNMP 設定 (スタンドインのポート) だけで確かめる
            Dim settings As New CSnmpSettingManager(Path.Combine(AppUtility.CMyApp.GetCoreDocumentFolder(), "searchsetting.bin"))
            settings.SettingList = New List(Of Hashtable)
            settings.Save()

            Dim online = ImportExportTests.newDevice(app, "Stand-in", "127.0.0.1")
            Dim offline = ImportExportTests.newDevice(app, "No agent", "127.0.0.2")
            For Each device In {online, offline}
                device.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", agent.Port.ToString())
                device.GetValueAsBean("SNMP").SetValue("SnmpReadCommunityName", "public")
                device.GetValueAsBean("OpenAPI").SetValue("OpenApiPort", openApi.Port)
                device.GetValueAsBean("OpenAPI").SetValue("OpenApiLoginName", "user")
                device.GetValueAsBean("OpenAPI").SetValue("OpenApiPassword", "password")
            Next
            Dim file = Path.Combine(AppUtility.CMyApp.GetCoreDocumentFolder(), "list.psa")
            Dim saver As New CDeviceListManager(app.AppContext, app.ManifestList)
            saver.DeviceList = New List(Of Bean) From {online, offline}
            saver.SaveAsWithCrypto(file, "s3cret")

            Dim statuses As New List(Of String)
            ' The callback stores its exception instead of throwing it, so the Catch can close the
            ' wizard first. The exception is rethrown after Execute returns.
            Dim failure As Exception = Nothing
            TestApp.OnDialog(Of Import.ImportDeviceWizard)(
                Sub(wizard)
                  Try
                    Dim page1 = CType(wizard.WizardPanel.Controls(0), Import.ImportDeviceWizardPanel1)
                    page1.txtFilename.Text = file
                    ' パスワード違いは読めない
                    page1.txtPassword.Text = "wrong"
                    TestApp.AnswerMessageBox(DialogResult.OK)
                    page1.btnRead.PerformClick()
                    ' A wrong password reads no devices and keeps Next disabled.
                    Assert.Equal(0, page1.lstDevice.Items.Count)
                    Assert.False(wizard.btnNext.Enabled)
                    page1.txtPassword.Text = "s3cret"
                    page1.btnRead.PerformClick()
                    ' With the right password, both saved devices appear already checked.
                    Assert.Equal(2, page1.lstDevice.CheckedItems.Count)
                    wizard.btnNext.PerformClick()

                    Dim page2 = CType(wizard.WizardPanel.Controls(0), Import.ImportDeviceWizardPanel2)
                    ' Refresh becoming enabled again marks the end of an online check.
                    Dim finished As Func(Of Boolean) = Function() page2.btnReflesh.Enabled
                    waitFor(finished)
                    ' 中断して、もう一度確かめる
                    page2.btnReflesh.PerformClick()
                    page2.btnAbort.PerformClick()
                    waitFor(finished)
                    ' After the abort has re-enabled Refresh, a full check is run once more, and
                    ' its results are the ones recorded.
                    page2.btnReflesh.PerformClick()
                    waitFor(finished)
                    For Each row As DataGridViewRow In page2.DeviceDataGridView.Rows
                        ' Cell 0 of each row holds the status text, in the order the devices were
                        ' read.
                        statuses.Add(CStr(row.Cells(0).Value))
                    Next
                    wizard.btnNext.PerformClick()
                  Catch ex As Exception
                    ' 失敗したらウィザードを閉じてから報告する
                    failure = ex
                    wizard.btnCancel.Enabled = True
                    ' Setting DialogResult on the wizard closes it, so Execute returns and the
                    ' stored failure can be rethrown.
                    wizard.DialogResult = DialogResult.Cancel
                  End Try
                End Sub)
            ' Execute returns only after the wizard driven by the callback above has closed, which
            ' is why failure is checked right after it.
            Dim imported = New Import.CImportWizard().Execute(Nothing)
            If failure IsNot Nothing Then Throw failure
            Assert.True(imported)
            Assert.Equal({"Online", "Offline"}, statuses)

            ' Restart reloads the saved list, showing that only the reachable device was added.
            Dim saved = TestApp.Restart().DeviceList
            Assert.Equal(1, saved.Count)
            Assert.Equal("Stand-in", saved(0).GetValueAsString("RegistrationName"))
            ' The imported device gets a new Key rather than the one stored in the file.
            Assert.NotEqual(online.GetValueAsString("Key"), saved(0).GetValueAsString("Key"))
            ' No OpenApiVersionList was set before saving, so this value is filled in during the
            ' import.
            Assert.Equal("1.0;3.0", saved(0).GetValueAsBean("OpenAPI").GetValueAsString("OpenApiVersionList"))
        End Using
    End Sub

End Class
