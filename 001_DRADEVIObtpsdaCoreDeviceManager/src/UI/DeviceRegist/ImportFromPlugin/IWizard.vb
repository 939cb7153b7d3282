Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.ImportFromPlugin

''' <summary>旧バージョン取り込みウィザード: コンテキスト、プラグインが渡した旧バージョンの機器、ページ間で引き継ぐ機器</summary>
Public Interface IWizard
    Property AppContext() As Bean
    ''' <summary>
    ''' OldAppDeviceList is what the first page's Reflesh lists the first time that page is shown.
    ''' </summary>
    Property OldAppDeviceList() As List(Of Bean)
    Property ImportedDeviceList() As List(Of Bean)
End Interface

End Namespace
