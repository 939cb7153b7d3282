' Reads a device's name, location, and IPv4 and IPv6 settings over SNMPv1 and exposes them as
' read-only properties. Execute builds a temporary Snmpmgr and picks a device-specific
' IGetSysNameSetting reader from the target sysObjectID. The reader fills in the request and
' handles the reply, and a second get for IPv6 values is sent when the reader supports it. The
' properties forward to that reader, so they reflect the last Execute call. Before Execute runs,
' the IPv4 properties return defaults, while the IPv6 ones need the reader to exist.
Imports nsoftware.IPWorks

Public Class CSysNameGet
    Private m_SourceIP As String
    ''' <summary>
    ''' 161 is the standard SNMP agent port; Port can change it before Execute runs.
    ''' </summary>
    Private m_Port As Integer = 161
    Private m_ReadCommunityName As String
    Private m_Result As Boolean = False
    Private m_TargetSysOID As String
    Private oGetSysNameSetting As IGetSysNameSetting

    'Å‚Ü‚½‚¯‚ÇSNMPŽæ“¾Œ‹‰Ê
    Public ReadOnly Property GetSysName() As String
        Get
            If oGetSysNameSetting Is Nothing Then
                Return ""
            End If
            Return oGetSysNameSetting.SysName
        End Get
    End Property

    Public ReadOnly Property GetSysLocation() As String
        Get
            If oGetSysNameSetting Is Nothing Then
                Return ""
            End If
            Return oGetSysNameSetting.SysLocation
        End Get
    End Property
    Public ReadOnly Property GetSubnet() As String
        Get
            If oGetSysNameSetting Is Nothing Then
                Return ""
            End If

            Return oGetSysNameSetting.Subnet
        End Get
    End Property
    Public ReadOnly Property GetGateway() As String
        Get
            If oGetSysNameSetting Is Nothing Then
                Return ""
            End If

            Return oGetSysNameSetting.Gateway
        End Get
    End Property
    Public ReadOnly Property GetBootProtocolEnable() As Integer
        Get
            If oGetSysNameSetting Is Nothing Then
                Return 0
            End If

            Return oGetSysNameSetting.BootProtocolEnable
        End Get
    End Property

    ''' <summary>
    ''' Before Execute creates a reader, this returns True rather than False.
    ''' </summary>
    Public ReadOnly Property GetBootProtocolAuto() As Boolean
        Get
            If oGetSysNameSetting Is Nothing Then
                Return True
            End If

            Return oGetSysNameSetting.IsBootProtocolAuto
        End Get

    End Property

    ''' <summary>
    ''' The IPv6 getters use the reader without a Nothing check, so Execute must have run first.
    ''' </summary>
    Public ReadOnly Property IPv6Enable() As Boolean
        Get
            Return oGetSysNameSetting.EnableIpv6
        End Get

    End Property


    Public ReadOnly Property IPv6AutoConfig() As Boolean
        Get
            Return oGetSysNameSetting.IsIpv6Auto
        End Get

    End Property


    ''' <summary>
    ''' The value is returned lower-cased, so hex digits "A" to "F" become "a" to "f", and a Nothing
    ''' value becomes "".
    ''' </summary>
    Public ReadOnly Property IPv6Global() As String
        Get
            If oGetSysNameSetting.IpV6Global IsNot Nothing Then
                Return oGetSysNameSetting.IpV6Global.ToLower
            End If
            Return ""
        End Get

    End Property
    Public ReadOnly Property IPv6Local() As String
        Get
            If oGetSysNameSetting.Ipv6Local IsNot Nothing Then
                Return oGetSysNameSetting.Ipv6Local.ToLower
            End If

            Return ""

        End Get

    End Property
    Public ReadOnly Property IPv6Router() As String
        Get
            If oGetSysNameSetting.Ipv6Router IsNot Nothing Then
                Return oGetSysNameSetting.Ipv6Router.ToLower
            End If
            Return ""
        End Get

    End Property
    Public ReadOnly Property IPv6PrefixLength() As Integer
        Get
            Return oGetSysNameSetting.Ipv6Prefix
        End Get

    End Property

    Public Property CommunityName() As String

        Get
            Return m_ReadCommunityName
        End Get
        Set(ByVal value As String)
            m_ReadCommunityName = value
        End Set
    End Property

    Public Property TaretSysOID() As String
        Get
            Return m_TargetSysOID
        End Get
        Set(ByVal value As String)
            m_TargetSysOID = value
        End Set
    End Property
    Public Property Port() As Integer
        Get
            Return m_Port
        End Get
        Set(ByVal value As Integer)
            m_Port = value
        End Set
    End Property


    Public Sub New(ByVal sourceIP As String, ByVal readCommunityName As String, ByVal sysObjectID As String)
        m_SourceIP = sourceIP
        m_ReadCommunityName = readCommunityName
        m_TargetSysOID = sysObjectID

    End Sub


    ''' <summary>
    ''' ŽÀŽ{
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Execute() As Boolean

        ' Each call creates a new manager with ShareLocalPort set and a one-second timeout.
        ' Finally disposes it whether the gets succeed or fail.
        Dim snmpManager As Snmpmgr = Nothing
        Try
            snmpManager = New Snmpmgr
            snmpManager.Config("ShareLocalPort=True")
            snmpManager.RemoteHost = m_SourceIP
            snmpManager.RemotePort = m_Port
            snmpManager.Community = m_ReadCommunityName
            snmpManager.SNMPVersion = SnmpmgrSNMPVersions.snmpverV1
            snmpManager.Timeout = 1

            ' The reader is kept in a field so the properties can read what its response handler
            ' collected after Execute returns.
            oGetSysNameSetting = createGetRequest()
            oGetSysNameSetting.SetRequest(m_SourceIP, snmpManager)


            ' The handler lives on the reader, so replies to both gets are parsed there. It is
            ' removed before returning, so the manager no longer refers to the reader.
            AddHandler snmpManager.OnResponse, AddressOf oGetSysNameSetting.OnGetIpResponse
            snmpManager.SendGetRequest()
            ' A failure in the IPv6 get is swallowed, so Execute still returns the reader's
            ' Result.
            If oGetSysNameSetting.SupportIpv6Request Then
                Try
                    oGetSysNameSetting.SetRequestForV6(m_SourceIP, snmpManager)
                    snmpManager.SendGetRequest()
                Catch ex As Exception
                End Try
            End If
            RemoveHandler snmpManager.OnResponse, AddressOf oGetSysNameSetting.OnGetIpResponse

            Return oGetSysNameSetting.Result

        Catch ex As Exception
            ' Any exception during setup, reader creation or the first get makes Execute return
            ' False.
            Return False
        Finally
            snmpManager.Dispose()
            snmpManager = Nothing
        End Try


    End Function


    ''' <summary>
    ''' The first matching test wins, in this order: Fiery, Tigris, any OID starting with
    ''' 1.3.6.1.4.1.18334.1., CDefineTss2, and finally the NDL reader as fallback. For example, an
    ''' OID under CDefineTss2's prefix 1.3.6.1.4.1.18334.1.1.2.1.5.7.1 that the first two tests
    ''' reject already matches the third test and gets the Tougou reader.
    ''' </summary>
    Private Function createGetRequest() As IGetSysNameSetting

        If CDefineFiery.IsFiery(m_TargetSysOID) Then
            Return New CGetSysNameSettingFiery
        End If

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

        Dim snmp As Snmpmgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            snmp.Interrupt()
            Exit Sub
        End If

    End Sub
    'Œ‹‰Êƒn[ƒhƒRQ‡
    Private Sub m_Snmpmgr_OnGetIpResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)

        ' Scans the reply even after an error interrupt, copies the value of 1.3.6.1.2.1.1.2.0
        ' into m_TargetSysOID, and sets m_Result to True in every case.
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
        m_Result = True

    End Sub


    Public Sub Dispose()

    End Sub
End Class
