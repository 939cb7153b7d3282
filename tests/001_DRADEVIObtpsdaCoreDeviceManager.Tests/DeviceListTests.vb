Imports System.Net
Imports DeviceStandIn
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.DeviceSearch

''' <summary>
''' 登録デバイスの一覧 (DeviceList) と編集画面の仕事: スタンドインのプリンター (127.0.0.0/8) に対して。
''' </summary>
Public Class DeviceListTests

    ''' <summary>
    ''' MIB-II ifPhysAddress of interface 1, which the tests rewrite on the agent to make it report
    ''' a MAC other than the registered 02:00:00:00:00:01.
    ''' </summary>
    Private Const OID_MAC As String = "1.3.6.1.2.1.2.2.1.6.1"

    ''' <summary>登録済みのデバイス (OpenAPI, TCP, SNMP の必須欄入り)</summary>
    Friend Shared Function RegisteredDevice(ByVal app As AppUtility.CMyApp, ByVal host As String, ByVal snmpPort As Integer) As Bean
        ' GetNewDevice must already hold the nested "OpenAPI" and "SNMP" Beans, since the lines
        ' below call GetValueAsBean on them without a Nothing check.
        Dim device = app.GetNewDevice()
        device.SetValue("RegistrationName", "Printer A")
        device.SetValue("HostAddress", host)
        device.SetValue("IPv4", host)
        device.SetValue("MacAddress", "02:00:00:00:00:01")
        ' Ports are stored as text; Bean's GetValueAsInteger parses such text when a number is
        ' needed.
        device.SetValue("TcpSocketPort", "9100")
        device.SetValue("TcpSocketSslPort", "9101")
        device.GetValueAsBean("OpenAPI").SetValue("OpenApiPort", "50001")
        device.GetValueAsBean("OpenAPI").SetValue("OpenApiSslPort", "50443")
        device.GetValueAsBean("SNMP").SetValue("SnmpReadCommunityName", "public")
        ' The SNMP port is the agent's, which can be a port the system picked, so reads of this
        ' device reach that agent.
        device.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", snmpPort.ToString())
        app.DeviceList.Add(device)
        ' Saving lets a later DeviceList or TestApp.Restart load the device from disk.
        app.SaveDeviceList()
        Return device
    End Function

    ''' <summary>
    ''' Fills the fields the edit dialog needs before OK is accepted; only the registration name
    ''' differs between calls, so a second entry can be told apart.
    ''' </summary>
    Private Shared Sub FillRequired(ByVal d As DeviceList.EditDialog, ByVal name As String)
        d.Panel1.txtRegisterName.Text = name
        d.Panel3.txtOpenApiPort.Text = "50001"
        d.Panel3.txtOpenApiSslPort.Text = "50443"
        d.Panel4.txtTcpSocketPort.Text = "9100"
        d.Panel4.txtTcpSocketSslPort.Text = "9101"
        d.Panel5.txtCommunity.Text = "public"
        d.Panel5.txtPort.Text = "161"
    End Sub

    ''' <summary>追加を 1 回: ホストアドレス, 編集画面 (edit), 結果画面の状態を返す</summary>
    Private Shared Function AddDevice(ByVal list As DeviceList, ByVal host As String, ByVal edit As Action(Of DeviceList.EditDialog)) As String
        Dim status As String = Nothing
        ' Handlers are queued before the click because each dialog is shown modally from btnAdd;
        ' they run in order: host address, edit dialog, result dialog.
        TestApp.OnDialog(Of FNewHostAddressSetting)(Sub(d)
                                                        d.txtNewHostAddress.Text = host
                                                        d.AcceptButton.PerformClick()
                                                    End Sub)
        TestApp.OnDialog(Of DeviceList.EditDialog)(edit)
        TestApp.OnDialog(Of ConfirmRegistDialog)(Sub(d)
                                                     ' The status text is taken from the first row's
                                                     ' second cell before the dialog is closed; if the
                                                     ' result dialog never opens, status stays Nothing.
                                                     status = CStr(d.DeviceDataGridView.Rows(0).Cells(1).Value)
                                                     d.Close()
                                                 End Sub)
        list.btnAdd.PerformClick()
        Return status
    End Function

    <Fact>
    Public Sub RegisterByHostAddressReadsTheDeviceAndKeepsTheEntries()
        Dim app = TestApp.FreshStart()
        Dim host As String = Nothing
        ' host is filled in by StartAgentOn161, so it has to come before openApi.Start parses it.
        Using agent = StandIn.StartAgentOn161(host), openApi As New OpenApiEndpoint(agent), list As New DeviceList
            ' Port 0 lets the system choose; the chosen openApi.Port is typed into the edit dialog
            ' below.
            openApi.Start(0, IPAddress.Parse(host))
            list.Show()
            Dim refusedEmptyName As Boolean, model As String = Nothing, sysName As String = Nothing
            Dim status = AddDevice(list, host, Sub(d)
                                                   ' 登録名が空なら基本ページのメッセージで止まる
                                                   TestApp.AnswerMessageBox(DialogResult.OK)
                                                   ' The queued OK answers the empty-name message, and
                                                   ' a DialogResult still None afterwards shows the
                                                   ' dialog stayed open.
                                                   d.btnOK.PerformClick()
                                                   refusedEmptyName = d.DialogResult = DialogResult.None
                                                   ' The system-info button reads the agent, filling
                                                   ' the model with the sysDescr value
                                                   ' (1.3.6.1.2.1.1.1.0) and the sysName.
                                                   d.Panel1.GetSystemInfoButton.PerformClick()
                                                   model = d.Panel1.txtModelName_No.Text
                                                   sysName = d.Panel1.txtSysName_No.Text
                                                   FillRequired(d, "Printer A")
                                                   ' Replaces FillRequired's 50001 with the live
                                                   ' endpoint's port, from which the saved
                                                   ' OpenApiVersionList "1.0;3.0" is read.
                                                   d.Panel3.txtOpenApiPort.Text = openApi.Port.ToString()
                                                   d.Panel1.cmbGroupName.Text = "Floor 2"
                                                   ' With the save box checked the password is kept; it
                                                   ' is checked as AdministratorPassword after restart.
                                                   d.Panel1.chkSaveAdminPassword_Acs.Checked = True
                                                   d.Panel1.txtAdminPassword.Text = "pw"
                                                   d.Panel1.txtAdminPassword_Confirm.Text = "pw"
                                                   d.btnOK.PerformClick()
                                               End Sub)
            Assert.True(refusedEmptyName)
            Assert.Equal(agent("1.3.6.1.2.1.1.1.0"), model)
            Assert.Equal("standin", sysName)
            Assert.Equal(DRADEVIO.bt.psda.Core.DeviceManager.My.Resources.STATUS_SUCCESS, status)
            Assert.Equal(1, list.DeviceDataGridView.Rows.Count)

            ' 同じ機器 (同じアドレスと MAC) は登録しない: 結果はエラー
            status = AddDevice(list, host, Sub(d)
                                               FillRequired(d, "Printer B")
                                               d.btnOK.PerformClick()
                                           End Sub)
            Assert.Equal(DRADEVIO.bt.psda.Core.DeviceManager.My.Resources.STATUS_ERROR, status)
            Assert.Single(app.DeviceList)
        End Using

        ' Restart reloads from disk, so these checks see only what was saved.
        Dim saved = Assert.Single(TestApp.Restart().DeviceList)
        Assert.Equal("Printer A", saved.GetValueAsString("RegistrationName"))
        Assert.Equal("Floor 2", saved.GetValueAsString("GroupName"))
        Assert.True(saved.GetValueAsBoolean("Visible"))
        Assert.Equal("pw", saved.GetValueAsString("AdministratorPassword"))
        Assert.Equal(host, saved.GetValueAsString("HostAddress"))
        Assert.Equal(SnmpAgentSysOID, saved.GetValueAsString("sysObjectID"))
        Assert.Equal("02:00:00:00:00:01", saved.GetValueAsString("MacAddress"))
        ' 対応する OpenAPI のバージョン (フォントの操作が使う) は機器から読む
        Assert.Equal("1.0;3.0", saved.GetValueAsBean("OpenAPI").GetValueAsString("OpenApiVersionList"))
    End Sub

    ''' <summary>
    ''' The sysObjectID a fresh SnmpAgent reports by default, compared with the one the running
    ''' agent gave at registration.
    ''' </summary>
    Private Shared ReadOnly SnmpAgentSysOID As String = New SnmpAgent().SysObjectId

    <Fact>
    Public Sub EditOpenApiTcpAndSnmpValuesThenDelete()
        Dim app = TestApp.FreshStart()
        ' Port 161 is stored, but no agent is started in this test; the edits and the delete go
        ' through without one.
        RegisteredDevice(app, "127.0.0.1", 161)
        Using list As New DeviceList
            list.Show()
            TestApp.OnDialog(Of DeviceList.EditDialog)(Sub(d)
                                                           d.Panel3.txtOpenApiPort.Text = "8080"
                                                           d.Panel4.txtTcpSocketPort.Text = "9200"
                                                           d.Panel5.txtCommunity.Text = "community2"
                                                           d.btnOK.PerformClick()
                                                       End Sub)
            list.btnEdit.PerformClick()
        End Using
        Dim saved = Assert.Single(TestApp.Restart().DeviceList)
        Assert.Equal("8080", saved.GetValueAsBean("OpenAPI").GetValueAsString("OpenApiPort"))
        Assert.Equal("9200", saved.GetValueAsString("TcpSocketPort"))
        Assert.Equal("community2", saved.GetValueAsBean("SNMP").GetValueAsString("SnmpReadCommunityName"))
        Assert.Equal("Printer A", saved.GetValueAsString("RegistrationName"))

        Using list As New DeviceList
            list.Show()
            ' The Yes is queued before the click to answer the delete confirmation.
            TestApp.AnswerMessageBox(DialogResult.Yes)
            list.btnDelete.PerformClick()
        End Using
        Assert.Empty(TestApp.Restart().DeviceList)
    End Sub

    ''' <summary>
    ''' ホストアドレスの変更: 読むのは FCommonProgress の間 (キャンセルで止まる), MAC アドレスが違えば拒む,
    ''' 同じなら受ける。その後の SNMP ページの編集も残る (ページを書く順)。
    ''' </summary>
    <Fact>
    Public Sub ChangeHostAddressNeedsTheSameMacAndKeepsLaterPageEdits()
        Dim app = TestApp.FreshStart()
        Using agent As New SnmpAgent(), silent As New SnmpAgent() With {.ReadCommunity = "other"}
            agent.Start(IPAddress.Loopback, 0)
            silent.Start(IPAddress.Parse("127.0.0.3"), agent.Port)
            RegisteredDevice(app, "127.0.0.2", agent.Port)
            Dim hosts As New List(Of String)
            ' Queues the new address, answers the expected message box when answer is True, clicks
            ' the change button and records the host text the dialog then shows.
            Dim changeTo = Sub(d As DeviceList.EditDialog, address As String, answer As Boolean)
                               TestApp.OnDialog(Of FNewHostAddressSetting)(Sub(a)
                                                                               a.txtNewHostAddress.Text = address
                                                                               a.AcceptButton.PerformClick()
                                                                           End Sub)
                               If answer Then TestApp.AnswerMessageBox(DialogResult.OK)
                               d.Panel1.btnChangeHostAddress.PerformClick()
                               hosts.Add(d.Panel1.txtHostAddress.Text)
                           End Sub
            Using list As New DeviceList
                list.Show()
                TestApp.OnDialog(Of DeviceList.EditDialog)(
                    Sub(d)
                        ' 別の機器 (MAC が違う)
                        agent.SetValue(OID_MAC, "x"c, "02 00 00 00 00 09")
                        changeTo(d, "127.0.0.1", True)
                        ' 同じ機器
                        agent.SetValue(OID_MAC, "x"c, "02 00 00 00 00 01")
                        ' With the registered MAC back, the same change is accepted and the host
                        ' becomes 127.0.0.1.
                        changeTo(d, "127.0.0.1", True)
                        ' 応答の無い間にキャンセル (読み終わりを待たずに閉じる)
                        d.Panel1.txtRegisterName.Text = "Printer B"
                        TestApp.OnDialog(Of FCommonProgress)(Sub(p) p.btnCancel.PerformClick())
                        changeTo(d, "127.0.0.3", False)
                        ' This SNMP page edit and the earlier name change both survive the host
                        ' change, as the saved values below show.
                        d.Panel5.txtCommunity.Text = "community2"
                        d.btnOK.PerformClick()
                    End Sub)
                list.btnEdit.PerformClick()
            End Using
            ' One entry per change: refused, accepted, cancelled.
            Assert.Equal(New String() {"127.0.0.2", "127.0.0.1", "127.0.0.1"}, hosts.ToArray())
        End Using
        Dim saved = Assert.Single(TestApp.Restart().DeviceList)
        Assert.Equal("127.0.0.1", saved.GetValueAsString("HostAddress"))
        Assert.Equal("127.0.0.1", saved.GetValueAsString("IPv4"))
        Assert.Equal("community2", saved.GetValueAsBean("SNMP").GetValueAsString("SnmpReadCommunityName"))
        Assert.Equal("Printer B", saved.GetValueAsString("RegistrationName"))
    End Sub

    <Fact>
    Public Sub EditScreenHostsThePluginsRegistrationPanel()
        Dim folder = IO.Path.Combine(AppUtility.CMyApp.GetPluginsFolder(), "panelplugin")
        IO.Directory.CreateDirectory(folder)
        ' The manifest names this test assembly and PanelPlugin as its class; its name attribute
        ' becomes the extra tab's title.
        IO.File.WriteAllText(IO.Path.Combine(folder, AppUtility.CMyApp.MANIFEST_FILE),
            "<plugin id='panel' name='Panel plug-in' version='1.0' assembly='../../001_DRADEVIObtpsdaCoreDeviceManager.Tests.dll' class='DeviceManager.Tests.PanelPlugin'/>")
        Try
            Dim app = TestApp.FreshStart()
            RegisteredDevice(app, "127.0.0.1", 161)
            Dim titles As String() = Nothing
            Using list As New DeviceList
                list.Show()
                TestApp.OnDialog(Of DeviceList.EditDialog)(Sub(d)
                                                               titles = d.Tabs.TabPages.Cast(Of TabPage).Select(Function(t) t.Text).ToArray()
                                                               ' Pages(4) is cast to FEditInfoPanel4, the type
                                                               ' PanelPlugin returns; the saved TcpSocketSslPort
                                                               ' shows the edit reaches the device.
                                                               CType(d.Pages(4), FEditInfoPanel4).txtTcpSocketSslPort.Text = "9443"
                                                               d.btnOK.PerformClick()
                                                           End Sub)
                list.btnEdit.PerformClick()
            End Using
            Assert.Equal(New String() {"Basic", "OpenAPI", "TCP", "SNMP", "Panel plug-in"}, titles)
            Assert.Equal("9443", Assert.Single(TestApp.Restart().DeviceList).GetValueAsString("TcpSocketSslPort"))
        Finally
            ' Runs in Finally, so the plugin is removed even when an assertion fails.
            TestPlugin.Uninstall()
        End Try
    End Sub

End Class

''' <summary>登録パネルを返すプラグイン (ほかはテスト用プラグインのまま)</summary>
Public Class PanelPlugin
    Inherits TestPlugin
    Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IPlugin

    ''' <summary>
    ''' Re-implements the IPlugin member inherited from TestPlugin, so calls through IPlugin get a
    ''' new FEditInfoPanel4 each time; the method is Private and reachable only through the
    ''' interface.
    ''' </summary>
    Private Function GetRegistDevicePanel(ByVal categoryName As String) As DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IDeviceRegistPanel Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IPlugin.GetRegistDevicePanel
        Return New FEditInfoPanel4
    End Function

End Class
