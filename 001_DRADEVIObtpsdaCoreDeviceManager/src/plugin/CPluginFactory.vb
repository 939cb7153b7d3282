Imports System.IO
Imports System.Reflection
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace plugin

''' <summary>
''' プラグイン一つ分の窓口。アセンブリを読み込んで IPlugin を生成し、ホストの呼び出しを IPlugin に渡す。
''' </summary>
Public Class CPluginFactory

    ''' <summary>
    ''' The manifest supplies the plugin id, its folder, the assembly file and the class name.
    ''' </summary>
    Private m_Manifest As CPluginManifest
    Private m_Plugin As IPlugin

    Public Sub New(ByVal manifest As CPluginManifest)
        m_Manifest = manifest
        ' The assembly is loaded from the plugin's own folder. Path.Combine works whether or not
        ' FullPath ends with a separator.
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(manifest.FullPath, manifest.AssemblyFile))
        ' throwOnError True makes GetType throw when the class is not found, and nonPublic True
        ' allows a non-public parameterless constructor. The CType fails if the class does not
        ' implement IPlugin. Any of these exceptions leaves the constructor.
        m_Plugin = CType(Activator.CreateInstance(asm.GetType(manifest.ClassName, True), True), IPlugin)
    End Sub

    ''' <summary>生成した IPlugin</summary>
    Public ReadOnly Property Plugin() As IPlugin
        Get
            Return m_Plugin
        End Get
    End Property

    ''' <summary>コンテキストの写しに pluginid と PluginFolder を入れてプラグインを初期化する</summary>
    Public Function InitPlugin(ByVal appContext As Bean) As Boolean
        ' pluginid and PluginFolder are set on the result of Copy, not on appContext itself.
        Dim context As Bean = appContext.Copy()
        context.SetValue("pluginid", m_Manifest.id)
        context.SetValue("PluginFolder", m_Manifest.FullPath)
        Return m_Plugin.Init(context)
    End Function

    ''' <summary>ランチャーからのアクション: 選択を知らせてアクションを取り、オペレーターで包む</summary>
    Public Function GetActionOperator(ByVal owner As Form, ByVal action As CAction, ByVal devices As List(Of Bean), _
                                      ByVal selected As Specialized.StringCollection) As List(Of CPluginOperator)
        ' Nothing means the plugin refused the selection. That is passed on as Nothing, which
        ' callers can tell apart from an empty list.
        Dim actions As List(Of IAction) = getActions(action.extensionid, action.id, devices, selected)
        If actions Is Nothing Then
            Return Nothing
        End If
        Dim ret As New List(Of CPluginOperator)
        For Each act As IAction In actions
            ' The operators are returned without calling Init on their actions; that is left to
            ' the caller through InitAction.
            ret.Add(New CPluginOperator(act))
        Next
        Return ret
    End Function

    ''' <summary>オプション設定/バージョン詳細のアクション: 初期化済みの最初のアクション (無ければ Nothing)</summary>
    Public Function GetOptionSettingAction(ByVal extensionId As String, ByVal actionId As String, ByVal devices As List(Of Bean), _
                                           ByVal selected As Specialized.StringCollection) As IAction
        Dim actions As List(Of IAction) = getActions(extensionId, actionId, devices, selected)
        ' A refusal and an empty action list both give Nothing.
        If actions Is Nothing OrElse actions.Count = 0 Then
            Return Nothing
        End If
        ' Only the first action is used. It is initialized here with the application context and
        ' access info, and a failed Init gives Nothing.
        If Not actions(0).Init(MainModule.MyApp.AppContext, MainModule.MyApp.GetAccessInfoBean()) Then
            Return Nothing
        End If
        Return actions(0)
    End Function

    ''' <summary>旧バージョン取り込みフック</summary>
    Public Function GetImportDeviceHook(ByVal extensionId As String, ByVal hookId As String) As IDeviceImportHook
        ' The extension and hook ids are passed straight to the plugin.
        Return m_Plugin.GetDeviceImportHook(extensionId, hookId)
    End Function

    Private Function getActions(ByVal extensionId As String, ByVal actionId As String, ByVal devices As List(Of Bean), _
                                ByVal selected As Specialized.StringCollection) As List(Of IAction)
        ' ConfirmSelectedDevice always runs before GetAction, so the plugin can refuse the
        ' selection before any action is created.
        If Not m_Plugin.ConfirmSelectedDevice(extensionId, actionId, devices, selected) Then
            Return Nothing
        End If
        Return m_Plugin.GetAction(extensionId, actionId, devices, selected)
    End Function

End Class

End Namespace
