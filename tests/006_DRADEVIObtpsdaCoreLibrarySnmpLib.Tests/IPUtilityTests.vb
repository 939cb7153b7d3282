''' <summary>
''' Checks that GetBroadCastAddress sets the host bits from the mask and returns "" for a three-part
''' address, and that IPv6 conversion gives 16 bytes, uppercase zero-padded groups, "" for 4 bytes
''' and Nothing for unparsable text.
''' </summary>
Public Class IPUtilityTests

    <Fact>
    Public Sub BroadcastAddressSetsTheHostBits()
        Assert.Equal("192.0.2.255", IPUtility.GetBroadCastAddress("192.0.2.10", "255.255.255.0"))
        Assert.Equal("127.255.255.255", IPUtility.GetBroadCastAddress("127.0.0.1", "255.0.0.0"))
        Assert.Equal("", IPUtility.GetBroadCastAddress("127.0.1", "255.0.0.0"))
    End Sub

    <Fact>
    Public Sub IpV6StringAndBytesConvertBothWays()
        Dim bytes = IPUtility.IpV6StringToByteArray("fe80::1:2")
        Assert.Equal(16, bytes.Length)
        Assert.Equal("FE80:0000:0000:0000:0000:0000:0001:0002", IPUtility.ByteArrayToIpV6String(bytes))
        Assert.Equal(String.Empty, IPUtility.ByteArrayToIpV6String(New Byte(3) {}))
        Assert.Null(IPUtility.IpV6StringToByteArray("not an address"))
    End Sub

End Class
