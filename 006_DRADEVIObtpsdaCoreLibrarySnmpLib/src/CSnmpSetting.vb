''' <summary>
''' Holds one network's SNMP search settings, with v1 and v3 enabled by default. BroadCastAddress is
''' computed by IPUtility from IPAddress and SubnetAddress on every read.
''' </summary>
Public Class CSnmpSetting
    Public EnableV1 As Boolean = True
    Public EnableV3 As Boolean = True
    Public UserName As String
    Public CommunityName As String
    Public ContextName As String = ""
    Public IPAddress As String
    Public SubnetAddress As String
    Public Port As Integer
    Public GetConfiguration As Boolean = False
    Public SearchAutpIp As Boolean = False

    Public ReadOnly Property BroadCastAddress() As String
        Get
            Return IPUtility.GetBroadCastAddress(IPAddress, SubnetAddress)

        End Get
    End Property


End Class
