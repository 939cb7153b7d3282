Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.AppOptionUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.AppOptionUI.AutoProtect
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.AccessControl
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.AccessHistory
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent
Imports DRADEVIO.bt.psda.Core.Library.LdapSettingV4.UI

''' <summary>メイン画面から開く画面 (オプション、初回設定、アクセス制限、アクセス履歴、LDAP サーバー)</summary>
Public Class ToolWindowTests

    ''' <summary>
    ''' Opens the tool windows from code and checks what each one writes back. It covers the initial
    ''' setting dialog's password lock, the Ok and Cancel paths of the general options dialog, and
    ''' the access limit file's create, edit, save and reopen cycle. It also covers the access
    ''' history across a restart and the LDAP server list kept through the application context.
    ''' Modal dialogs are driven by arming TestApp.OnDialog before ShowDialog or before the button
    ''' that opens them. Restarts show that values reached disk and not only memory.
    ''' </summary>
    <Fact>
    Public Sub InitialSettingTurnsThePasswordLockOnOnlyWithMatchingPasswords()
        Dim app = TestApp.FreshStart()
        Assert.True(app.IsFirstLaunch)
        Using dialog As New FInitialSetting
            TestApp.OnDialog(Of FInitialSetting)(Sub(d)
                                                     d.chkUseProtect.Checked = True
                                                     d.txtPassword.Text = "pw"
                                                     d.txtPasswordConfirm.Text = "other"
                                                     ' Armed inside the handler so the mismatch box is
                                                     ' answered while AcceptButton's click is still
                                                     ' running; the dialog then stays open with
                                                     ' DialogResult None.
                                                     TestApp.AnswerMessageBox(DialogResult.OK)
                                                     d.AcceptButton.PerformClick()
                                                     Assert.Equal(DialogResult.None, d.DialogResult)
                                                     d.txtPasswordConfirm.Text = "pw"
                                                     d.numTimeout.Value = 3
                                                     ' With matching passwords and a timeout of 3, this
                                                     ' click closes the dialog with OK.
                                                     d.AcceptButton.PerformClick()
                                                 End Sub)
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
        End Using
        app.ReloadAutoProtectSetting()
        Assert.True(app.AutoProtectSetting.UseProtect)
        Assert.Equal(3, app.AutoProtectSetting.TimeoutMinutes)
        Assert.Equal("pw", app.AutoProtectSetting.Password)
    End Sub

    <Fact>
    Public Sub OptionsDialogWritesThePagesOnOkAndUndoesTheLockSettingOnCancel()
        Dim app = TestApp.FreshStart()
        TestApp.OnDialog(Of GeneralOptionDialog)(Sub(d)
                                                     ' The first control on the first tab is the
                                                     ' GeneralOptionDialogPanel1 page; its task-tray box
                                                     ' ends up as MinimizeToTaskTray in the application
                                                     ' context.
                                                     Dim panel = CType(d.OptionTabControl.TabPages(0).Controls(0), GeneralOptionDialogPanel1)
                                                     panel.ShowOnlyTaskTrayCheckBox.Checked = True
                                                     d.AcceptButton.PerformClick()
                                                 End Sub)
        Using dialog As New GeneralOptionDialog
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
        End Using
        Assert.True(app.AppContext.GetValueAsBoolean("MinimizeToTaskTray"))

        ' ページが直接変えた画面保護設定はキャンセルで元に戻る
        TestApp.OnDialog(Of GeneralOptionDialog)(Sub(d)
                                                     ' The setting is changed directly on the application
                                                     ' while the dialog is open; Cancel restores the
                                                     ' value it had when the dialog opened, False here,
                                                     ' and the cleared task-tray box is not written.
                                                     app.AutoProtectSetting.UseProtect = True
                                                     CType(d.OptionTabControl.TabPages(0).Controls(0), GeneralOptionDialogPanel1).ShowOnlyTaskTrayCheckBox.Checked = False
                                                     d.CancelButton.PerformClick()
                                                 End Sub)
        Using dialog As New GeneralOptionDialog
            Assert.Equal(DialogResult.Cancel, dialog.ShowDialog())
        End Using
        Assert.False(app.AutoProtectSetting.UseProtect)
        Assert.True(app.AppContext.GetValueAsBoolean("MinimizeToTaskTray"))
    End Sub

    <Fact>
    Public Sub AccessLimitFileIsCreatedFromTheDevicesEditedSavedAndOpenedAgain()
        Dim app = TestApp.FreshStart()
        Dim device = app.GetNewDevice()
        device.SetValue("HostAddress", "127.0.0.1")
        device.SetValue("RegistrationName", "Printer 1")
        device.SetValue("ModelName", "Model A")
        app.DeviceList.Add(device)
        Dim group As New AppOption.RegistGroup.CRegistGroup With {.GroupName = "Floor 2"}
        app.RegistGroupList.Add(group)
        Dim aclFile = Path.Combine(Path.GetTempPath(), "acl-" & Guid.NewGuid().ToString("N") & ".xml")
        Try
            Using list As New AccessControlFileList
                ' Constructing the list fills it from the registered devices before it is shown:
                ' one device gives one entry.
                Assert.Equal(1, list.EntryListView.Items.Count)
                list.Show()
                list.EntryListView.Items(0).Selected = True
                ' 編集画面は一件の内容を表示し、OK で書き戻す
                TestApp.OnDialog(Of AccessControlFileEdit)(Sub(d)
                                                               Assert.Equal("127.0.0.1", d.txtHostAddress.Text)
                                                               Assert.Equal("Model A", d.txtModelName_No.Text)
                                                               d.txtRegisterName.Text = "Printer 1b"
                                                               ' The combo offers registered groups, so Floor 2 can
                                                               ' be selected only because it was added to
                                                               ' RegistGroupList above.
                                                               d.cmbGroupName.SelectedItem = "Floor 2"
                                                               d.txtAdminPassword.Text = "admin"
                                                               d.txtAdminPassword_Confirm.Text = "admin"
                                                               d.btnOK.PerformClick()
                                                           End Sub)
                list.btnEdit.PerformClick()
                ' SubItems(1) holds the registration name; the edit changes the entry only, which
                ' the device check after the Using block confirms.
                Assert.Equal("Printer 1b", list.EntryListView.Items(0).SubItems(1).Text)
                list.Save(aclFile)
            End Using
            ' 登録デバイス自体は変わらない
            Assert.Equal("Printer 1", device.GetValueAsString("RegistrationName"))

            Using opened As New AccessControlFileList
                ' Clearing the devices shows that the reopened entries come from the file and not
                ' from the device list.
                app.DeviceList.Clear()
                Assert.Equal(DialogResult.OK, opened.SetAccessLimitFile(aclFile))
                ' Single fails unless the file held exactly one entry; SubItems(2) holds the group
                ' name.
                Dim row = opened.EntryListView.Items.Cast(Of ListViewItem)().Single()
                Assert.Equal("Floor 2", row.SubItems(2).Text)
                opened.Show()
                row.Selected = True
                Dim password As String = Nothing
                TestApp.OnDialog(Of AccessControlFileEdit)(Sub(d)
                                                               ' The edit dialog shows the password that was read
                                                               ' back from the file; Close leaves the dialog
                                                               ' without saving.
                                                               password = d.txtAdminPassword.Text
                                                               d.Close()
                                                           End Sub)
                opened.btnEdit.PerformClick()
                Assert.Equal("admin", password)
                File.WriteAllText(aclFile, "not xml")
                ' The same call that returned OK for the saved file returns No once the file is no
                ' longer XML.
                Assert.Equal(DialogResult.No, opened.SetAccessLimitFile(aclFile))
            End Using
        Finally
            File.Delete(aclFile)
        End Try
    End Sub

    <Fact>
    Public Sub AccessLogRecordsPluginDeviceAccessesAndShowsThemAfterARestart()
        TestApp.FreshStart()
        Dim action As New CAction With {.pluginid = "test", .name = "Run"}
        Using window As New AccessHistoryWindow
            ' AddHistory is shared, and a window that is already open lists the new entry at once.
            AccessHistoryWindow.AddHistory(action, New DeviceAccessEventArgs(False))
            Assert.Equal(1, window.HistoryListView.Items.Count)
        End Using
        ' This entry is added with no window open; after Restart a new window lists both entries,
        ' so they were saved.
        AccessHistoryWindow.AddHistory(action, New DeviceAccessEventArgs(True))
        TestApp.Restart()
        Using window As New AccessHistoryWindow
            Dim rows = window.HistoryListView.Items
            Assert.Equal(2, rows.Count)
            ' Oldest entry first; SubItems 1 to 3 hold the plug-in id, the action name and the
            ' event, with False shown as Start and True as End.
            Assert.Equal({"test", "Run", "Start"}, {rows(0).SubItems(1).Text, rows(0).SubItems(2).Text, rows(0).SubItems(3).Text})
            Assert.Equal("End", rows(1).SubItems(3).Text)
        End Using
    End Sub

    <Fact>
    Public Sub LdapServerListIsKeptInTheApplicationContext()
        Dim app = TestApp.FreshStart()
        TestApp.OnDialog(Of ServerListDialog)(Sub(d)
                                                  d.ServerGridView.Rows.Add("127.0.0.1", "389", "dc=example")
                                                  ' A row with empty host and base is kept too, since
                                                  ' both rows come back after the restart.
                                                  d.ServerGridView.Rows.Add("", "636", "")
                                                  d.btnOK.PerformClick()
                                              End Sub)
        Using dialog As New ServerListDialog
            ' ShowDialog runs the dialog's loop, where the armed timer adds the rows and clicks
            ' OK.
            Assert.Equal(DialogResult.OK, dialog.ShowDialog())
        End Using
        ' OK でコンテキストを保存する
        TestApp.Restart()
        Using dialog As New ServerListDialog
            Dim rows = dialog.ServerGridView.Rows
            Assert.Equal(2, rows.Count)
            Assert.Equal("127.0.0.1", rows(0).Cells(0).Value)
            Assert.Equal("389", rows(0).Cells(1).Value)
            Assert.Equal("dc=example", rows(0).Cells(2).Value)
        End Using
    End Sub

End Class
