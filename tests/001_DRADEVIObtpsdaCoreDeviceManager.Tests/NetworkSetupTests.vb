Imports System.Net
Imports DeviceStandIn
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.NetworkSetup

''' <summary>
''' ネットワーク設定の仕事: 登録デバイスを選び、SettingDialog で名前と設置場所, 固定アドレス, DHCP を
''' スタンドインのプリンターに書く。
''' </summary>
Public Class NetworkSetupTests

    ''' <summary>
    ''' The settings dialog's writes are read back from the agent at these OIDs: the typed fixed
    ''' address, the mask, and a value that changes between fixed and automatic addressing.
    ''' </summary>
    Private Const OID_ADDRESS As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"
    Private Const OID_SUBNET As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4.1"
    Private Const OID_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7.1"

    ''' <summary>設定画面を開いて edit で変え、適用する (確認 → 完了 → 登録の注意)</summary>
    Private Shared Sub Apply(ByVal setup As NetworkSetupDialog, ByVal edit As Action(Of SettingDialog))
        ' The handler is registered before btnSetting is clicked, because that click opens the
        ' SettingDialog the callback edits, applies and closes.
        TestApp.OnDialog(Of SettingDialog)(Sub(d)
                                               edit(d)
                                               TestApp.AnswerMessageBox(DialogResult.Yes, DialogResult.OK, DialogResult.OK)
                                               d.btnApplySetting.PerformClick()
                                               d.Close()
                                           End Sub)
        setup.btnSetting.PerformClick()
    End Sub

    <Fact>
    Public Sub PickADeviceAndSetNameAddressAndDhcp()
        Dim app = TestApp.FreshStart()
        Using agent As New SnmpAgent()
            agent.Start(IPAddress.Loopback, 0)
            Dim device = DeviceListTests.RegisteredDevice(app, "127.0.0.1", agent.Port)
            device.SetValue("sysObjectID", agent.SysObjectId)
            Using setup As New NetworkSetupDialog
                setup.RegisteredDeviceList = app.DeviceList
                setup.Show()
                Dim shown As String() = Nothing
                Apply(setup, Sub(d)
                                 ' These are captured before editing, to show the dialog loaded
                                 ' the current name, location, mask, gateway and the
                                 ' manual-address choice.
                                 shown = {d.txtsysName.Text, d.txtsysLocation.Text, d.txtSubnetMask.Text, d.txtDefaultGateway.Text, d.rdoIpAddress_Manual.Checked.ToString()}
                                 d.txtsysName.Text = "printer-a"
                                 d.txtsysLocation.Text = "room 2"
                             End Sub)
                Assert.Equal(New String() {"standin", "lab", "255.0.0.0", "127.0.0.254", "True"}, shown)
                Assert.Equal("printer-a", agent("1.3.6.1.2.1.1.5.0"))
                ' The name and location typed in the dialog are written to the agent at these two
                ' OIDs.
                Assert.Equal("room 2", agent("1.3.6.1.2.1.1.6.0"))

                Apply(setup, Sub(d)
                                 d.txtIpAddress_Setting.Text = "127.0.0.9"
                                 d.txtSubnetMask.Text = "255.255.0.0"
                             End Sub)
                Assert.Equal("127.0.0.9", agent(OID_ADDRESS))
                Assert.Equal("255.255.0.0", agent(OID_SUBNET))
                ' A fixed address stores "17" here, and choosing automatic in the next Apply
                ' stores "29".
                Assert.Equal("17", agent(OID_BOOT_PROTOCOL_ENABLE))

                Apply(setup, Sub(d) d.rdoIpAddress_Auto.Checked = True)
                Assert.Equal("29", agent(OID_BOOT_PROTOCOL_ENABLE))

                ' 書き込み community が違えば入力させて再び書く
                agent.WriteCommunity = "secret"
                ' This handler must exist before Apply runs, because the community prompt opens
                ' during the apply inside it.
                TestApp.OnDialog(Of FWriteCommunitySetting)(Sub(w)
                                                                w.txtCommunityName.Text = "secret"
                                                                w.AcceptButton.PerformClick()
                                                            End Sub)
                Apply(setup, Sub(d) d.txtsysName.Text = "printer-b")
                Assert.Equal("printer-b", agent("1.3.6.1.2.1.1.5.0"))
            End Using
        End Using
    End Sub

End Class
