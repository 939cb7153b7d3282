Imports System.IO
Imports System.Xml.Linq
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace AppUtility

''' <summary>
''' アプリケーションオブジェクト。
''' アプリケーションコンテキスト、登録デバイス一覧、グループ、画面保護設定、プラグインを保持する。
''' 保存先はユーザーのアプリケーションデータ下の CoreDocumentFolder
''' (%APPDATA%\DRADEVIO\DeviceManager: AppContext.xml, DeviceList.xml, RegistGroupList.xml)。
''' プラグインはプログラムと同じフォルダの plugins\&lt;各プラグイン&gt;\plugin.xml から読む。
''' </summary>
Public Class CMyApp

    Public Enum StartupWindowStyleEnum
        Normal
        Maximized
        Minimized
        Tray
    End Enum

    Public Const APPCONTEXT_FILE As String = "AppContext.xml"
    Public Const DEVICELIST_FILE As String = "DeviceList.xml"
    Public Const MANIFEST_FILE As String = "plugin.xml"

    ''' <summary>
    ''' This starts as an empty Bean and is replaced by InitMyApplication.
    ''' </summary>
    Private m_AppContext As New Bean
    Private m_DeviceList As New List(Of Bean)
    Private m_RegistGroupList As AppOption.RegistGroup.CRegistGroupList
    Private m_AutoProtectSetting As AppOption.AutoProtect.CProtectSetting
    Private m_IsFirstLaunch As Boolean
    Private m_IsResident As Boolean
    Private m_StartupWindowStyle As StartupWindowStyleEnum = StartupWindowStyleEnum.Normal
    Private m_Info As New ApplicationServices.AssemblyInfo(GetType(CMyApp).Assembly)
    Private m_RunningOperationList As New List(Of CPluginOperator)
    Private m_ManifestList As New List(Of CPluginManifest)
    Private m_HelpManifestList As New List(Of CHelp)
    Private m_OptionSettingActionList As New List(Of CAction)
    Private m_VersionInfoActionManifest As New List(Of CAction)
    ''' <summary>
    ''' Cache of plugin factories keyed by plugin id; GetPluginFactory fills it on demand and
    ''' loadPluginManifests clears it, so each plugin is created and initialized at most once per
    ''' manifest load.
    ''' </summary>
    Private m_Factories As New Dictionary(Of String, CPluginFactory)

    ''' <summary>
    ''' 設定を保存するフォルダ (ユーザーのアプリケーションデータ\DRADEVIO\DeviceManager)
    ''' </summary>
    Public Shared Function GetCoreDocumentFolder() As String
        ' The folder sits under the roaming ApplicationData folder, so each Windows user has a
        ' separate set of files.
        Return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DRADEVIO"), "DeviceManager")
    End Function

    ''' <summary>プラグインのフォルダ (プログラムと同じフォルダの plugins)</summary>
    Public Shared Function GetPluginsFolder() As String
        ' The path comes from the assembly's own location, not from the current directory, so the
        ' plugins are found however the program is started.
        Return Path.Combine(Path.GetDirectoryName(GetType(CMyApp).Assembly.Location), "plugins")
    End Function

    ''' <summary>
    ''' アプリケーションの初期化: コンテキスト、デバイス一覧、グループ、画面保護設定、プラグインマニフェストを読む
    ''' </summary>
    Public Sub InitMyApplication()
        Dim folder As String = GetCoreDocumentFolder()
        ' CreateDirectory does nothing when the folder already exists, so the later Save calls can
        ' count on the folder being there.
        Directory.CreateDirectory(folder)

        Dim contextFile As String = Path.Combine(folder, APPCONTEXT_FILE)
        ' First launch depends only on whether AppContext.xml is missing; a missing DeviceList.xml
        ' or RegistGroupList.xml does not count.
        m_IsFirstLaunch = Not File.Exists(contextFile)
        If m_IsFirstLaunch Then
            m_AppContext = New Bean
        Else
            m_AppContext = Bean.FromXml(XElement.Load(contextFile))
        End If
        ' CoreDocumentFolder is written into the context on every start, so it always holds this
        ' user's folder, even when the saved file had another value.
        m_AppContext.SetValue("CoreDocumentFolder", folder)

        ' The list is reset before loading, so calling InitMyApplication again does not add
        ' duplicate devices.
        m_DeviceList = New List(Of Bean)
        Dim listFile As String = Path.Combine(folder, DEVICELIST_FILE)
        If File.Exists(listFile) Then
            For Each e As XElement In XElement.Load(listFile).Elements("Bean")
                m_DeviceList.Add(Bean.FromXml(e))
            Next
        End If

        ' Order matters here: ReloadAutoProtectSetting reads m_AppContext, so the context must be
        ' loaded before it runs.
        m_RegistGroupList = AppOption.RegistGroup.CRegistGroupList.Load(folder)
        ReloadAutoProtectSetting()
        loadPluginManifests()

        ' 終了時にコンテキストを保存する (画面位置などは終了処理でコンテキストに入る)
        RemoveHandler Application.ApplicationExit, AddressOf onApplicationExit
        AddHandler Application.ApplicationExit, AddressOf onApplicationExit
    End Sub

    Private Sub onApplicationExit(ByVal sender As Object, ByVal e As EventArgs)
        SaveAppContext()
    End Sub

    ''' <summary>コンテキストを AppContext.xml に保存する</summary>
    Public Sub SaveAppContext()
        ' The folder path is computed again instead of being read from the context, and the file
        ' is overwritten in full.
        m_AppContext.ToXml().Save(Path.Combine(GetCoreDocumentFolder(), APPCONTEXT_FILE))
    End Sub

    ''' <summary>
    ''' 登録デバイス一覧を DeviceList.xml に保存する。
    ''' 形式: &lt;DeviceList&gt; の下にデバイスごとの &lt;Bean&gt; (Bean.ToXml)。
    ''' </summary>
    Public Sub SaveDeviceList()
        Dim root As New XElement("DeviceList")
        For Each device As Bean In m_DeviceList
            root.Add(device.ToXml())
        Next
        ' Callers change DeviceList in place and then call this method; the whole file is
        ' rewritten, so removed devices disappear from it.
        root.Save(Path.Combine(GetCoreDocumentFolder(), DEVICELIST_FILE))
    End Sub

    ''' <summary>新しいデバイス: 新しい Key と空の SNMP, OpenAPI を持つ</summary>
    Public Function GetNewDevice() As Bean
        Dim device As New Bean
        ' Format N gives a 32-digit hex GUID without hyphens; this Key is the device key that
        ' CDeviceLockManager locks on.
        device.SetValue("Key", Guid.NewGuid().ToString("N"))
        device.SetValue("SNMP", New Bean)
        device.SetValue("OpenAPI", New Bean)
        Return device
    End Function

    ''' <summary>プラグインへ渡すアクセス情報 (処理ごとに新しいもの)</summary>
    Public Function GetAccessInfoBean() As Bean
        Dim info As New Bean
        ' Format s is the sortable ISO 8601 pattern in local time, with no time-zone offset.
        info.SetValue("StartDatetime", DateTime.Now.ToString("s"))
        Return info
    End Function

    ''' <summary>画面保護設定をコンテキストから読み直す</summary>
    Public Sub ReloadAutoProtectSetting()
        ' A new object replaces the old one, so code that still holds the previous CProtectSetting
        ' keeps its old values.
        m_AutoProtectSetting = New AppOption.AutoProtect.CProtectSetting(m_AppContext)
    End Sub

    ''' <summary>コンテキストを保存し、読み込み済みの各プラグインに知らせる</summary>
    Public Sub NotifyChangeAppContext()
        ' Only factories that already exist are re-initialized with the context; plugins not yet
        ' loaded get the current context when GetPluginFactory first creates them.
        SaveAppContext()
        For Each factory As CPluginFactory In m_Factories.Values
            factory.InitPlugin(m_AppContext)
        Next
    End Sub

    ''' <summary>
    ''' プラグインのファクトリーを返す。初回はアセンブリを読み込んで IPlugin を生成し Init する。
    ''' </summary>
    Public Function GetPluginFactory(ByVal pluginid As String) As CPluginFactory
        Dim factory As CPluginFactory = Nothing
        ' A cached factory is returned without being initialized again.
        If m_Factories.TryGetValue(pluginid, factory) Then
            Return factory
        End If
        ' The first manifest with a matching id wins; an unknown id returns Nothing and adds
        ' nothing to the cache.
        For Each manifest As CPluginManifest In m_ManifestList
            If manifest.id = pluginid Then
                factory = New CPluginFactory(manifest)
                factory.InitPlugin(m_AppContext)
                m_Factories(pluginid) = factory
                Return factory
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>plugins フォルダの各サブフォルダから plugin.xml を読む</summary>
    Private Sub loadPluginManifests()
        ' All lists and the factory cache are cleared together, so they always match the manifests
        ' read below; factories created earlier are dropped.
        m_ManifestList.Clear()
        m_HelpManifestList.Clear()
        m_OptionSettingActionList.Clear()
        m_VersionInfoActionManifest.Clear()
        m_Factories.Clear()

        Dim folder As String = GetPluginsFolder()
        ' Without a plugins folder, every manifest, help and action list stays empty.
        If Not Directory.Exists(folder) Then
            Return
        End If
        Dim dirs As String() = Directory.GetDirectories(folder)
        ' The ordinal sort makes the order of plugins, and so of their help and action entries,
        ' independent of the order the file system returns folders in.
        Array.Sort(dirs, StringComparer.Ordinal)
        For Each dir As String In dirs
            Dim file As String = Path.Combine(dir, MANIFEST_FILE)
            ' Subfolders without plugin.xml are skipped; CPluginManifest.Load is not inside a Try
            ' here, so any exception it raises ends the whole scan.
            If Not IO.File.Exists(file) Then
                Continue For
            End If
            Dim manifest As CPluginManifest = CPluginManifest.Load(file)
            m_ManifestList.Add(manifest)
            m_HelpManifestList.AddRange(manifest.HelpList)
            For Each ext As CExtension In manifest.ExtensionList
                ' Calling Equals on the constant returns False for a Nothing point instead of
                ' throwing; extensions with any other point are ignored.
                If CExtension.POINT_OPTIONSETTING.Equals(ext.point) Then
                    m_OptionSettingActionList.AddRange(ext.ActionList)
                ElseIf CExtension.POINT_VERSIONINFO.Equals(ext.point) Then
                    m_VersionInfoActionManifest.AddRange(ext.ActionList)
                End If
            Next
        Next
    End Sub

#Region " プロパティ "

    Public ReadOnly Property AppContext() As Bean
        Get
            Return m_AppContext
        End Get
    End Property

    ''' <summary>登録デバイス一覧 (そのまま変更して SaveDeviceList で保存する)</summary>
    Public ReadOnly Property DeviceList() As List(Of Bean)
        Get
            Return m_DeviceList
        End Get
    End Property

    ''' <summary>グループ一覧。設定すると保存する。</summary>
    Public Property RegistGroupList() As AppOption.RegistGroup.CRegistGroupList
        Get
            Return m_RegistGroupList
        End Get
        Set(ByVal value As AppOption.RegistGroup.CRegistGroupList)
            m_RegistGroupList = value
            ' Assigning saves at once to the path stored by that list's Load, so the value must be
            ' a list that came from CRegistGroupList.Load.
            m_RegistGroupList.Save()
        End Set
    End Property

    Public ReadOnly Property AutoProtectSetting() As AppOption.AutoProtect.CProtectSetting
        Get
            Return m_AutoProtectSetting
        End Get
    End Property

    ''' <summary>コンテキストが保存されていなかった (初回起動)</summary>
    Public ReadOnly Property IsFirstLaunch() As Boolean
        Get
            Return m_IsFirstLaunch
        End Get
    End Property

    ''' <summary>常駐モード (閉じるときに通知領域へ残るか確認する)</summary>
    Public Property IsResident() As Boolean
        Get
            Return m_IsResident
        End Get
        Set(ByVal value As Boolean)
            m_IsResident = value
        End Set
    End Property

    Public Property StartupWindowStyle() As StartupWindowStyleEnum
        Get
            Return m_StartupWindowStyle
        End Get
        Set(ByVal value As StartupWindowStyleEnum)
            m_StartupWindowStyle = value
        End Set
    End Property

    ''' <summary>アセンブリ情報 (Title, AssemblyName, Version, Copyright)</summary>
    Public ReadOnly Property Info() As ApplicationServices.AssemblyInfo
        Get
            Return m_Info
        End Get
    End Property

    ''' <summary>実行中のプラグインオペレーター (終了したものは CPluginOperator が取り除く)</summary>
    Public ReadOnly Property RunningOperationList() As List(Of CPluginOperator)
        Get
            Return m_RunningOperationList
        End Get
    End Property

    Public ReadOnly Property ManifestList() As List(Of CPluginManifest)
        Get
            Return m_ManifestList
        End Get
    End Property

    Public ReadOnly Property HelpManifestList() As List(Of CHelp)
        Get
            Return m_HelpManifestList
        End Get
    End Property

    ''' <summary>ツール›オプションに並べるアクション (point="optionsetting")</summary>
    Public ReadOnly Property OptionSettingActionList() As List(Of CAction)
        Get
            Return m_OptionSettingActionList
        End Get
    End Property

    ''' <summary>プラグインのバージョン詳細アクション (point="versioninfo")</summary>
    Public ReadOnly Property VersionInfoActionManifest() As List(Of CAction)
        Get
            Return m_VersionInfoActionManifest
        End Get
    End Property

#End Region

End Class

End Namespace
