Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel
Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.Utility

''' <summary>
''' The search settings file, in a temp folder. The default settings hold this machine's address;
''' no test searches with them.
''' </summary>
Public Class SettingManagerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own GUID-named folder,
    ''' which Dispose deletes with its contents.
    ''' </summary>
    Private ReadOnly m_Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "003-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_Local As New NetworkUtility

    Public Sub New()
        IO.Directory.CreateDirectory(m_Folder)
        ' Fills MyIpAddress and SubnetMask, the values the default setting is checked against.
        m_Local.GetLocalGatewayAndSubnet()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(m_Folder, True)
    End Sub

    Private Shared Function Text(ByVal table As Hashtable) As String
        Return String.Join(";", table.Keys.Cast(Of String)().OrderBy(Function(k) k).Select(Function(k) k & "=" & Convert.ToString(table(k))))
    End Function

    Private Function LocalIsIPv4() As Boolean
        Dim nErr As CheckUtl.EChkErrorCode
        ' The default-setting checks run only when chkIPAddress accepts the local address; file
        ' creation and the reload are checked either way.
        Return CheckUtl.chkIPAddress(m_Local.MyIpAddress, nErr)
    End Function

    <Fact>
    Public Sub InitCreatesTheDefaultSettingThenLoadsWhatSaveWrote()
        Dim path = IO.Path.Combine(m_Folder, "searchsetting.bin")
        Dim manager As New CSnmpSettingManager(path)
        ' The settings file does not exist yet, so Init writes it.
        manager.Init()
        Assert.True(IO.File.Exists(path))
        If LocalIsIPv4() Then
            Assert.Equal(1, manager.SettingList.Count)
            Assert.Equal(CSnmpSettingManager.MODE_IPV4BROADCAST, manager.SettingList(0)(CSnmpSettingManager.KEY_MODE))
            Assert.Equal(m_Local.MyIpAddress, manager.SettingList(0)(CSnmpSettingManager.KEY_IP))
            Assert.Equal(m_Local.SubnetMask, manager.SettingList(0)(CSnmpSettingManager.KEY_SUBNETMASK))
        End If

        ' Save writes the list as it stands; Init of the next run loads it instead of the default.
        Dim unicast = manager.CreateInstance(CSnmpSettingManager.SearchModeEnum.Ipv4Unitcast)
        unicast(CSnmpSettingManager.KEY_IP) = "127.0.0.1"
        unicast(CSnmpSettingManager.KEY_SUBNETMASK) = "127.0.0.9"
        unicast(CSnmpSettingManager.KEY_COMMUNITY) = "private"
        manager.SettingList.Add(unicast)
        manager.Save()

        ' A second manager on the same path loads the saved file rather than building a default.
        Dim loaded As New CSnmpSettingManager(path)
        loaded.Init()
        ' Comparing the flattened sequences checks count, order and every key and value of each
        ' setting.
        Assert.Equal(manager.SettingList.Select(AddressOf Text), loaded.SettingList.Select(AddressOf Text))
    End Sub

End Class
