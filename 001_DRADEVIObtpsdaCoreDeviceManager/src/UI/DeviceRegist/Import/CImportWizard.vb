Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.Import

''' <summary>
''' ファイル›デバイス›インポート: ウィザードでエクスポートファイルを読み (CDeviceListManager.LoadWithCrypto)、
''' オンラインを確かめた機器を新しいキーでデバイス一覧に加えて保存する。
''' </summary>
Public Class CImportWizard

    ''' <summary>ホストアドレスに使うアドレスの順 (DeviceRegistAddressOrder) の既定: 登録したアドレスのまま</summary>
    Public Const DEFAULT_ADDRESS_ORDER As String = "HostAddress;IPv4;DnsHostName;IPv6Global;IPv6Local"

    ''' <summary>機器を加えて保存したときだけ True。キャンセルでは一覧は変わらない。</summary>
    Public Function Execute(ByVal parent As Form) As Boolean
        ' Set only when absent, so an address order already in the context is kept.
        If MainModule.MyApp.AppContext.GetValue("DeviceRegistAddressOrder") Is Nothing Then
            MainModule.MyApp.AppContext.SetValue("DeviceRegistAddressOrder", DEFAULT_ADDRESS_ORDER)
        End If
        Using wizard As New ImportDeviceWizard
            wizard.AppContext = MainModule.MyApp.AppContext
            ' The wizard gets the registered list so its pages can compare imported devices
            ' against it.
            wizard.RegistedDeviceList = MainModule.MyApp.DeviceList
            ' Any result other than OK returns before DeviceList is touched or saved.
            If wizard.ShowDialog(parent) <> DialogResult.OK Then
                Return False
            End If
            For Each device As Bean In wizard.ImportedDeviceList
                ' The key read from the file is replaced with the one from GetNewDevice before the
                ' device joins the list.
                device.SetValue("Key", MainModule.MyApp.GetNewDevice().GetValueAsString("Key"))
                MainModule.MyApp.DeviceList.Add(device)
            Next
        End Using
        ' Saved once, after all devices are added. This also happens when nothing was imported,
        ' and True is still returned.
        MainModule.MyApp.SaveDeviceList()
        Return True
    End Function

End Class

End Namespace
