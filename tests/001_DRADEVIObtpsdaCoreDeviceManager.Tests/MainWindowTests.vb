Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

''' <summary>起動処理を画面を出さずに走らせる (MyApplication.OnCreateMainForm を呼ぶ)</summary>
Friend Class StartUp
    Inherits Global.DRADEVIO.bt.psda.Core.DeviceManager.My.MyApplication

    ''' <summary>
    ''' OnCreateMainForm is protected, so this subclass calls it and returns the MainForm it set,
    ''' running startup without showing a window.
    ''' </summary>
    Public Function CreateMainForm() As Form
        OnCreateMainForm()
        Return MainForm
    End Function
End Class

Public Class MainWindowTests

    <Fact>
    Public Sub StartCreatesTheAppObjectAndTheLauncherListsDevicesAndPluginActions()
        TestPlugin.Install()
        Try
            Dim app = TestApp.FreshStart()
            Dim device = app.GetNewDevice()
            device.SetValue("RegistrationName", "Printer 1")
            device.SetValue("HostAddress", "127.0.0.1")
            app.DeviceList.Add(device)
            Dim hidden = app.GetNewDevice()
            ' This device is saved and loaded, but with Visible False it must be left out of the
            ' launcher.
            hidden.SetValue("Visible", False)
            app.DeviceList.Add(hidden)
            app.SaveDeviceList()
            ' MyApp is cleared, so the NotNull check after startup shows that startup created it.
            MyApp = Nothing

            Using main = New StartUp().CreateMainForm()
                Assert.IsType(Of DRADEVIO.bt.psda.Core.DeviceManager.UI.MDIMain.MDIMainForm)(main)
            End Using
            Assert.NotNull(MyApp)
            ' Both devices, the hidden one included, are loaded into MyApp.
            Assert.Equal(2, MyApp.DeviceList.Count)
            Assert.Equal("test", MyApp.ManifestList(0).id)

            Using launcher As New LauncherView
                ' 表示しない設定のデバイスは出ない
                Assert.Equal(1, launcher.DeviceListView.Items.Count)
                ' Only the visible device is listed.
                Assert.Equal("Printer 1", launcher.DeviceListView.Items(0).Text)
                ' point="launcher" のアクションだけがボタンになる
                Assert.Equal(1, launcher.ActionToolStrip.Items.Count)
                Dim button = launcher.ActionToolStrip.Items(0)
                Assert.Equal("Run(&1)", button.Text)
                ' デバイスを選ぶまで押せない (選んで実行するのは MainFormTests)
                Assert.False(button.Enabled)
            End Using
        Finally
            TestPlugin.Uninstall()
        End Try
    End Sub

    <Fact>
    Public Sub LauncherChecksTheDevicesOverSnmpWhenTheOptionIsOn()
        Dim closedPort As Integer
        ' Binding to port 0 and then closing the client leaves a local UDP port with nothing
        ' listening, used for the offline device.
        Using closed As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
            closedPort = CType(closed.Client.LocalEndPoint, Net.IPEndPoint).Port
        End Using
        Using agent As New DeviceStandIn.SnmpAgent(), backup As New OnlineCheckRegistryBackup
            agent.Start(Net.IPAddress.Loopback, 0)
            Dim reg As New CRegistry("onlinecheck")
            ' The online check is switched on through the onlinecheck values, with interval 60,
            ' before the app and launcher are created.
            reg.SetValue("docheck", True)
            reg.SetValue("interval", 60)
            Dim app = TestApp.FreshStart()
            For Each port In {agent.Port, closedPort}
                Dim device = app.GetNewDevice()
                device.SetValue("HostAddress", "127.0.0.1")
                ' The port is stored as text with a leading space (for example " 16100"). The
                ' Online result shows the launcher still reaches the agent through it.
                device.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", " " & port)
                app.DeviceList.Add(device)
            Next
            Using launcher As New LauncherView
                launcher.Show()
                Dim until = DateTime.Now.AddSeconds(30)
                ' Column 4 holds the status. The loop waits up to 30 seconds for the second
                ' device's entry to be filled.
                While launcher.DeviceListView.Items(1).SubItems(4).Text = "" AndAlso DateTime.Now < until
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                End While
                Assert.Equal("Online", launcher.DeviceListView.Items(0).SubItems(4).Text)
                Assert.Equal("Offline", launcher.DeviceListView.Items(1).SubItems(4).Text)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub IdleWatcherFiresAfterItsTimeoutAndNotBeforeAndInputRestartsIt()
        Dim fired As Integer = 0
        ' The pumps below bracket a one-second limit. The mouse message at 0.7 s restarts the
        ' count, so at 1.4 s (0.7 s later) nothing has fired; at 2.2 s (1.5 s later) it has fired
        ' once.
        Dim watcher As New CTimeOutWatcher(1, Sub() fired += 1)
        ' pump keeps processing messages for the given milliseconds instead of only sleeping, so
        ' the watcher's callback can run on this thread meanwhile.
        Dim pump = Sub(ms As Integer)
                       Dim t = DateTime.Now.AddMilliseconds(ms)
                       While DateTime.Now < t
                           Application.DoEvents()
                           Threading.Thread.Sleep(10)
                       End While
                   End Sub
        watcher.Start()
        pump(700)
        ' マウスの動きで計り直す
        watcher.PreFilterMessage(Message.Create(IntPtr.Zero, &H200, IntPtr.Zero, IntPtr.Zero))
        pump(700)
        Assert.Equal(0, fired)
        pump(800)
        Assert.Equal(1, fired)
        ' 一度知らせたら止まる
        pump(1200)
        ' Another 1.2 s after the first firing still leaves the count at 1.
        Assert.Equal(1, fired)
        watcher.StopMonitor()
    End Sub

End Class
