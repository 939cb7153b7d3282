Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace UI.UIEvent

''' <summary>
''' ランチャーからの処理の起動: 起動するアクションと選択されたデバイスのキー
''' </summary>
Public Class CLaunchEvent
    Inherits EventArgs

    ''' <summary>
    ''' The launcher action to start, stored exactly as it was given to the constructor.
    ''' </summary>
    Private m_Action As CAction
    Private m_SelectedDeviceList As Specialized.StringCollection

    ''' <summary>
    ''' Both arguments are stored without a null check. The collection is kept by reference, so
    ''' later changes the caller makes to it show through SelectedDeviceList.
    ''' </summary>
    Public Sub New(ByVal action As CAction, ByVal selectedDeviceList As Specialized.StringCollection)
        m_Action = action
        m_SelectedDeviceList = selectedDeviceList
    End Sub

    Public ReadOnly Property Action() As CAction
        Get
            Return m_Action
        End Get
    End Property

    ''' <summary>選択されたデバイスの Key</summary>
    Public ReadOnly Property SelectedDeviceList() As Specialized.StringCollection
        Get
            Return m_SelectedDeviceList
        End Get
    End Property

End Class

End Namespace
