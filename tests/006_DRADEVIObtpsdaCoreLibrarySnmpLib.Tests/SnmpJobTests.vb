Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The part's jobs through its own classes, against the stand-in printer's SNMP agent on a loopback address.
''' </summary>
Public Class SnmpJobTests

    <Fact>
    Public Sub SysNameGetReadsNameLocationAndIpSettings()
        Using agent = StartAgent()
            ' Set to 29 before the read; the getter returns it as GetBootProtocolEnable and
            ' reports GetBootProtocolAuto as True.
            agent.SetValue(OID_BOOT_PROTOCOL_ENABLE, "i"c, "29")
            ' The Tougou sysOID makes the getter read the .7 boot protocol column and send the
            ' second, IPv6 request.
            Dim getter As New CSysNameGet("127.0.0.1", "public", TougouSysOID)
            ' Set before Execute so the requests reach the agent's free port instead of the
            ' class's own port.
            getter.Port = agent.Port

            Assert.True(getter.Execute())
            Assert.Equal(agent(CMibDefine.OID_MIB2_SYSNAME), getter.GetSysName)
            Assert.Equal(agent(CMibDefine.OID_MIB2_SYSLOCATION), getter.GetSysLocation)
            ' Subnet and gateway are read at instance .1 of the KM columns, the same cells the
            ' setters write.
            Assert.Equal(agent(CMibDefine.OID_KM_SUBNET & ".1"), getter.GetSubnet)
            Assert.Equal(agent(CMibDefine.OID_KM_GATEWAY & ".1"), getter.GetGateway)
            Assert.Equal(29, getter.GetBootProtocolEnable)
            Assert.True(getter.GetBootProtocolAuto)
            ' IPv6 (Tougou only): the second request
            Assert.True(getter.IPv6Enable)
            Assert.True(getter.IPv6AutoConfig)
            ' IPv6 values come back lowercase with every group padded to four digits, unlike
            ' ByteArrayToIpV6String, which gives uppercase.
            Assert.Equal("2001:0db8:0000:0000:0000:0000:0000:0010", getter.IPv6Global)
            Assert.Equal("fe80:0000:0000:0000:0000:0000:0000:0010", getter.IPv6Local)
            Assert.Equal("2001:0db8:0000:0000:0000:0000:0000:0001", getter.IPv6Router)
            Assert.Equal(64, getter.IPv6PrefixLength)
        End Using
    End Sub

    <Fact>
    Public Sub SysNameSetWritesNameAndLocationThatGetReadsBack()
        Using agent = StartAgent()
            ' Writes with the write community "private"; the getter below reads with "public" from
            ' the same agent, so the check is a full round trip through the agent's state.
            Dim setter As New CSysNameSet("127.0.0.1", "private", "printer-3F", "3rd floor")
            setter.Port = agent.Port
            Assert.True(setter.Execute())

            Dim getter As New CSysNameGet("127.0.0.1", "public", TougouSysOID)
            getter.Port = agent.Port
            Assert.True(getter.Execute())
            Assert.Equal("printer-3F", getter.GetSysName)
            Assert.Equal("3rd floor", getter.GetSysLocation)
        End Using
    End Sub

    <Fact>
    Public Sub SetIpSettingSetsStaticAddressThenDhcp()
        Using agent = StartAgent()
            ' The argument order here is host, sysOID, community, not host, community, sysOID as
            ' in CSysNameGet.
            Dim setting As New CSetIpSetting("127.0.0.1", TougouSysOID, "private")
            setting.Port = agent.Port
            setting.NewIP = "127.0.0.9"
            setting.NewSubnet = "255.255.255.0"
            setting.NewGateway = "127.0.0.1"
            setting.NewBootProtocolAuto = False
            Assert.True(setting.Execute())
            ' After a successful run, LastSettingItem names the last step, "IPv4".
            Assert.Equal("IPv4", setting.LastSettingItem)
            Assert.Equal("127.0.0.9", agent(CMibDefine.OID_KM_IPADDRESS & ".1"))
            Assert.Equal("255.255.255.0", agent(CMibDefine.OID_KM_SUBNET & ".1"))
            Assert.Equal("127.0.0.1", agent(CMibDefine.OID_KM_GATEWAY & ".1"))
            ' A static address leaves 17 in the boot protocol column; the DHCP run below leaves
            ' 29.
            Assert.Equal("17", agent(OID_BOOT_PROTOCOL_ENABLE))

            setting.NewBootProtocolAuto = True
            Assert.True(setting.Execute())
            Assert.Equal("29", agent(OID_BOOT_PROTOCOL_ENABLE))
        End Using
    End Sub

    <Fact>
    Public Sub SetIpSettingWithWrongWriteCommunityFailsAtTheFirstStep()
        Using agent = StartAgent()
            ' The agent now rejects "private", so the job fails at its first write.
            agent.WriteCommunity = "secret"
            Dim setting As New CSetIpSetting("127.0.0.1", TougouSysOID, "private")
            setting.Port = agent.Port
            setting.NewIP = "127.0.0.9"
            setting.NewSubnet = "255.255.255.0"
            setting.NewGateway = "127.0.0.1"
            Assert.False(setting.Execute())
            Assert.Equal("Subnet", setting.LastSettingItem)
            Assert.Equal("255.0.0.0", agent(CMibDefine.OID_KM_SUBNET & ".1"))

            ' The read community may not write either: the agent answers with an error status.
            Dim sysName As New CSysNameSet("127.0.0.1", "public", "x", "y")
            sysName.Port = agent.Port
            Assert.False(sysName.Execute())
            Assert.Equal("standin", agent(CMibDefine.OID_MIB2_SYSNAME))
        End Using
    End Sub

    <Fact>
    Public Sub SetTcpToDhcpAndNetworkSetupSwitchToDhcp()
        Dim host As String = Nothing
        ' These jobs take no port, so the agent listens on UDP 161 of a random 127.0.x.y and
        ' returns that address through host.
        Using agent = StartAgentOn161(host)
            Assert.True(New CSetTcpToDHCP(host, "private").Execute())
            Assert.Equal("29", agent(OID_BOOT_PROTOCOL_ENABLE))

            ' Reset to 17 so the change that CNetworkSetup makes is visible.
            agent.SetValue(OID_BOOT_PROTOCOL_ENABLE, "i"c, "17")
            Assert.True(New CNetworkSetup(host, "private").Execute())
            Assert.Equal("29", agent(OID_BOOT_PROTOCOL_ENABLE))

            ' The read community cannot write, so the same job fails.
            Assert.False(New CNetworkSetup(host, "public").Execute())
        End Using
    End Sub

    <Fact>
    Public Sub SnmpMgrSetsOneValueAndGetsIpSettings()
        Dim host As String = Nothing
        Using agent = StartAgentOn161(host)
            Dim setter As New CSnmpMgr()
            Dim setBy As String = Nothing
            ' SetValue reports success on another thread by raising OnAutoIpSetSuccess with the
            ' host address; WaitUntil polls for up to 5 s.
            AddHandler setter.OnAutoIpSetSuccess, Sub(sender As Object, newAddress As String) setBy = newAddress
            setter.SetValue(host, "private", CMibDefine.OID_KM_GATEWAY & ".1", "127.0.0.2", CSnmpMgr.EObjectType.IPAddress)
            Assert.True(WaitUntil(Function() setBy IsNot Nothing))
            Assert.Equal(host, setBy)
            Assert.Equal("127.0.0.2", agent(CMibDefine.OID_KM_GATEWAY & ".1"))
            setter.Dispose()

            Dim getter As New CSnmpMgr()
            Dim answer As String() = Nothing
            AddHandler getter.OnGetIpResponse,
                Sub(ip As String, subnet As String, gateway As String, bootProtocolEnable As Integer)
                    ' The array is assigned in one step, so the polling thread never sees it half
                    ' filled.
                    answer = New String() {ip, subnet, gateway, bootProtocolEnable.ToString()}
                End Sub
            getter.GetIP(host, "public")
            Assert.True(WaitUntil(Function() answer IsNot Nothing))
            ' The gateway is the value the first manager wrote. The subnet and 17 are the agent's
            ' defaults.
            Assert.Equal(New String() {host, "255.0.0.0", "127.0.0.2", "17"}, answer)
        End Using
    End Sub

    <Fact>
    Public Sub IPCheckChecksFormatAndPresence()
        Dim local As New IPCheck("127.0.0.1")
        Assert.True(local.CheckFormat())
        Assert.True(local.CheckExist())

        Dim malformed As New IPCheck("127.0.0.300")
        Assert.False(malformed.CheckFormat())
        Assert.False(malformed.CheckExist())
    End Sub

End Class
