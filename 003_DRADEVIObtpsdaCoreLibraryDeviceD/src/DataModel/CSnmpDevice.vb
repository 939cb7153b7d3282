Namespace DataModel
''' <summary>
''' One device as discovery finds it: the address it answered on, the search setting it was found
''' with, and the MIB values that SNMP.CGetDeviceMibValue reads. Values the device does not return
''' stay Nothing.
''' </summary>
Public Class CSnmpDevice
    Public Property SearchedAddress As String
    Public Property MacAddress As String
    Public Property IsDiscoveredByIpV6 As Boolean
    Public Property OpenApiUri As String
    Public Property OpenApiSslUri As String
    Public Property SnmpReadCommunityName As String
    Public Property SnmpUdpPort As Integer
    Public Property SnmpV3DiscoveryUserName As String
    Public Property SnmpV3ContextName As String
    Public Property SnmpV3UdpPort As Integer
    Public Property IsSearchedSnmpV3 As Boolean
    Public Property SysDescription As String
    Public Property SysOID As String
    Public Property SysName As String
    Public Property SysLocation As String
    Public Property IpV4Address As String
    Public Property SmbHostName As String
    Public Property IPv6Global As String
    Public Property IPv6Local As String
    Public Property DnsHostName As String
End Class
End Namespace
