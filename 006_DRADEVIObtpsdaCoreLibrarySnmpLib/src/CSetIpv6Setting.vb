' Carries the new IPv6 configuration and the community names for one target device, and chooses
' which sysObjectID-specific reader class handles that device. The target is set by the address
' and sysObjectID given to the constructor. The GetIp response handler can replace the sysObjectID
' from a get reply, and that changes the reader createGetRequest returns. Writes use the community
' passed in, while reads default to "public".
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Sockets
Imports nsoftware.IPWorks

Public Class CSetIpv6Setting
#Region "SNMP-VALUE‚ÌŠî–{Šg’£"
    Const sIfIndex As String = ".1"
#End Region

    Private m_SourceIP As String
    Private m_WriteCommunityName As String
    Private m_ReadCommunityName As String

    ''' <summary>
    ''' New values to write are only stored by this class; CSetIpv6SettingTougou has matching
    ''' properties that turn such values into set requests.
    ''' </summary>
    Private m_NewIPv6AutoConfig As Boolean
    Private m_NewIPv6Global As String
    Private m_NewIPv6Local As String
    Private m_NewIPv6Router As String
    Private m_NewIPv6PrefixLength As Int32
    Private m_TargetSysOID As String
    Private oGetSysNameSetting As IGetSysNameSetting
    Private m_SetIpSetting As CSetIpv6SettingTougou
    Private m_Result As Boolean = False

    Public Property NewIPv6AutoConfig() As Boolean
        Get
            Return m_NewIPv6AutoConfig
        End Get
        Set(ByVal value As Boolean)
            m_NewIPv6AutoConfig = value
        End Set
    End Property

    Public Property NewIPv6Global() As String
        Get
            Return m_NewIPv6Global
        End Get
        Set(ByVal value As String)
            m_NewIPv6Global = value
        End Set
    End Property
    Public Property NewIPv6Local() As String
        Get
            Return m_NewIPv6Local
        End Get
        Set(ByVal value As String)
            m_NewIPv6Local = value
        End Set
    End Property

    Public Property NewIPv6Router() As String
        Get
            Return m_NewIPv6Router
        End Get
        Set(ByVal value As String)
            m_NewIPv6Router = value
        End Set
    End Property


    Public Property NewIPv6PrefixLength() As Int32
        Get
            Return m_NewIPv6PrefixLength
        End Get
        Set(ByVal value As Int32)
            m_NewIPv6PrefixLength = value
        End Set
    End Property
    Private Const DEFAULT_COMMUNITY_NAME_READ As String = "public"
    Private Const DEFAULT_COMMUNITY_NAME_WRITE As String = "private"
    ''' <summary>
    ''' The write community comes from the caller; the read community starts as "public" and can be
    ''' changed through ReadCommunityName before use.
    ''' </summary>
    Sub New(ByVal sourceIP As String, ByVal TargetSysOID As String, ByVal CommunityName As String)
        m_SourceIP = sourceIP
        m_TargetSysOID = TargetSysOID
        m_ReadCommunityName = DEFAULT_COMMUNITY_NAME_READ
        m_WriteCommunityName = CommunityName
    End Sub

    Public Property ReadCommunityName() As String
        Get
            Return m_ReadCommunityName
        End Get
        Set(ByVal value As String)
            m_ReadCommunityName = value
        End Set
    End Property
    Public Property WriteCommunityName() As String
        Get
            Return m_WriteCommunityName
        End Get
        Set(ByVal value As String)
            m_WriteCommunityName = value
        End Set
    End Property


    Public Property TargetSysOID() As String
        Get
            Return m_TargetSysOID
        End Get
        Set(ByVal value As String)
            m_TargetSysOID = value
        End Set
    End Property

    ''' <summary>
    ''' Tests run in order and the first match wins: Tigris, then any OID starting with
    ''' 1.3.6.1.4.1.18334.1., then CDefineTss2, and otherwise the NDL reader. Because that prefix
    ''' test comes first, only an OID outside it reaches the CDefineTss2 test, so reordering changes
    ''' which reader is chosen.
    ''' </summary>
    Private Function createGetRequest() As IGetSysNameSetting

        If CDefineTigris.IsTarget(m_TargetSysOID) Then
            Return New CGetSysNameSettingTigris
        End If

        If m_TargetSysOID.StartsWith("1.3.6.1.4.1.18334.1.") Then
            Return New CGetSysNameSettingTougou
        End If

        If CDefineTss2.IsTarget(m_TargetSysOID) Then
            Return New CGetSysNameSettingTss2
        End If

        Return New CGetSysNameSettingNDL
    End Function


    'Œ‹‰Êƒn[ƒhƒRQ‡
    Private Sub m_Snmpmgr_OnSetipResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)

        ' Any non-zero error status interrupts the pending operation; a successful reply needs no
        ' action here.
        Dim snmp As Snmpmgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            snmp.Interrupt()
            Exit Sub
        End If

    End Sub
    'Œ‹‰Êƒn[ƒhƒRQ‡
    Private Sub m_Snmpmgr_OnGetIpResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)

        ' After an error it interrupts but still scans the returned objects. Only
        ' 1.3.6.1.2.1.1.2.0 is read, and its value replaces m_TargetSysOID.
        Dim snmp As Snmpmgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            snmp.Interrupt()
        End If

        Dim index As Integer
        For index = 1 To snmp.ObjCount
            Select Case snmp.ObjId(index)
                Case "1.3.6.1.2.1.1.2.0"
                    m_TargetSysOID = snmp.ObjValue(index)

            End Select
        Next index

    End Sub

    Public LastSettingItem As String
    Public Sub Dispose()

    End Sub

End Class
