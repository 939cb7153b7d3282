Imports System.Collections.Specialized
Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent

''' <summary>
''' テスト用のプラグイン (このテストアセンブリ自身を plugins\testplugin\plugin.xml で名指す)。
''' </summary>
Public Class TestPlugin
    Implements IPlugin

    ''' <summary>
    ''' Writes a manifest into the plugins folder that names this assembly and TestPlugin as the
    ''' plug-in class, with four extensions and a help entry, and deletes the folder again on
    ''' Uninstall. TestPlugin keeps in shared fields what the host passes to Init and
    ''' ConfirmSelectedDevice, and it hands out TestAction objects. TestAction records Init and
    ''' Execute, remembers its newest instance and reports its end through OnExitAction. Shared
    ''' fields outlive a test, so each test should read them only after its own calls.
    ''' </summary>
    Public Shared LastContext As Bean
    Public Shared LastSelected As StringCollection

    Public Shared Function Install() As String
        Dim folder = Path.Combine(CMyApp.GetPluginsFolder(), "testplugin")
        Directory.CreateDirectory(folder)
        ' The order of the extensions sets the ExtensionList and ActionList indexes that
        ' PluginTests reads, with the launcher first.
        File.WriteAllText(Path.Combine(folder, CMyApp.MANIFEST_FILE),
            "<plugin id='test' name='Test plug-in' version='1.2.3' assembly='../../001_DRADEVIObtpsdaCoreDeviceManager.Tests.dll' class='DeviceManager.Tests.TestPlugin'>" &
            "<extension id='ext.launch' point='launcher'><action id='Run' name='Run' icon='run.ico' shutdowncontrolexecute='true'/></extension>" &
            "<extension id='ext.option' point='optionsetting'><action id='Option' name='Option'/></extension>" &
            "<extension id='ext.version' point='versioninfo'><action id='Version' name='Version'/></extension>" &
            "<extension id='ext.import' point='devicelistimporthook' name='Old list'><hook id='hook1'/></extension>" &
            "<help name='Test help' file='test.chm'/></plugin>")
        Return folder
    End Function

    Public Shared Sub Uninstall()
        ' Deletes the whole plugins folder, not only testplugin, so any other plug-in placed there
        ' is removed as well.
        Directory.Delete(CMyApp.GetPluginsFolder(), True)
    End Sub

    Private Function Init(ByVal AppContext As Bean) As Boolean Implements IPlugin.Init
        LastContext = AppContext
        Return True
    End Function

    Private Function ConfirmSelectedDevice(ByVal extensionID As String, ByVal actionID As String, ByVal DeviceList As List(Of Bean), ByVal SelectedDeviceList As StringCollection) As Boolean Implements IPlugin.ConfirmSelectedDevice
        LastSelected = SelectedDeviceList
        Return True
    End Function

    Private Function GetAction(ByVal extensionID As String, ByVal actionID As String, ByVal DeviceList As List(Of Bean), ByVal SelectedDeviceList As StringCollection) As List(Of IAction) Implements IPlugin.GetAction
        ' Each call creates a new TestAction whose id joins the two ids, so ext.option and Option
        ' give ext.option/Option.
        Return New List(Of IAction) From {New TestAction With {.Id = extensionID & "/" & actionID}}
    End Function

    Private Function GetDeviceImportHook(ByVal extensionID As String, ByVal hookID As String) As IDeviceImportHook Implements IPlugin.GetDeviceImportHook
        ' This hook, the delete and target-device hooks and the registration panel all return
        ' Nothing; the plug-in provides none of them.
        Return Nothing
    End Function

    Private Function GetDeviceDeleteHook(ByVal extensionID As String, ByVal hookID As String) As IDeviceDeleteHook Implements IPlugin.GetDeviceDeleteHook
        Return Nothing
    End Function

    Private Function GetRegistDevicePanel(ByVal categoryName As String) As IDeviceRegistPanel Implements IPlugin.GetRegistDevicePanel
        Return Nothing
    End Function

    Private Function GetTargetDeviceHook(ByVal extensionID As String, ByVal hookID As String) As IIsTargetDeviceHook Implements IPlugin.GetTargetDeviceHook
        Return Nothing
    End Function

End Class

''' <summary>テスト用のアクション: Execute で記録し、Finish で終了を知らせる</summary>
Public Class TestAction
    Implements IAction

    ''' <summary>
    ''' Set by the constructor, so code can reach the action the host created most recently without
    ''' holding a reference to it.
    ''' </summary>
    Public Shared Last As TestAction
    ''' <summary>
    ''' Shared and True by default; setting it to False changes every later Execute result until it
    ''' is reset.
    ''' </summary>
    Public Shared ExecuteResult As Boolean = True
    Public Id As String
    Public Initialized As Boolean
    Public Executed As Boolean

    Public Event OnExitAction As EventHandler(Of DeviceAccessEventArgs) Implements IAction.OnExitAction
    Public Event OnDeviceAccess As EventHandler(Of DeviceAccessEventArgs) Implements IAction.OnDeviceAccess

    Public Sub New()
        Last = Me
    End Sub

    Public Function Init(ByVal AppContext As Bean, ByVal AccessInfo As Bean) As Boolean Implements IAction.Init
        Initialized = True
        Return True
    End Function

    Public Function Execute(ByVal parent As Form) As Boolean Implements IAction.Execute
        Executed = True
        Return ExecuteResult
    End Function

    Public Function ConfirmQuit() As Boolean Implements IAction.ConfirmQuit
        Return True
    End Function

    Public Sub Finish()
        ' True is the argument that AccessHistoryWindow.AddHistory lists as End in
        ' ToolWindowTests, while False is listed as Start.
        RaiseEvent OnExitAction(Me, New DeviceAccessEventArgs(True))
    End Sub

    ''' <summary>as a plug-in's window that closes: the end is told through OnExitAction</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Finish()
    End Sub

End Class
