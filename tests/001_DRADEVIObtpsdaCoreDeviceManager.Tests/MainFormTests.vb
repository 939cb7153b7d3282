Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.MDIMain
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent

''' <summary>終了を断るアクション</summary>
Public Class BusyAction
    Implements IAction
    ''' <summary>
    ''' An IAction whose ConfirmQuit returns False, used to model an operation that will not quit.
    ''' Its Init and Execute always succeed, and its Dispose does nothing.
    ''' </summary>
    Public Event OnExitAction As EventHandler(Of DeviceAccessEventArgs) Implements IAction.OnExitAction
    Public Event OnDeviceAccess As EventHandler(Of DeviceAccessEventArgs) Implements IAction.OnDeviceAccess
    Public Function Init(ByVal AppContext As Bean, ByVal AccessInfo As Bean) As Boolean Implements IAction.Init
        Return True
    End Function
    Public Function Execute(ByVal parent As Form) As Boolean Implements IAction.Execute
        Return True
    End Function
    ''' <summary>
    ''' This False is what makes the main form refuse to close with only a warning, as checked in
    ''' MainFormTests.
    ''' </summary>
    Public Function ConfirmQuit() As Boolean Implements IAction.ConfirmQuit
        Return False
    End Function
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

''' <summary>メイン画面 (MDIMainForm) の起動、ランチャーからの実行、終了の確認</summary>
Public Class MainFormTests

    ''' <summary>二回目の起動: 初回にデバイス一件と画面位置を保存し、起動し直す</summary>
    Private Shared Function prepareSecondStart() As Bean
        ' IsFirstLaunch is True until something is saved. After one device and the window bounds
        ' are saved and the app restarts, it is False, and the single device is returned for the
        ' launcher step.
        Dim app = TestApp.FreshStart()
        Assert.True(app.IsFirstLaunch)
        Dim device = app.GetNewDevice()
        device.SetValue("RegistrationName", "Printer 1")
        app.DeviceList.Add(device)
        app.SaveDeviceList()
        ' Normal state plus these four values are what the main window must restore as Bounds (30,
        ' 40, 700, 500).
        app.AppContext.SetValue("FormWindowState", "Normal")
        app.AppContext.SetValue("StartupLeft", 30)
        app.AppContext.SetValue("StartupTop", 40)
        app.AppContext.SetValue("StartupWidth", 700)
        app.AppContext.SetValue("StartupHeight", 500)
        app.SaveAppContext()
        app = TestApp.Restart()
        Assert.False(app.IsFirstLaunch)
        Return Assert.Single(app.DeviceList)
    End Function

    <Fact>
    Public Sub MainWindowRestoresItsBoundsLaunchesPluginActionsAndAsksBeforeClosingOverRunningOnes()
        ' The plugin is installed before prepareSecondStart restarts the app, and Finally
        ' uninstalls it even when an assertion fails.
        TestPlugin.Install()
        Try
            Dim device = prepareSecondStart()
            Using main As New MDIMainForm
                main.Show()
                Application.DoEvents()
                Assert.StartsWith("DRADEVIO Device Manager", main.Text)
                Assert.Equal("DRADEVIO Device Manager Ver.1.0.0.0", main.NotifyIcon1.Text)
                Assert.Equal(New Drawing.Rectangle(30, 40, 700, 500), main.Bounds)
                Assert.Equal(IO.Path.Combine(Application.StartupPath, MDIMainForm.HELP_FILE), main.HelpProvider1.HelpNamespace)

                ' ランチャーでデバイスとアクションを選ぶと、オペレーターが初期化されて実行中になる
                Dim launcher = CType(main.MdiChildren.Single(), LauncherView)
                ' Selecting the row first is needed, because launcher actions act on the selected
                ' device.
                launcher.DeviceListView.Items(0).Selected = True
                launcher.ActionToolStrip.Items(0).PerformClick()
                Dim action = TestAction.Last
                ' LastSelected(0) must hold the Key of the device chosen in the launcher.
                Assert.Equal(device.GetValueAsString("Key"), TestPlugin.LastSelected(0))
                Assert.True(action.Initialized)
                Assert.True(action.Executed)
                Assert.Equal(1, MyApp.RunningOperationList.Count)
                ' 終わると実行中の一覧から外れる
                action.Finish()
                ' Finish on the action is what takes the operator out of RunningOperationList.
                Assert.Empty(MyApp.RunningOperationList)
                Application.DoEvents()

                ' 実行に失敗したオペレーターは実行中の一覧からもシャットダウン抑止の一覧からも外れる
                TestAction.ExecuteResult = False
                ' ExecuteResult is shared on TestAction, so it is put back to True right after
                ' this click to let later clicks succeed.
                launcher.ActionToolStrip.Items(0).PerformClick()
                TestAction.ExecuteResult = True
                Assert.Empty(MyApp.RunningOperationList)
                ' m_ShutdownControlList is private, so it is read by reflection to show that the
                ' failed operator left no entry.
                Assert.Empty(CType(GetType(MDIMainForm).GetField("m_ShutdownControlList", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(main), IList))

                ' デバイスビジー: ロックされたデバイスは他の処理から編集できず、ロック表に出る
                Dim lockObject = main.GetLockObject()
                ' The lock is keyed by the device Key. While it is held, an edit asked for by the
                ' owner "other" is refused, and the lock is released before the closing checks.
                lockObject.SetValue("Key", device.GetValueAsString("Key"))
                Assert.True(main.LockDevice(lockObject))
                Assert.False(main.DeviceCanEdit("other", device.GetValueAsString("Key")))
                main.ShowLockTableMenu.PerformClick()
                Dim lockView = main.MdiChildren.OfType(Of ForDebug.EditLockView)().Single()
                ' Column 3 of the lock view shows the lock state text.
                Assert.Equal("Locked", lockView.LockListView.Items(0).SubItems(3).Text)
                lockView.Close()
                Assert.True(main.UnlockDevice(lockObject))

                ' 実行中のオペレーターがあると閉じる前に確認し、「いいえ」なら閉じない
                launcher.ActionToolStrip.Items(0).PerformClick()
                ' The launcher's action is now running again, so Close asks first; No keeps the
                ' form visible and the operator running.
                TestApp.AnswerMessageBox(DialogResult.No)
                main.Close()
                Assert.True(main.Visible)
                Assert.Equal(1, MyApp.RunningOperationList.Count)

                ' 終了を断るオペレーターがいれば確認せず警告だけで閉じない
                Dim busy As New CPluginOperator(New BusyAction)
                ' busy is added by hand and removed again, so the Yes case below sees only the
                ' launcher's operator.
                MyApp.RunningOperationList.Add(busy)
                TestApp.AnswerMessageBox(DialogResult.OK)
                main.Close()
                Assert.True(main.Visible)
                MyApp.RunningOperationList.Remove(busy)

                ' 「はい」なら処理を終わらせて閉じ、画面位置を保存する
                main.Location = New Drawing.Point(50, 60)
                ' Moving the form just before the last close means a saved StartupTop of 60, not
                ' the 40 it started with, shows the position is saved on close.
                TestApp.AnswerMessageBox(DialogResult.Yes)
                main.Close()
                Assert.False(main.Visible)
                Assert.Empty(MyApp.RunningOperationList)
                Assert.Equal(60, MyApp.AppContext.GetValueAsInteger("StartupTop"))
            End Using
        Finally
            TestPlugin.Uninstall()
        End Try
    End Sub

    <Fact>
    Public Sub FirstStartShowsTheInitialSettingAndOffersRegistration()
        TestApp.FreshStart()
        ' 初期設定を閉じると、登録デバイスが無いので登録を勧めるメッセージが出る
        Dim offered As List(Of Form) = Nothing
        ' AnswerMessageBox returns the list of message forms it answered. It runs inside the
        ' callback, so the loop below waits up to 10 seconds for the list to fill.
        TestApp.OnDialog(Of UI.AppOptionUI.AutoProtect.FInitialSetting)(Sub(d)
                                                                             offered = TestApp.AnswerMessageBox(DialogResult.OK)
                                                                             d.CancelButton.PerformClick()
                                                                         End Sub)
        Using main As New MDIMainForm
            main.Show()
            Dim until = DateTime.Now.AddSeconds(10)
            While (offered Is Nothing OrElse offered.Count = 0) AndAlso DateTime.Now < until
                Application.DoEvents()
            End While
        End Using
        ' Exactly one registration message must have been shown.
        Assert.Single(offered)
    End Sub

End Class
