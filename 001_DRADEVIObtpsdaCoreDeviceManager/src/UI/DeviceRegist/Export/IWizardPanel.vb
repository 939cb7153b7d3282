Namespace UI.DeviceRegist.Export

''' <summary>
''' エクスポートウィザードのページ。ExportDeviceWizard はページを出す前に値を渡し、
''' 替える前に (進むときは Validate が True のときだけ) 値を読み戻す。
''' </summary>
Public Interface IWizardPanel
    ''' <summary>このページの入力を確かめる。False ならページは進まない。</summary>
    Function Validate() As Boolean
    Property Filename() As String
    Property SelectedDeviceKeyList() As Specialized.StringCollection
    Property Password() As String
    Property RegisteredDeviceList() As List(Of DataContainer.BeanDefine.Bean)
End Interface

End Namespace
