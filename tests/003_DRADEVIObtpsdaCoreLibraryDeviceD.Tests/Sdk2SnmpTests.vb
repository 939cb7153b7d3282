Imports DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib

''' <summary>
''' The readers that part 001 calls, against the stand-in printer's SNMP agent.
''' </summary>
Public Class Sdk2SnmpTests

    <Fact>
    Public Sub SettingListReadersTryEachSettingUntilOneAnswers()
        Dim closedPort As Integer
        Using closed As New Net.Sockets.UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
            closedPort = CType(closed.Client.LocalEndPoint, Net.IPEndPoint).Port
        End Using
        Using agent = StartAgent()
            ' The first setting points at a port that was bound to a free number and then
            ' released, so nothing should answer there and each reader has to move on to the
            ' agent's setting next in the list.
            Dim nowhere As New CSnmpSetting With {.CommunityName = "public", .Port = closedPort}
            Dim list As New CSnmpSettingCollection
            list.Add(nowhere)
            list.Add(New CSnmpSetting With {.CommunityName = "public", .Port = agent.Port})

            Dim reader As New CGetDeviceMibValue2 With {.SnmpSettingList = list}
            ' The agent's default sysName is "standin", so a match shows the answer came through
            ' the second setting.
            Assert.Equal("standin", reader.GetSnmpDevice("127.0.0.1").SysName)

            ' For import, the device's own setting first, then the search settings.
            Dim import As New CGetMibValueForImport With {.SnmpSetting = nowhere, .SnmpSettingList = list}
            ' The own setting fails, then the list is tried in order, so the agent is reached
            ' through its second entry.
            Assert.Equal(agent.SysObjectId, import.GetSnmpDevice("127.0.0.1", False).SysOID)
            import.SnmpSettingList = Nothing
            ' Without the list only the failing own setting remains, and the reader returns
            ' Nothing instead of throwing.
            Assert.Null(import.GetSnmpDevice("127.0.0.1", False))
        End Using
    End Sub
End Class
