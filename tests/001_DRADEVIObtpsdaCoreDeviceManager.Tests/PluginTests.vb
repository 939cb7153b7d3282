Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin
Imports DRADEVIO.bt.psda.Core.DeviceManager.Version

''' <summary>
''' Installs the test plug-in manifest, starts the application from an empty settings folder, and
''' checks what the plug-in loader built from that manifest. The first test checks the manifest
''' list, the help, option-setting and version-info lists, the import hook and the launcher action,
''' then the plug-in instance the factory creates and the action it returns. The second test opens
''' the about box and the plug-in version list against the same manifest. Each test uninstalls in
''' Finally, so a failing assertion does not leave the manifest behind for later tests.
''' </summary>
Public Class PluginTests

    <Fact>
    Public Sub ManifestIsReadAndTheFactoryRunsThePluginsActions()
        Dim folder = TestPlugin.Install()
        Try
            ' FreshStart runs after Install so that InitMyApplication reads the manifest Install
            ' has just written.
            Dim app = TestApp.FreshStart()
            Dim device = app.GetNewDevice()
            app.DeviceList.Add(device)

            Assert.Equal(1, app.ManifestList.Count)
            Dim manifest = app.ManifestList(0)
            Assert.Equal("Test plug-in", manifest.name)
            Assert.Equal("1.2.3", manifest.version)
            Assert.Equal(Path.Combine(folder, "test.chm"), app.HelpManifestList(0).FilePath)
            Assert.Equal("Option", app.OptionSettingActionList(0).id)
            Assert.Equal("Version", app.VersionInfoActionManifest(0).id)
            Dim hookExt = manifest.ExtensionList.Find(Function(x) x.point = "devicelistimporthook")
            Assert.Equal("hook1", hookExt.hook.id)
            Dim run = manifest.ExtensionList(0).ActionList(0)
            Assert.True(run.IsShutdownControlExecute)
            ' PluginFolder and icon are joined by plain concatenation, so this equals Path.Combine
            ' only if PluginFolder already ends with a directory separator.
            Assert.Equal(Path.Combine(folder, "run.ico"), run.PluginFolder & run.icon)

            ' ファクトリーがプラグインを生成して pluginid 付きのコンテキストで初期化する
            Dim factory = app.GetPluginFactory("test")
            Assert.IsType(Of TestPlugin)(factory.Plugin)
            ' TestPlugin.Init keeps the context it receives, and its pluginid is the manifest's id
            ' attribute, test.
            Assert.Equal("test", TestPlugin.LastContext.GetValueAsString("pluginid"))

            Dim selected As New Specialized.StringCollection From {device.GetValueAsString("Key")}

            ' オプション設定のアクションは初期化済みで返る
            Dim optionAction = CType(factory.GetOptionSettingAction("ext.option", "Option", app.DeviceList, selected), TestAction)
            ' TestPlugin.GetAction names each action extensionID/actionID, so this id shows the
            ' factory passed both ids through unchanged.
            Assert.Equal("ext.option/Option", optionAction.Id)
            Assert.True(optionAction.Initialized)
        Finally
            TestPlugin.Uninstall()
        End Try
    End Sub

    <Fact>
    Public Sub VersionDialogsShowTheProgramAndThePluginManifests()
        TestPlugin.Install()
        Try
            Dim app = TestApp.FreshStart()
            Using about As New VersionInfomation
                about.Show()
                Application.DoEvents()
                Assert.Equal("About DRADEVIO Device Manager", about.Text)
                Assert.Equal("Version 1.0.00000.00000", about.LabelVersion.Text)
                Assert.Equal("Copyright (C) DRADEVIO", about.LabelCopyright.Text)
            End Using
            Using list As New PluginVersion
                list.Show()
                Application.DoEvents()
                Assert.Equal(1, list.VersionDataGrid.Rows.Count)
                Dim row = list.VersionDataGrid.Rows(0)
                Assert.Equal("Test plug-in", row.Cells(0).Value)
                Assert.Equal("1.2.3", row.Cells(1).Value)
                Assert.Equal(app.ManifestList(0).FullPath, row.Cells(2).Value)
                ' バージョン詳細のアクションを持つ行
                Assert.Same(app.VersionInfoActionManifest(0), row.Tag)
            End Using
        Finally
            TestPlugin.Uninstall()
        End Try
    End Sub

End Class
