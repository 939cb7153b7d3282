Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.AppOptionUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.AppOptionUI.AutoProtect
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI

Public Class OptionPanelTests

    <Fact>
    Public Sub Panel1WritesTrayFlagAndOnlineCheckRegistryAndShowsThemAgain()
        ' The panel's online check values go through CRegistry rather than AppContext, so the
        ' whole test runs inside the backup.
        Using backup As New OnlineCheckRegistryBackup
            Dim reg As New CRegistry("onlinecheck")
            Dim context = TestApp.FreshStart().AppContext
            Dim panel As New GeneralOptionDialogPanel1
            Using TestApp.Host(panel)
                panel.UpdateUI(context)
                panel.ShowOnlyTaskTrayCheckBox.Checked = True
                panel.UpdateDeviceListCheckBox.Checked = True
                ' Index 3 is stored as an interval of "300", as asserted below.
                panel.UpdateIntervalComboBox.SelectedIndex = 3
                Assert.True(panel.UpdateData(context))
            End Using
            Assert.True(context.GetValueAsBoolean("MinimizeToTaskTray"))
            Assert.Equal("True", reg.GetValue("docheck"))
            ' The stored values come back as strings: "True" and "300".
            Assert.Equal("300", reg.GetValue("interval"))

            ' A new panel shows that UpdateUI reads the stored values, mapping "300" back to index
            ' 3.
            Dim again As New GeneralOptionDialogPanel1
            Using TestApp.Host(again)
                again.UpdateUI(context)
                Assert.True(again.ShowOnlyTaskTrayCheckBox.Checked)
                Assert.True(again.UpdateDeviceListCheckBox.Checked)
                Assert.Equal(3, again.UpdateIntervalComboBox.SelectedIndex)
            End Using

            ' A zero interval shows the first step (one minute).
            reg.SetValue("interval", 0)
            Dim zero As New GeneralOptionDialogPanel1
            Using TestApp.Host(zero)
                zero.UpdateUI(context)
                Assert.Equal(0, zero.UpdateIntervalComboBox.SelectedIndex)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Panel2TurnsThePasswordLockOnAndOffAndChangesTimeoutAndPassword()
        Dim app = TestApp.FreshStart()
        Dim panel As New GeneralOptionDialogPanel2
        Using TestApp.Host(panel)
            panel.UpdateUI(app.AppContext)
            ' The handler is set before the box is checked, because turning the lock on opens
            ' FAutoProtectSetting, where password pw1 and timeout 5 are entered.
            TestApp.OnDialog(Of FAutoProtectSetting)(Sub(d)
                                                         d.txtPassword.Text = "pw1"
                                                         d.txtPasswordConfirm.Text = "pw1"
                                                         d.numTimeout.Value = 5
                                                         d.AcceptButton.PerformClick()
                                                     End Sub)
            panel.chkPasswordLock_Acs.Checked = True
            ' UseProtect changes as soon as the check box does, before UpdateData is called.
            Assert.True(app.AutoProtectSetting.UseProtect)
            Assert.Equal("5", panel.lblTimeOutValue_No.Text)

            TestApp.OnDialog(Of FChangeTimeout)(Sub(d)
                                                    d.numTimeout.Value = 7
                                                    d.AcceptButton.PerformClick()
                                                End Sub)
            ' The new timeout of 7 is shown on the panel label straight after the dialog closes.
            panel.btnChangeTimeout.PerformClick()
            Assert.Equal("7", panel.lblTimeOutValue_No.Text)

            TestApp.OnDialog(Of FChangePassword)(Sub(d)
                                                     d.txtCurrentPassword.Text = "pw1"
                                                     d.txtPassword.Text = "pw2"
                                                     d.txtPasswordConfirm.Text = "pw2"
                                                     d.AcceptButton.PerformClick()
                                                 End Sub)
            ' FChangePassword takes the current password pw1 before it accepts pw2.
            panel.bnChangePassword.PerformClick()
            Assert.Equal("pw2", app.AutoProtectSetting.Password)

            ' 解除は今のパスワードを FProtect で聞く: 閉じる操作や違うパスワードでは閉じない
            Dim openAfterClose, openAfterWrong As Boolean
            ' Visible is read into locals inside the callback, and they are asserted only after
            ' the uncheck below returns.
            TestApp.OnDialog(Of FProtect)(Sub(d)
                                              d.Close()
                                              openAfterClose = d.Visible
                                              d.txtPassword.Text = "wrong"
                                              TestApp.AnswerMessageBox(DialogResult.OK)
                                              d.AcceptButton.PerformClick()
                                              openAfterWrong = d.Visible
                                              d.txtPassword.Text = "pw2"
                                              d.AcceptButton.PerformClick()
                                          End Sub)
            panel.chkPasswordLock_Acs.Checked = False
            Assert.True(openAfterClose)
            Assert.True(openAfterWrong)
            Assert.False(app.AutoProtectSetting.UseProtect)
            ' UpdateData still succeeds once the lock is off.
            Assert.True(panel.UpdateData(app.AppContext))
        End Using
        app.NotifyChangeAppContext()

        ' Restart must read back the last values set through the dialogs: lock off, timeout 7,
        ' password pw2.
        Dim setting = TestApp.Restart().AutoProtectSetting
        Assert.False(setting.UseProtect)
        Assert.Equal(7, setting.TimeoutMinutes)
        Assert.Equal("pw2", setting.Password)
    End Sub

End Class
