Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility

Public Class CMyAppTests

    <Fact>
    Public Sub ContextAndDeviceListSurviveARestart()
        Dim app = TestApp.FreshStart()
        Assert.True(app.IsFirstLaunch)
        app.AppContext.SetValue("MinimizeToTaskTray", True)
        app.AppContext.SetValue("FormWindowState", "Normal")
        app.AppContext.SetValue("StartupTop", 120)

        Dim first = app.GetNewDevice()
        Dim second = app.GetNewDevice()
        Assert.NotEqual(first.GetValueAsString("Key"), second.GetValueAsString("Key"))
        first.SetValue("HostAddress", "127.0.0.1")
        first.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", " 161")
        second.SetValue("IsLocalFileManagement", True)
        app.DeviceList.Add(first)
        app.DeviceList.Add(second)
        app.SaveDeviceList()
        ' オプション変更後と同じく、コンテキストを保存してプラグインへ知らせる
        app.NotifyChangeAppContext()

        ' 部品 002 が読むファイル
        Dim listFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DRADEVIO", "DeviceManager", "DeviceList.xml")
        Assert.True(File.Exists(listFile))

        app = TestApp.Restart()
        Assert.False(app.IsFirstLaunch)
        Assert.True(app.AppContext.GetValueAsBoolean("MinimizeToTaskTray"))
        Assert.Equal("Normal", app.AppContext.GetValueAsString("FormWindowState"))
        Assert.Equal(120, app.AppContext.GetValueAsInteger("StartupTop"))
        Assert.Equal(Path.GetDirectoryName(listFile), app.AppContext.GetValueAsString("CoreDocumentFolder"))
        Assert.Equal(2, app.DeviceList.Count)
        Assert.Equal(first.GetValueAsString("Key"), app.DeviceList(0).GetValueAsString("Key"))
        Assert.Equal("127.0.0.1", app.DeviceList(0).GetValueAsString("HostAddress"))
        Assert.Equal(161, app.DeviceList(0).GetValueAsBean("SNMP").GetValueAsInteger("SnmpUdpPort"))
        Assert.True(app.DeviceList(1).GetValueAsBoolean("IsLocalFileManagement"))
    End Sub

    <Fact>
    Public Sub BeanCopyIsDeep()
        Dim device = TestApp.FreshStart().GetNewDevice()
        Dim copy = device.Copy()
        copy.GetValueAsBean("OpenAPI").SetValue("OpenApiPort", 8080)
        Assert.Null(device.GetValueAsBean("OpenAPI").GetValue("OpenApiPort"))
        Assert.Equal(device.GetValueAsString("Key"), copy.GetValueAsString("Key"))
    End Sub

End Class
