Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.NetworkSetup

''' <summary>ネットワーク設定ダイアログに埋め込むページ</summary>
Public Interface SettingDialogExPanelInterface
    ''' <summary>入力を確かめ、編集したデバイス情報を device に返す。入力エラーなら False。</summary>
    Function UpdateData(ByRef device As Bean) As Boolean
    ''' <summary>デバイス情報を表示する</summary>
    Sub UpdateUI(ByVal device As Bean)
    Function GetErrorControl() As Control
    Function GetErrorMessage() As String
    ''' <summary>項目名 ("sysName", "sysLocation", "Subnet", "Gateway", "BootProtocl", "IPv4") の入力欄</summary>
    Function GetControl(ByVal itemName As String) As Control
End Interface

End Namespace
