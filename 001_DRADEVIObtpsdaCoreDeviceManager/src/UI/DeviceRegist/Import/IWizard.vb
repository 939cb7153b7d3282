Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.Import

''' <summary>インポートウィザード: ページが読むコンテキストと、ページ間で引き継ぐ機器の一覧</summary>
Public Interface IWizard
    ''' <summary>
    ''' AppContext is the application's context; ImportedDeviceList carries chosen devices between
    ''' pages.
    ''' </summary>
    Property AppContext() As Bean
    Property ImportedDeviceList() As List(Of Bean)
End Interface

End Namespace
