Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.ImportFromPlugin

''' <summary>旧バージョン取り込みウィザードのページ</summary>
Public Interface IWizardPanel
    ''' <summary>このページで選ばれた (次のページへ渡す) 機器</summary>
    Property ImportedDeviceList() As List(Of Bean)
    ''' <summary>ページを表示するたびにウィザードが呼ぶ</summary>
    Sub Reflesh()
End Interface

End Namespace
