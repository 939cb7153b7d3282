Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib

Namespace SNMP
''' <summary>
''' One search of CDeviceDiscover: where to look (SearchMode with IpAddress and SubnetMask, as
''' CSnmpSettingManager keeps them under KEY_IP and KEY_SUBNETMASK) and how to ask (port, v1
''' community or v3 user and context).
''' </summary>
Public Class CSnmpSearchSetting
    Public Property SearchMode As CSnmpSettingManager.SearchModeEnum
    ''' <summary>Broadcast: the local address. Unicast: the first address. IPv6: the multicast address.</summary>
    Public Property IpAddress As String
    ''' <summary>Broadcast: the subnet mask. Unicast: the last address.</summary>
    Public Property SubnetMask As String
    Public Property Port As Integer
    Public Property IsSnmpV3 As Boolean
    Public Property CommunityName As String
    Public Property DiscoveryUserName As String
    Public Property ContextName As String

    ''' <summary>
    ''' The addresses the search is sent to: the subnet's broadcast address, every address from
    ''' IpAddress to SubnetMask (none when the last is before the first), 255.255.255.255, or the
    ''' IPv6 multicast address.
    ''' </summary>
    Public Function GetTargetAddressList() As String()
        Select Case SearchMode
            Case CSnmpSettingManager.SearchModeEnum.Ipv4Broadcast
                Return New String() {IPUtility.GetBroadCastAddress(IpAddress, SubnetMask)}
            Case CSnmpSettingManager.SearchModeEnum.Ipv4LocalBroadcast
                Return New String() {CSnmpSettingManager.LOCALBROADCASTADDRESS}
            Case CSnmpSettingManager.SearchModeEnum.Ipv4Unitcast
                Dim nList As New List(Of String)
                Dim nLast As Long = toNumber(SubnetMask)
                For nAddress As Long = toNumber(IpAddress) To nLast
                    nList.Add(New System.Net.IPAddress(New Byte() {CByte(nAddress >> 24), CByte((nAddress >> 16) And 255), CByte((nAddress >> 8) And 255), CByte(nAddress And 255)}).ToString())
                Next
                Return nList.ToArray()
            Case Else
                Return New String() {IpAddress}
        End Select
    End Function

    Private Shared Function toNumber(ByVal address As String) As Long
        Dim nBytes As Byte() = System.Net.IPAddress.Parse(address).GetAddressBytes()
        Return (CLng(nBytes(0)) << 24) Or (CLng(nBytes(1)) << 16) Or (CLng(nBytes(2)) << 8) Or nBytes(3)
    End Function
End Class
End Namespace
