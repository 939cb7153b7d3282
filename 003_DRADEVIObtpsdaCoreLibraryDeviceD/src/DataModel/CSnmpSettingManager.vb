' Keeps the list of SNMP search settings and persists it to an XML file through CXmlUtil. Each
' setting is a Hashtable keyed by the KEY_ constants. Init must run first. It reads the local
' address and subnet from NetworkUtility. It then loads the list from the file, or, when the file
' does not exist, builds a one-entry default from the local address and saves it at once.
' CreateInstance builds entries from those cached local values, so calling it before Init leaves
' the address fields Nothing or empty. Save writes whatever SettingList currently holds.
Imports System
Imports System.Collections.Generic
Imports System.Collections

Imports DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.Utility

Namespace DataModel
Public Class CSnmpSettingManager
    ''' <summary>
    ''' Each Hashtable is one search setting whose string values are keyed by the KEY_ constants;
    ''' Init and the SettingList setter replace the whole list.
    ''' </summary>
    Private m_SettingList As New List(Of Hashtable)
    Private m_SettingFileName As String

    Public Enum SearchModeEnum
        Ipv4Broadcast
        Ipv4Unitcast
        Ipv6Multicast
        Ipv4LocalBroadcast
    End Enum

#Region "constant value"
    Public Const DEFAULT_V6_MULTICAST As String = "ff02::1"
    Public Const DEFAULT_SNMP_COMMUNITY As String = "public"
    Public Const DEFAULT_SNMP_USER As String = "public"
    Public Const DEFAULT_SNMP_PORT As String = "161"
    Public Const MODE_IPV4BROADCAST As String = "Ipv4Broadcast"
    Public Const MODE_IPV4UNICAST As String = "Ipv4Unicast"
    Public Const MODE_IPV6MULTICAST As String = "Ipv6Multicast"
    Public Const LOCALBROADCASTADDRESS As String = "255.255.255.255"

#End Region

#Region "property"
    Public Property SettingList() As List(Of Hashtable)
        Get
            Return m_SettingList
        End Get
        Set(ByVal value As List(Of Hashtable))
            m_SettingList = value
        End Set
    End Property

#End Region

#Region "Instance"

    ''' <summary>
    ''' Every mode gets community and user "public", an empty context and port "161". A mode outside
    ''' the three handled cases, such as Ipv4LocalBroadcast, gets no IP, mask or mode entries.
    ''' </summary>
    Public Function CreateInstance(ByVal SearchMode As SearchModeEnum) As Hashtable
        Dim nHashTable As Hashtable = New Hashtable
        nHashTable(KEY_COMMUNITY) = DEFAULT_SNMP_COMMUNITY
        nHashTable(KEY_USERNAME) = DEFAULT_SNMP_USER
        nHashTable(KEY_CONTEXT) = ""
        nHashTable(KEY_PORT) = DEFAULT_SNMP_PORT

        Select Case SearchMode
            Case SearchModeEnum.Ipv4Broadcast
                nHashTable(KEY_IP) = m_LocalAddress
                nHashTable(KEY_SUBNETMASK) = m_LocalSubnet
                nHashTable(KEY_MODE) = MODE_IPV4BROADCAST
            Case SearchModeEnum.Ipv4Unitcast
                nHashTable(KEY_IP) = getStartAddress(m_LocalAddress)
                nHashTable(KEY_SUBNETMASK) = getToAddress(m_LocalAddress)
                nHashTable(KEY_MODE) = MODE_IPV4UNICAST
            Case SearchModeEnum.Ipv6Multicast
                nHashTable(KEY_IP) = DEFAULT_V6_MULTICAST
                nHashTable(KEY_SUBNETMASK) = ""
                nHashTable(KEY_MODE) = MODE_IPV6MULTICAST
        End Select
        Return nHashTable
    End Function
    ''' <summary>
    ''' Replaces the last octet of a dotted four-part address with 1. Nothing gives an empty string,
    ''' and any other shape, such as an IPv6 address, is returned unchanged.
    ''' </summary>
    Private Function getStartAddress(ByVal startAddress As String) As String
        If startAddress Is Nothing Then Return ""

        Dim addressArr As String() = startAddress.Split(".")
        If addressArr.Length = 4 Then
            addressArr(3) = "1"
            Return String.Join(".", addressArr)
        End If
        Return startAddress
    End Function

    ''' <summary>
    ''' Works like getStartAddress, but sets the last octet to 255.
    ''' </summary>
    Private Function getToAddress(ByVal startAddress As String) As String
        If startAddress Is Nothing Then Return ""

        Dim addressArr As String() = startAddress.Split(".")
        If addressArr.Length = 4 Then
            addressArr(3) = "255"
            Return String.Join(".", addressArr)
        End If
        Return startAddress
    End Function

#End Region

    Public Sub New(ByVal _SettingFileName As String)
        m_SettingFileName = _SettingFileName
    End Sub

#Region "Key Name"
    Public Const KEY_COMMUNITY As String = "CommunityName"
    Public Const KEY_USERNAME As String = "DiscoveryUserName"
    Public Const KEY_CONTEXT As String = "ContextName"
    Public Const KEY_PORT As String = "Port"
    Public Const KEY_IP As String = "IpAddress"
    Public Const KEY_SUBNETMASK As String = "SubnetMask"
    Public Const KEY_MODE As String = "Mode"

#End Region

#Region "Network Utility Instance"
    Dim m_NetworkUtility As NetworkUtility
    Dim m_LocalAddress As String
    Dim m_LocalSubnet As String
#End Region

#Region "XML Parse"
    Public Sub Init()
        m_NetworkUtility = New NetworkUtility
        m_NetworkUtility.GetLocalGatewayAndSubnet()
        m_LocalAddress = m_NetworkUtility.MyIpAddress()
        m_LocalSubnet = m_NetworkUtility.SubnetMask

        ' With no file, the default entry follows the local address family: IPv4 gives a broadcast
        ' entry and IPv6 a multicast entry. An address that passes neither check leaves the list
        ' empty. The list is saved either way, so the next Init finds the file.
        If Not System.IO.File.Exists(m_SettingFileName) Then
            m_SettingList = New List(Of Hashtable)
            Dim nErrCode As CheckUtl.EChkErrorCode
            If CheckUtl.chkIPAddress(m_LocalAddress, nErrCode) Then
                m_SettingList.Add(CreateInstance(SearchModeEnum.Ipv4Broadcast))
            ElseIf CheckUtl.chkIPV6Address(m_LocalAddress, nErrCode) Then
                m_SettingList.Add(CreateInstance(SearchModeEnum.Ipv6Multicast))
            End If
            Me.Save()
            Return
        End If
        ' An existing file replaces the list entirely, and no default entry is added to it.
        m_SettingList = CXmlUtil.LoadFrom(m_SettingFileName)
    End Sub

    Public Sub Save()
        CXmlUtil.SaveTo(m_SettingFileName, m_SettingList)
    End Sub
#End Region
End Class
End Namespace
