Imports System.IO
Imports System.Xml.Linq
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace plugin.loader.proxyclass

''' <summary>
''' プラグインのマニフェスト (plugins\&lt;フォルダ&gt;\plugin.xml)。
''' &lt;plugin id name version assembly class&gt;
'''   &lt;extension id point name&gt; &lt;action id name icon shutdowncontrolexecute shutdowncontrolonaccess/&gt; &lt;hook id/&gt; &lt;/extension&gt;
'''   &lt;help name file/&gt;
''' &lt;/plugin&gt;
''' </summary>
Public Class CPluginManifest
    ''' <summary>
    ''' The plugin id, copied into each action's pluginid and set as "pluginid" in the plugin's
    ''' context.
    ''' </summary>
    Public id As String
    Public name As String
    Public version As String
    ''' <summary>プラグインのフォルダ (末尾に区切り文字付き)</summary>
    Public FullPath As String
    ''' <summary>アセンブリのファイル名 (FullPath からの相対)</summary>
    Public AssemblyFile As String
    ''' <summary>IPlugin を実装するクラスの完全名</summary>
    Public ClassName As String
    ''' <summary>
    ''' The lists start empty, so a manifest with no extension or help elements gives empty lists
    ''' rather than Nothing.
    ''' </summary>
    Public ExtensionList As New List(Of CExtension)
    Public HelpList As New List(Of CHelp)

    ''' <summary>マニフェストファイルを読む</summary>
    Public Shared Function Load(ByVal file As String) As CPluginManifest
        ' XElement.Load throws on a missing file or malformed XML; nothing here catches it.
        Dim root As XElement = XElement.Load(file)
        Dim ret As New CPluginManifest
        ' CStr of an XAttribute uses its string conversion, so a missing attribute gives Nothing
        ' rather than throwing.
        ret.id = CStr(root.Attribute("id"))
        ret.name = CStr(root.Attribute("name"))
        ret.version = CStr(root.Attribute("version"))
        ret.AssemblyFile = CStr(root.Attribute("assembly"))
        ret.ClassName = CStr(root.Attribute("class"))
        ' GetFullPath resolves a relative path against the current directory, and the separator is
        ' appended. For example, "C:\App\plugins\Foo\plugin.xml" gives "C:\App\plugins\Foo\".
        ret.FullPath = Path.GetDirectoryName(Path.GetFullPath(file)) & Path.DirectorySeparatorChar

        For Each e As XElement In root.Elements("extension")
            Dim ext As New CExtension
            ext.id = CStr(e.Attribute("id"))
            ext.point = CStr(e.Attribute("point"))
            ext.name = CStr(e.Attribute("name"))
            ' Back reference from each extension to the manifest that owns it.
            ext.ParentPlugin = ret
            ' Element returns only the first hook element, so later ones are ignored. Without one,
            ' hook stays Nothing.
            Dim h As XElement = e.Element("hook")
            If h IsNot Nothing Then
                ext.hook = New CHook
                ext.hook.id = CStr(h.Attribute("id"))
            End If
            For Each a As XElement In e.Elements("action")
                Dim act As New CAction
                act.id = CStr(a.Attribute("id"))
                act.name = CStr(a.Attribute("name"))
                act.icon = CStr(a.Attribute("icon"))
                ' Each action carries its plugin id, extension id and folder, so it can be used
                ' without its extension or manifest. GetActionOperator, for example, reads
                ' extensionid from it.
                act.pluginid = ret.id
                act.extensionid = ext.id
                act.PluginFolder = ret.FullPath
                ' A missing attribute defaults to "false". CBool accepts "true" or "false" in any
                ' case and numeric text; any other text throws InvalidCastException.
                act.IsShutdownControlExecute = CBool(If(CStr(a.Attribute("shutdowncontrolexecute")), "false"))
                act.IsShutdownControlOnAccess = CBool(If(CStr(a.Attribute("shutdowncontrolonaccess")), "false"))
                ext.ActionList.Add(act)
            Next
            ret.ExtensionList.Add(ext)
        Next

        For Each e As XElement In root.Elements("help")
            Dim help As New CHelp
            help.name = CStr(e.Attribute("name"))
            ' Help files are taken relative to the plugin folder; an absolute file attribute is
            ' kept as it is. A missing file attribute makes Path.Combine throw
            ' ArgumentNullException.
            help.FilePath = Path.Combine(ret.FullPath, CStr(e.Attribute("file")))
            ret.HelpList.Add(help)
        Next
        Return ret
    End Function
End Class

''' <summary>マニフェストの拡張点 (point: "launcher", "optionsetting", "versioninfo", "devicelistimporthook")</summary>
Public Class CExtension
    ''' <summary>
    ''' Constants for two of the point values, for comparison with point.
    ''' </summary>
    Public Const POINT_OPTIONSETTING As String = "optionsetting"
    Public Const POINT_VERSIONINFO As String = "versioninfo"
    Public id As String
    Public point As String
    Public name As String
    Public ParentPlugin As CPluginManifest
    Public hook As CHook
    Public ActionList As New List(Of CAction)
End Class

''' <summary>拡張点のフック</summary>
Public Class CHook
    Public id As String
End Class

''' <summary>プラグインのアクション</summary>
Public Class CAction
    Public id As String
    Public name As String
    Public icon As String
    Public pluginid As String
    Public extensionid As String
    ''' <summary>プラグインのフォルダ (末尾に区切り文字付き。icon はこれからの相対)</summary>
    Public PluginFolder As String
    ''' <summary>実行中はシャットダウンを抑止する</summary>
    Public IsShutdownControlExecute As Boolean
    ''' <summary>機器アクセス中はシャットダウンを抑止する</summary>
    Public IsShutdownControlOnAccess As Boolean

    ''' <summary>デバイスがこのアクションの対象か (デバイスがあれば対象)</summary>
    Public Function IsTarget(ByVal devices As List(Of Bean)) As Boolean
        ' Any non-empty list counts, whichever devices it holds; Nothing and an empty list give
        ' False.
        Return devices IsNot Nothing AndAlso devices.Count > 0
    End Function
End Class

''' <summary>プラグインのヘルプ</summary>
Public Class CHelp
    Public name As String
    ''' <summary>ヘルプファイルのフルパス</summary>
    Public FilePath As String
End Class

End Namespace
