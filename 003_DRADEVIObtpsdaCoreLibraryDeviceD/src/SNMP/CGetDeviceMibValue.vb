' Reads the details of one discovered device over SNMP and writes them into a CSnmpDevice. The
' caller sets SnmpSetting and SnmpDevice, with SearchedAddress already filled in, and then calls
' Execute. Execute copies the setting's credentials and ports onto the device, issues one
' PingCheckOids read per OID against SearchedAddress, and tidies a few values. It then raises
' OnGetMibValue with the same device object. CDeviceDiscover runs it synchronously from its search
' callback and reads SnmpDevice afterwards.
Imports System

Imports DRADEVIO.OpenAPISDK.BaseLayer.Discovery
Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel
Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.Utility

Namespace SNMP
Public Class CGetDeviceMibValue
#Region "Constant Value"

    ''' <summary>
    ''' The first five OIDs are standard MIB-2 objects: four from the system group and the physical
    ''' address of interface 1. The rest sit under a private enterprise subtree and are known here
    ''' only by their constant names.
    ''' </summary>
    Private Const OID_SYSOID As String = "1.3.6.1.2.1.1.2.0"
    Private Const OID_SYSNAME As String = "1.3.6.1.2.1.1.5.0"
    Private Const OID_SYSLOCATION = "1.3.6.1.2.1.1.6.0"
    Private Const OID_SYSDESCR As String = "1.3.6.1.2.1.1.1.0"
    Private Const OID_PHYSADDRESS = "1.3.6.1.2.1.2.2.1.6.1"
    Private Const OID_SMBHOSTNAME = "1.3.6.1.4.1.18334.1.1.2.1.5.10.1.1.4.1"
    Private Const OID_DNSHOSTNAME = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.12.1"
    Private Const OID_KM_IPADDRESS = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"
    Private Const OID_DNSDOMAINNAME = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.13.1"
    Private Const OID_IPV6GLOBAL = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.3.1"
    Private Const OID_IPV6LOCAL = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.4.1"
    Private Const OID_IPV4 = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"
    Private Const OID_OAPURI = "1.3.6.1.4.1.18334.1.1.2.1.5.7.8.1.1.5.1"
    Private Const OID_OAPSSLURI = "1.3.6.1.4.1.18334.1.1.2.1.5.7.8.1.1.6.1"
#End Region

#Region "Property"
    Public Property SnmpSetting() As CSnmpSearchSetting
        Get
            Return Me.m_SnmpSetting
        End Get
        Set(ByVal value As CSnmpSearchSetting)
            m_SnmpSetting = value
        End Set
    End Property
    Private m_SnmpSetting As CSnmpSearchSetting

    Private m_Sdk2Snmp As DRADEVIO.OpenAPISDK.BaseLayer.Discovery.Snmp
    Public Property SnmpDevice() As CSnmpDevice
        Get
            Return Me.m_SnmpDevice
        End Get
        Set(ByVal value As CSnmpDevice)
            m_SnmpDevice = value
        End Set
    End Property

    Private m_SnmpDevice As CSnmpDevice
#End Region

#Region "Event Argument"
    Public Event OnGetMibValue As EventHandler(Of DeviceDiscoverEventArgs)
#End Region

    ''' <summary>
    ''' Both properties must be set first, since a Nothing SnmpSetting or SnmpDevice fails on first
    ''' use. A new Snmp object is made on each call, with its port taken from the setting.
    ''' </summary>
    Public Sub Execute()
        m_Sdk2Snmp = New DRADEVIO.OpenAPISDK.BaseLayer.Discovery.Snmp
        m_Sdk2Snmp.Port = Me.m_SnmpSetting.Port()
        m_Sdk2Snmp.SessionTime = 500000

        m_SnmpDevice.SnmpReadCommunityName = m_SnmpSetting.CommunityName
        m_SnmpDevice.SnmpUdpPort = m_SnmpSetting.Port
        m_SnmpDevice.SnmpV3DiscoveryUserName = m_SnmpSetting.DiscoveryUserName
        m_SnmpDevice.SnmpV3ContextName = m_SnmpSetting.ContextName
        m_SnmpDevice.SnmpV3UdpPort = m_SnmpSetting.Port
        m_SnmpDevice.IsSearchedSnmpV3 = m_SnmpSetting.IsSnmpV3

        Dim nCommunityName As String = m_SnmpSetting.CommunityName
        ' SNMPv3 reads pass the discovery user and context name, where the other reads pass the
        ' community name.
        If m_SnmpSetting.IsSnmpV3 Then
            Dim nDiscoveryUserName As String = m_SnmpSetting.DiscoveryUserName
            Dim nContextName As String = m_SnmpSetting.ContextName
            'ping check with snmpv3

            m_SnmpDevice.SysDescription = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nDiscoveryUserName, nContextName, OID_SYSDESCR)

            m_SnmpDevice.SysOID = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nDiscoveryUserName, nContextName, OID_SYSOID)
            m_SnmpDevice.SysName = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nDiscoveryUserName, nContextName, OID_SYSNAME)
            m_SnmpDevice.SysLocation = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nDiscoveryUserName, nContextName, OID_SYSLOCATION)

            ' This result replaces the MAC address that the search callback stored from the SDK's
            ' device info.
            m_SnmpDevice.MacAddress = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nDiscoveryUserName, nContextName, OID_PHYSADDRESS)
        Else
            m_SnmpDevice.SysDescription = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_SYSDESCR)

            m_SnmpDevice.SysOID = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_SYSOID)
            m_SnmpDevice.SysName = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_SYSNAME)
            m_SnmpDevice.SysLocation = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_SYSLOCATION)

            m_SnmpDevice.MacAddress = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_PHYSADDRESS)
        End If

        Dim nErrorCode As CheckUtl.EChkErrorCode
        ' Dots in the returned MAC become colons, so "00.1a.2b" becomes "00:1a:2b"; a Nothing
        ' result is left as it is.
        If Not m_SnmpDevice.MacAddress Is Nothing Then
            m_SnmpDevice.MacAddress = m_SnmpDevice.MacAddress.Replace("."c, ":"c)
        End If

        m_SnmpDevice.IpV4Address = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_IPV4)
        ' When the IPv4 OID returns Nothing and the searched address is itself a valid IPv4
        ' address, that address is used instead; an IPv6 search address leaves the value Nothing.
        If m_SnmpDevice.IpV4Address Is Nothing AndAlso CheckUtl.chkIPAddress(m_SnmpDevice.SearchedAddress, nErrorCode) Then
            m_SnmpDevice.IpV4Address = m_SnmpDevice.SearchedAddress
        End If

        m_SnmpDevice.SmbHostName = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_SMBHOSTNAME)

        m_SnmpDevice.IPv6Global = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_IPV6GLOBAL)
        m_SnmpDevice.IPv6Local = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_IPV6LOCAL)

        'openAPI url
        m_SnmpDevice.OpenApiUri = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_OAPURI)
        m_SnmpDevice.OpenApiSslUri = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_OAPSSLURI)

        ' Host and domain are read separately and then combined by setDnsHostName.
        Dim nHostName As String = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_DNSHOSTNAME)
        Dim nDomainName As String = m_Sdk2Snmp.PingCheckOids(m_SnmpDevice.SearchedAddress, nCommunityName, OID_DNSDOMAINNAME)

        setDnsHostName(m_SnmpDevice, nHostName, nDomainName)

        ' The event carries the same device object that SnmpDevice returns.
        Dim nEventArg As DeviceDiscoverEventArgs = New DeviceDiscoverEventArgs
        nEventArg.DiscoveredDevice = Me.m_SnmpDevice

        RaiseEvent OnGetMibValue(Me, nEventArg)
    End Sub

    ''' <summary>
    ''' A dot goes between host and domain only when both are non-empty. "mfp" and "corp" give
    ''' "mfp.corp", "mfp" with no domain gives "mfp", and both missing give an empty string.
    ''' </summary>
    Private Sub setDnsHostName(ByVal oSnmpDevice As CSnmpDevice, ByVal sDnsHostName As String, ByVal sDnsDomainName As String)
        If sDnsHostName Is Nothing OrElse String.Empty.Equals(sDnsHostName) OrElse sDnsDomainName Is Nothing OrElse String.Empty.Equals(sDnsDomainName) Then
            oSnmpDevice.DnsHostName = String.Format("{0}{1}", sDnsHostName, sDnsDomainName)
            Return
        End If
        oSnmpDevice.DnsHostName = String.Format("{0}.{1}", sDnsHostName, sDnsDomainName)
    End Sub

End Class
End Namespace
