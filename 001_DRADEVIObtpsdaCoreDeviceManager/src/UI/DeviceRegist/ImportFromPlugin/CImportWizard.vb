' Runs a plugin-driven import of devices from an older device ledger. It gets the plugin's import
' hook, starts it with a context that carries the plugin folder, and asks it for the old devices.
' The user picks devices in ImportDeviceWizard, the hook is told which were chosen, and each
' chosen device is given a new Key, added to the application's device list and saved. A missing
' hook, a failed Init, an empty result or a cancelled wizard returns False and leaves the device
' list alone.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface

Namespace UI.DeviceRegist.ImportFromPlugin

    Public Class CImportWizard

        Public Function Execute(ByVal parent As Form, ByVal extension As CExtension) As Boolean

            Dim pluginFactory As CPluginFactory = MainModule.MyApp.GetPluginFactory(extension.ParentPlugin.id)
            Dim hook As IDeviceImportHook = pluginFactory.GetImportDeviceHook(extension.id, extension.hook.id)

            'FriendlyNameの異なる旧バージョン機器台帳ファイルから機器情報を読み込む為、
            'プラグイン取得前にプラグインフォルダのフルパスを設定
            If hook Is Nothing Then
                Return False
            End If

            ' PluginFolder is set on the result of Copy(), not on AppContext itself.
            Dim context As Bean = MainModule.MyApp.AppContext.Copy()
            context.SetValue("PluginFolder", extension.ParentPlugin.FullPath)
            'バージョン1.0の台帳ファイルデータをインポートするため、
            '機器台帳参照用パスをプラグイン側に渡す
            If Not hook.Init(context, MainModule.MyApp.GetNewDevice) Then
                Return False
            End If

            Dim oldAppDeviceList As List(Of Bean) = hook.GetOldVersionDeviceList

            If oldAppDeviceList Is Nothing OrElse oldAppDeviceList.Count = 0 Then
                MessageBox.Show(My.Resources.MESSAGE_DONTHAVE_TARGETDATA, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Dim wizard As ImportDeviceWizard = New ImportDeviceWizard
            wizard.OldAppDeviceList = oldAppDeviceList
            wizard.RegistedDeviceList = MainModule.MyApp.DeviceList()

            ' Any result other than Cancel goes on to the import.
            If wizard.ShowDialog(parent) = DialogResult.Cancel Then
                wizard.Dispose()
                Return False
            End If

            Dim importDeviceList As List(Of Bean) = wizard.ImportedDeviceList
            ' The list is read before Dispose, because Dispose also disposes the wizard's panels.
            wizard.Dispose()

            ' The hook sees the chosen devices before their Key values are replaced below.
            hook.NotifyRegisteredDevice(importDeviceList)

            Dim deviceList As List(Of Bean) = MainModule.MyApp.DeviceList
            'import処理
            For Each device As Bean In importDeviceList
                ' This new device is created only for its Key, so each imported device gets a Key
                ' of its own instead of the one it came with.
                Dim dbDevice As Bean = MainModule.MyApp.GetNewDevice()
                'DBキー：新規機器のキーを設定
                device.SetValue("Key", dbDevice.GetValueAsString("Key"))
                'リストに登録
                deviceList.Add(device)
            Next
            'XMLに書き込み
            MainModule.MyApp.SaveDeviceList()
            Return True
        End Function

    End Class
End Namespace
