Imports System.IO
Imports System.Management
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility

''' <summary>
''' Saves devices through a CMyApp whose settings live in a temporary folder, and reads them back
''' through DeviceListExporter.GetList, which answers only a caller that presents a key built from
''' the machine's network adapter. xUnit creates a new instance for each test, so the constructor
''' points XDG_CONFIG_HOME at a fresh folder and Dispose removes that folder.
''' </summary>
Public Class DeviceListExporterTests
    Implements IDisposable

    Private ReadOnly m_Root As String = Path.Combine(Path.GetTempPath(), "dm002tests-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' デバイスマネージャーの保存先 (ApplicationData = XDG_CONFIG_HOME) を一時フォルダにする
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", m_Root)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(m_Root) Then Directory.Delete(m_Root, True)
    End Sub

    ''' <summary>フォントダウンロードユーティリティ(RegDeviceForm)と同じ方法で作るキー</summary>
    Private Shared Function CallerKey() As String
        ' The list is keyed by adapter Index, so GetByIndex(0) takes the IP-enabled adapter with
        ' the lowest index; with no such adapter it throws ArgumentOutOfRangeException.
        Dim nics As New SortedList
        For Each mo As ManagementObject In New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE MACAddress is not null").Get()
            If Convert.ToBoolean(mo.GetPropertyValue("IPEnabled")) Then nics.Add(Convert.ToInt32(mo.GetPropertyValue("Index")), mo.GetPropertyValue("MacAddress"))
        Next
        Dim m() As String = CStr(nics.GetByIndex(0)).Split(":"c)
        ' Each pair of bytes is swapped, then the key is doubled and upper-cased:
        ' 00:11:22:33:44:55 gives 110033225544110033225544.
        Dim key As String = m(1) & m(0) & m(3) & m(2) & m(5) & m(4)
        Return (key & key).ToUpper()
    End Function

    <Fact>
    Public Sub GetListReturnsTheDevicesTheDeviceManagerSaved()
        Dim app As New CMyApp
        app.InitMyApplication()
        Dim device = app.GetNewDevice()
        device.SetValue("HostAddress", "127.0.0.1")
        device.SetValue("RegistrationName", "printer 1")
        device.SetValue("MacAddress", "00:11:22:33:44:55")
        device.SetValue("AdministratorPassword", "admin")
        device.SetValue("IsAdminPasswordSaved", True)
        ' The port strings carry a leading space, and the exporter returns them as the integers
        ' 50001 and 161.
        device.GetValueAsBean("OpenAPI").SetValue("OpenApiPort", " 50001")
        device.GetValueAsBean("OpenAPI").SetValue("OpenApiLoginName", "user")
        device.GetValueAsBean("SNMP").SetValue("SnmpReadCommunityName", "public")
        device.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", " 161")
        app.DeviceList.Add(device)
        app.DeviceList.Add(app.GetNewDevice())
        app.SaveDeviceList()

        Dim list = New DeviceListExporter().GetList(CallerKey())
        Assert.Equal(2, list.Count)
        Dim first As Hashtable = list(0)
        Assert.Equal("127.0.0.1", first("HostAddress"))
        Assert.Equal("printer 1", first("RegistrationName"))
        Assert.Equal("00:11:22:33:44:55", first("MacAddress"))
        Assert.Equal("admin", first("AdministratorPassword"))
        Assert.Equal(True, first("IsAdminPasswordSaved"))
        Assert.Equal(50001, first("OpenApiPort"))
        Assert.Equal("user", first("OpenApiLoginName"))
        Assert.Equal("public", first("SnmpReadCommunityName"))
        ' The SNMP port comes back under the key SnmpV3UdpPort.
        Assert.Equal(161, first("SnmpV3UdpPort"))
    End Sub

    <Fact>
    Public Sub GetListRefusesAWrongEmptyOrMissingKey()
        Dim exporter As New DeviceListExporter()
        ' A lower-cased key, an empty string and Nothing are all rejected with the same exception.
        Assert.Throws(Of IllegalAccessException)(Function() exporter.GetList(CallerKey().ToLower()))
        Assert.Throws(Of IllegalAccessException)(Function() exporter.GetList(""))
        Assert.Throws(Of IllegalAccessException)(Function() exporter.GetList(Nothing))
    End Sub

End Class
