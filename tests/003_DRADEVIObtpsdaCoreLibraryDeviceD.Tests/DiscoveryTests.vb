Imports System.Collections.Concurrent
Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel
Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.SNMP

''' <summary>
''' Discovery and MIB reads against the stand-in printer's SNMP agent on 127.0.0.1 (unicast only).
''' </summary>
Public Class DiscoveryTests
    Private Const OID_SYSDESCR As String = "1.3.6.1.2.1.1.1.0"
    Private Const OID_OAPURI As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.8.1.1.5.1"
    Private Const OID_OAPSSLURI As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.8.1.1.6.1"
    Private Const STANDIN_MAC As String = "02:00:00:00:00:01"

    Private Shared Function Unicast(ByVal first As String, ByVal last As String, ByVal port As Integer, ByVal community As String) As CSnmpSearchSetting
        Dim setting As New CSnmpSearchSetting
        setting.SearchMode = CSnmpSettingManager.SearchModeEnum.Ipv4Unitcast
        setting.IpAddress = first
        setting.SubnetMask = last
        setting.Port = port
        setting.CommunityName = community
        Return setting
    End Function

    ''' <summary>A search with its events gathered as they come (from worker threads).</summary>
    Private Class Search
        Public ReadOnly Discover As CDeviceDiscover
        Public ReadOnly Events As New ConcurrentQueue(Of DeviceDiscoverEventArgs)
        Public ReadOnly Statuses As New ConcurrentQueue(Of String)

        Public Sub New(ByVal timeout As Integer, ByVal ParamArray settings() As CSnmpSearchSetting)
            Discover = New CDeviceDiscover(settings.ToList())
            Discover.BroadcastTimeout = timeout
            ' The handlers only enqueue, and the queue keeps arrival order, so index 0 is the
            ' first event raised.
            AddHandler Discover.OnDeviceDiscover, Sub(s, e) Events.Enqueue(e)
            AddHandler Discover.OnStatusUpdate, Sub(s, e) Statuses.Enqueue(e.StatusString)
        End Sub

        Public Function Ended() As Boolean
            Return WaitUntil(Function() Events.Any(Function(e) e.DiscoverEnd))
        End Function
    End Class

    <Fact>
    Public Sub UnicastSearchReportsTheStandInThenEnds()
        Using agent = StartAgent()
            Dim search As New Search(2, Unicast("127.0.0.1", "127.0.0.3", agent.Port, "public"))
            search.Discover.Execute()
            Assert.True(search.Ended())

            ' One status per setting searched, written as first - last.
            Assert.Equal({"127.0.0.1 - 127.0.0.3"}, search.Statuses)
            Dim events = search.Events.ToArray()
            Assert.Equal(2, events.Length)
            Assert.False(events(0).DiscoverEnd)
            Dim device = events(0).DiscoveredDevice
            Assert.Equal("127.0.0.1", device.SearchedAddress)
            Assert.Equal(STANDIN_MAC, device.MacAddress)
            Assert.Equal("standin", device.SysName)
            ' The indexer returns the value the agent serves for an OID, so these fields are
            ' compared with the agent's own data.
            Assert.Equal(agent(OID_SYSDESCR), device.SysDescription)
            Assert.Equal(agent(OID_OAPURI), device.OpenApiUri)
            Assert.Equal(agent(OID_OAPSSLURI), device.OpenApiSslUri)
            Assert.True(events(1).DiscoverEnd)
            Assert.Null(events(1).DiscoveredDevice)
        End Using
    End Sub

    <Fact>
    Public Sub DeviceWhoseOpenApiUriHasNoPathIsDropped()
        ' Two settings searched one after the other, one end for both.
        Using noPath = StartAgent(), withPath = StartAgent()
            ' A URI with only / after the host has no path, and that device is not reported; the
            ' device behind the other agent is.
            noPath.SetValue(OID_OAPURI, "s"c, "http://127.0.0.1/")
            withPath.SetValue(OID_OAPURI, "s"c, "http://127.0.0.1:50001/ws")
            Dim search As New Search(1, Unicast("127.0.0.1", "127.0.0.1", noPath.Port, "public"),
                                        Unicast("127.0.0.1", "127.0.0.1", withPath.Port, "public"))
            search.Discover.Execute()
            Assert.True(search.Ended())

            Assert.Equal(2, search.Statuses.Count)
            Dim events = search.Events.ToArray()
            Assert.Equal(2, events.Length)
            ' The single device event carries the port of the agent it came from, which shows
            ' which of the two devices was kept.
            Assert.Equal(withPath.Port, events(0).DiscoveredDevice.SnmpUdpPort)
            Assert.True(events(1).DiscoverEnd)
        End Using
    End Sub

    <Fact>
    Public Sub CancelSearchEndsTheSearchWithoutTheNextSetting()
        Using agent = StartAgent()
            ' The agent does not answer another community, so the first search would run 30 s.
            Dim search As New Search(30, Unicast("127.0.0.1", "127.0.0.1", agent.Port, "other"),
                                         Unicast("127.0.0.1", "127.0.0.1", agent.Port, "public"))
            search.Discover.Execute()
            ' Execute returns while the search is still running in the background.
            Assert.True(search.Discover.IsRunning)
            search.Discover.CancelSearch()
            Assert.True(search.Ended())

            ' After the cancel there is only the first setting's status and the single end event;
            ' the second setting never starts.
            Assert.Equal(1, search.Statuses.Count)
            Assert.Equal(1, search.Events.Count)
            Assert.False(search.Discover.IsRunning)
        End Using
    End Sub

    <Fact>
    Public Sub GetDeviceMibValueFillsTheDevice()
        Using agent = StartAgent()
            Dim getter As New CGetDeviceMibValue
            getter.SnmpSetting = Unicast("127.0.0.1", "127.0.0.1", agent.Port, "public")
            getter.SnmpDevice = New CSnmpDevice With {.SearchedAddress = "127.0.0.1"}
            Dim raised As DeviceDiscoverEventArgs = Nothing
            AddHandler getter.OnGetMibValue, Sub(s, e) raised = e
            ' Execute raises OnGetMibValue before it returns, since the event argument is checked
            ' right after the call without waiting.
            getter.Execute()

            Dim device = getter.SnmpDevice
            ' The event carries the same CSnmpDevice that was passed in, now filled in place.
            Assert.Same(device, raised.DiscoveredDevice)
            Assert.Equal(agent.SysObjectId, device.SysOID)
            Assert.Equal("standin", device.SysName)
            Assert.Equal("lab", device.SysLocation)
            Assert.Equal(agent(OID_SYSDESCR), device.SysDescription)
            Assert.Equal(STANDIN_MAC, device.MacAddress)
            Assert.Equal("127.0.0.1", device.IpV4Address)
            Assert.Equal("STANDIN", device.SmbHostName)
            Assert.Equal("standin.localdomain", device.DnsHostName)
            Assert.Equal(agent(OID_OAPURI), device.OpenApiUri)
            ' The port and community are copied from the setting used for the read.
            Assert.Equal(agent.Port, device.SnmpUdpPort)
            Assert.Equal("public", device.SnmpReadCommunityName)
        End Using
    End Sub
End Class
