Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent

Namespace plugin

''' <summary>
''' 実行中のプラグイン処理 (IAction) 一件。終了したら MyApp.RunningOperationList から外れて OnExitOperator を上げる。
''' </summary>
Public Class CPluginOperator

    ''' <summary>
    ''' The wrapped action; its two events are raised again by this operator with the operator as
    ''' sender.
    ''' </summary>
    Private m_Action As IAction

    Public Event OnExitOperator(ByVal sender As Object, ByVal e As DeviceAccessEventArgs)
    Public Event OnAccessEvent(ByVal sender As Object, ByVal e As DeviceAccessEventArgs)

    Public Sub New(ByVal action As IAction)
        m_Action = action
        ' The handlers are attached in the constructor, so the events are relayed from the moment
        ' the operator exists.
        AddHandler m_Action.OnExitAction, AddressOf onExitAction
        AddHandler m_Action.OnDeviceAccess, AddressOf onDeviceAccess
    End Sub

    Public Function InitAction(ByVal appContext As Bean, ByVal accessInfo As Bean) As Boolean
        ' Returns the plugin's own Init result unchanged.
        Return m_Action.Init(appContext, accessInfo)
    End Function

    Public Function ExecuteAction(ByVal owner As Form) As Boolean
        Return m_Action.Execute(owner)
    End Function

    ''' <summary>アプリケーションを終了してよいか</summary>
    Public Function ConfirmQuit() As Boolean
        Return m_Action.ConfirmQuit()
    End Function

    Public Sub DisposePlugin()
        m_Action.Dispose()
    End Sub

    Private Sub onExitAction(ByVal sender As Object, ByVal e As DeviceAccessEventArgs)
        ' The operator is removed before the event is raised, so OnExitOperator handlers already
        ' see the running list without it.
        MainModule.MyApp.RunningOperationList.Remove(Me)
        RaiseEvent OnExitOperator(Me, e)
    End Sub

    Private Sub onDeviceAccess(ByVal sender As Object, ByVal e As DeviceAccessEventArgs)
        ' Re-raised with Me as sender, so listeners can tell which operator the access came from.
        RaiseEvent OnAccessEvent(Me, e)
    End Sub

End Class

End Namespace
