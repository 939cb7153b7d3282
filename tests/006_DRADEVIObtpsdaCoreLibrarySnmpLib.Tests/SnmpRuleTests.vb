Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The rules the jobs rest on: the family picked by sysObjectID, and the timeout when nothing answers.
''' </summary>
Public Class SnmpRuleTests

    ''' <summary>
    ''' Each family reads its own tree: Fiery and Tigris the 18334 boot protocol column .6 (0/2), Tougou column .7
    ''' (bit field), any other sysOID the 2590 tree (NDL); no sysOID fails.
    ''' </summary>
    <Theory>
    <InlineData(FierySysOID, True, "255.255.255.0", 2, True)>
    <InlineData(TigrisSysOID, True, "255.255.255.0", 2, True)>
    <InlineData(TougouSysOID, True, "255.255.255.0", 17, False)>
    <InlineData(OtherSysOID, True, "255.255.0.0", 0, False)>
    <InlineData(Nothing, False, "", 0, True)>
    Public Sub SysNameGetPicksTheFamilyBySysObjectID(ByVal sysOID As String, ByVal ok As Boolean, ByVal subnet As String, ByVal bootProtocol As Integer, ByVal auto As Boolean)
        Using agent = StartAgent()
            agent.SetValue(CMibDefine.OID_KM_SUBNET & ".1", "a"c, "255.255.255.0")
            agent.SetValue(OID_USE_BOOT_PROTOCOL, "i"c, "2")
            agent.SetValue(OID_BOOT_PROTOCOL_ENABLE, "i"c, "17")
            agent.SetValue(OID_NDL_SUBNET, "a"c, "255.255.0.0")
            agent.SetValue(OID_NDL_BOOT_PROTOCOL, "i"c, "0")
            Dim getter As New CSysNameGet("127.0.0.1", "public", sysOID)
            getter.Port = agent.Port

            Assert.Equal(ok, getter.Execute())
            Assert.Equal(subnet, getter.GetSubnet)
            Assert.Equal(bootProtocol, getter.GetBootProtocolEnable)
            Assert.Equal(auto, getter.GetBootProtocolAuto)
        End Using
    End Sub

    <Fact>
    Public Sub SysNameGetFailsAfterItsTimeoutWhenNothingAnswers()
        Dim closed As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Dim port = CType(closed.Client.LocalEndPoint, IPEndPoint).Port
        closed.Close()
        Dim getter As New CSysNameGet("127.0.0.1", "public", TougouSysOID)
        getter.Port = port

        Dim watch = Stopwatch.StartNew()
        Assert.False(getter.Execute())
        Assert.InRange(watch.Elapsed.TotalSeconds, 2.5, 10)
    End Sub
End Class
