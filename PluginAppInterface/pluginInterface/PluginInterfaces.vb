Imports System.Collections.Specialized
Imports System.Windows.Forms
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent

Namespace DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface

''' <summary>
''' プラグインの入口。マニフェストの class で名前を挙げたクラスが実装し、ホストは CPluginFactory 経由で呼ぶ。
''' </summary>
Public Interface IPlugin
    ''' <summary>アプリケーションコンテキスト ("pluginid", "PluginFolder" 入り) を受け取る。GetAction より先に呼ばれる。</summary>
    Function Init(ByVal AppContext As Bean) As Boolean
    ''' <summary>GetAction の直前に、対象のデバイス一覧と選択されたデバイスのキーを知らせる。</summary>
    Function ConfirmSelectedDevice(ByVal extensionID As String, ByVal actionID As String, _
                                   ByVal DeviceList As List(Of Bean), ByVal SelectedDeviceList As StringCollection) As Boolean
    ''' <summary>アクションを作る。該当が無ければ空のリスト。</summary>
    Function GetAction(ByVal extensionID As String, ByVal actionID As String, _
                       ByVal DeviceList As List(Of Bean), ByVal SelectedDeviceList As StringCollection) As List(Of IAction)
    ''' <summary>
    ''' The hook types returned here and by GetTargetDeviceHook declare no members, so a caller can
    ''' do nothing with the result beyond checking it for Nothing.
    ''' </summary>
    Function GetDeviceDeleteHook(ByVal extensionID As String, ByVal hookID As String) As IDeviceDeleteHook
    Function GetDeviceImportHook(ByVal extensionID As String, ByVal hookID As String) As IDeviceImportHook
    ''' <summary>
    ''' In the tests, the panel a plugin returns here is shown as an extra tab of the device edit
    ''' dialog, titled with the name from the plugin's manifest.
    ''' </summary>
    Function GetRegistDevicePanel(ByVal categoryName As String) As IDeviceRegistPanel
    Function GetTargetDeviceHook(ByVal extensionID As String, ByVal hookID As String) As IIsTargetDeviceHook
End Interface

''' <summary>
''' プラグインの処理一件。ホストは CPluginOperator で包み、Init → Execute の順に呼ぶ。
''' 終わったら OnExitAction を、機器アクセスの開始/終了では OnDeviceAccess を上げる。
''' </summary>
Public Interface IAction
    Inherits IDisposable
    ''' <summary>アプリケーションコンテキストとアクセス情報を受け取る。False なら実行しない。</summary>
    Function Init(ByVal AppContext As Bean, ByVal AccessInfo As Bean) As Boolean
    ''' <summary>処理を始める。False は開始できなかったことを示す。</summary>
    Function Execute(ByVal parent As Form) As Boolean
    ''' <summary>ホスト終了の可否。False ならホストは終了しない。</summary>
    Function ConfirmQuit() As Boolean
    ''' <summary>処理が終わった (IsEnd = True)</summary>
    Event OnExitAction As EventHandler(Of DeviceAccessEventArgs)
    ''' <summary>機器アクセスの開始 (IsEnd = False) と終了 (IsEnd = True)</summary>
    Event OnDeviceAccess As EventHandler(Of DeviceAccessEventArgs)
End Interface

''' <summary>旧バージョンのデバイス一覧を取り込むフック</summary>
Public Interface IDeviceImportHook
    ''' <summary>
    ''' Devices cross this interface as Bean objects, the container the host's own device list uses,
    ''' so the hook works with the same named values.
    ''' </summary>
    Function Init(ByVal AppContext As Bean, ByVal NewDeviceSeed As Bean) As Boolean
    Function GetOldVersionDeviceList() As List(Of Bean)
    Function NotifyRegisteredDevice(ByVal RegistedDeviceList As List(Of Bean)) As Boolean
End Interface

''' <summary>デバイス削除のフック (ホストはまだ呼ばない)</summary>
Public Interface IDeviceDeleteHook
End Interface

''' <summary>対象デバイス判定のフック (ホストはまだ呼ばない)</summary>
Public Interface IIsTargetDeviceHook
End Interface

''' <summary>デバイス登録ダイアログのタブページ</summary>
Public Interface IDeviceRegistPanel
    ''' <summary>
    ''' The target is a device Bean; what the panel shows comes from it, and UpdateTargetData writes
    ''' edits into the Bean it is given.
    ''' </summary>
    Sub SetTargetData(ByVal target As Bean)
    ''' <summary>入力を target に書き戻す。入力エラーなら False。</summary>
    Function UpdateTargetData(ByVal target As Bean, ByVal isClosing As Boolean) As Boolean
    Function GetErrorMessage() As String
    Function GetErrorControl() As Control
End Interface

End Namespace

Namespace DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent

''' <summary>プラグインの機器アクセス/終了の通知</summary>
Public Class DeviceAccessEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Set only in the constructor, so one instance reports a single state and can be shared by
    ''' several handlers.
    ''' </summary>
    Private m_IsEnd As Boolean

    ''' <summary>
    ''' The same args class serves both IAction events: OnExitAction is raised with True,
    ''' OnDeviceAccess with False at the start and True at the end.
    ''' </summary>
    Public Sub New(ByVal isEnd As Boolean)
        m_IsEnd = isEnd
    End Sub

    ''' <summary>True = 終了, False = 開始</summary>
    Public ReadOnly Property IsEnd() As Boolean
        Get
            Return m_IsEnd
        End Get
    End Property
End Class

End Namespace
