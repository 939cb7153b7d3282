''' <summary>
''' Reads a device's system name and location, plus its TCP/IP boot-protocol flag, gateway and
''' subnet, over SNMP, and keeps the answers for the IGetSysNameSetting properties. SetRequest loads
''' the five object ids into an Snmpmgr. OnGetIpResponse, which has the shape of the manager's
''' response handler, walks the returned objects, matches each one by its exact OID string, stores
''' the value in the matching field and then sets Result to True. The properties only read and write
''' those fields, so they hold device data only after a reply has been handled. SupportIpv6Request
''' returns False and SetRequestForV6 leaves the manager as it is, so the IPv6 getters return
''' whatever the IPv6 fields hold.
''' </summary>
Public Class CGetSysNameSettingTigris
    Implements IGetSysNameSetting

    ''' <summary>
    ''' Set to True at the end of every OnGetIpResponse call, including one whose ErrorStatus was
    ''' non-zero; the setter lets a caller reset it before another request.
    ''' </summary>
    Private m_Result As Boolean
    Private m_getSysOID As String
    Private m_getSysName As String
    Private m_getSysLocation As String
    Private m_getSubnet As String
    Private m_getGateway As String
    ''' <summary>
    ''' Raw integer read from the boot-protocol OID; IsBootProtocolAuto treats 0 as manual and any
    ''' other value as auto.
    ''' </summary>
    Private m_getBootProtocolEnable As Integer
    Private m_getIpVersion As Integer
    Private m_getIpV6Auto As Integer
    Private m_getIpV6Local As String
    Private m_getIpV6Global As String
    Private m_getIpV6Router As String
    Private m_getIpV6Prefix As Integer

    ''' <summary>
    ''' Values written by the IsBootProtocolAuto setter: 2 for auto, 0 for manual.
    ''' </summary>
    Private Const BOOT_PROTOCOL_AUTO As Integer = 2
    Private Const BOOT_PROTOCOL_MANUAL As Integer = 0

    ''' <summary>
    ''' Same digits as CMibDefine.OID_KM_USE_BOOT_PROTOCOL; SetRequest and OnGetIpResponse both
    ''' append ".1", so the request and the match use the identical string.
    ''' </summary>
    Private Const mltNetTcpipUseBootProtocol As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6"


    Public Sub SetRequest(ByVal ip As String, ByVal target As nsoftware.IPWorks.Snmpmgr) Implements IGetSysNameSetting.SetRequest
        ' A three-second timeout for the request that follows.
        target.Timeout = 3
        target.RemoteHost = ip

        ' Dropping to 0 first clears any ids left from an earlier request on this manager, so the
        ' list holds exactly these five.
        target.ObjCount = 0
        target.ObjCount = 5

        ' Object slots are 1-based, which is why OnGetIpResponse loops from 1 to ObjCount.
        target.ObjId(1) = CMibDefine.OID_MIB2_SYSNAME
        target.ObjId(2) = CMibDefine.OID_MIB2_SYSLOCATION
        target.ObjId(3) = mltNetTcpipUseBootProtocol & ".1"
        target.ObjId(4) = CMibDefine.OID_KM_GATEWAY & ".1"
        target.ObjId(5) = CMibDefine.OID_KM_SUBNET & ".1"

    End Sub

    Public Property Result() As Boolean Implements IGetSysNameSetting.Result
        Get
            Return m_Result
        End Get
        Set(ByVal Value As Boolean)
            m_Result = Value
        End Set
    End Property

    Public Sub OnGetIpResponse(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrResponseEventArgs) Implements IGetSysNameSetting.OnGetIpResponse

        Dim snmpMgr As nsoftware.IPWorks.Snmpmgr = CType(sender, nsoftware.IPWorks.Snmpmgr)

        ' An error status interrupts the manager, but the loop below still runs over whatever
        ' objects are present and Result still becomes True.
        If e.ErrorStatus <> 0 Then
            snmpMgr.Interrupt()
        End If


        ' Each returned OID must equal a requested string exactly and anything else is ignored;
        ' the SysOID case matches only when a request listed OID_MIB2_SYSOID, which SetRequest
        ' does not.
        For idx As Integer = 1 To snmpMgr.ObjCount
            Select Case snmpMgr.ObjId(idx)
                Case CMibDefine.OID_MIB2_SYSNAME
                    Me.m_getSysName = snmpMgr.ObjValue(idx)
                Case CMibDefine.OID_MIB2_SYSLOCATION
                    Me.m_getSysLocation = snmpMgr.ObjValue(idx)
                Case CMibDefine.OID_KM_SUBNET & ".1"
                    Me.m_getSubnet = snmpMgr.ObjValue(idx)
                Case CMibDefine.OID_KM_GATEWAY & ".1"
                    Me.m_getGateway = snmpMgr.ObjValue(idx)
                Case mltNetTcpipUseBootProtocol & ".1"
                    ' Convert.ToInt32 throws on non-numeric text, which leaves the handler before
                    ' Result is set.
                    Me.m_getBootProtocolEnable = Convert.ToInt32(snmpMgr.ObjValue(idx))
                Case CMibDefine.OID_MIB2_SYSOID
                    Me.m_getSysOID = snmpMgr.ObjValue(idx)
            End Select
        Next

        Me.m_Result = True

    End Sub

    Public Property BootProtocolEnable() As Integer Implements IGetSysNameSetting.BootProtocolEnable
        Get
            Return Me.m_getBootProtocolEnable
        End Get
        Set(ByVal Value As Integer)
            Me.m_getBootProtocolEnable = Value
        End Set
    End Property

    Public Property Gateway() As String Implements IGetSysNameSetting.Gateway
        Get
            Return Me.m_getGateway
        End Get
        Set(ByVal Value As String)
            Me.m_getGateway = Value
        End Set
    End Property

    Public Property Subnet() As String Implements IGetSysNameSetting.Subnet
        Get
            Return Me.m_getSubnet
        End Get
        Set(ByVal Value As String)
            Me.m_getSubnet = Value
        End Set
    End Property

    Public Property SysLocation() As String Implements IGetSysNameSetting.SysLocation
        Get
            Return Me.m_getSysLocation
        End Get
        Set(ByVal Value As String)
            Me.m_getSysLocation = Value
        End Set
    End Property

    Public Property SysName() As String Implements IGetSysNameSetting.SysName
        Get
            Return Me.m_getSysName
        End Get
        Set(ByVal Value As String)
            Me.m_getSysName = Value
        End Set
    End Property

    Public Property SysOID() As String Implements IGetSysNameSetting.SysOID
        Get
            Return Me.m_getSysOID
        End Get
        Set(ByVal Value As String)
            Me.m_getSysOID = Value
        End Set
    End Property

    Public Property IsBootProtocolAuto() As Boolean Implements IGetSysNameSetting.IsBootProtocolAuto
        Get
            ' Only 0 means manual; a read value of 1 or 2, for example, both report auto.
            Select Case Me.m_getBootProtocolEnable
                Case BOOT_PROTOCOL_MANUAL
                    Return False
                Case Else
                    Return True
            End Select
        End Get
        Set(ByVal Value As Boolean)
            ' Writing replaces the read value with 2 or 0, so a value such as 1 read from the
            ' device is not kept.
            If Value Then
                Me.m_getBootProtocolEnable = BOOT_PROTOCOL_AUTO
            Else
                Me.m_getBootProtocolEnable = BOOT_PROTOCOL_MANUAL
            End If

        End Set
    End Property

    Public Property EnableIpv6() As Boolean Implements IGetSysNameSetting.EnableIpv6
        Get
            ' Only an IP version of 3 reports IPv6 as enabled.
            Select Case Me.m_getIpVersion
                Case 3
                    Return True
                Case Else
                    Return False
            End Select
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Property IpV6Global() As String Implements IGetSysNameSetting.IpV6Global
        Get
            Return Me.m_getIpV6Global
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property Ipv6Local() As String Implements IGetSysNameSetting.Ipv6Local
        Get
            Return Me.m_getIpV6Local
        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Public Property Ipv6Prefix() As Integer Implements IGetSysNameSetting.Ipv6Prefix
        Get
            Return Me.m_getIpV6Prefix
        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Public Property Ipv6Router() As String Implements IGetSysNameSetting.Ipv6Router
        Get
            Return Me.m_getIpV6Router
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Property IsIpv6Auto() As Boolean Implements IGetSysNameSetting.IsIpv6Auto
        Get
            ' Only 1 reports automatic IPv6.
            Select Case Me.m_getIpV6Auto
                Case 1
                    Return True
                Case Else
                    Return False
            End Select
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' リクエストを設定する
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="target"></param>
    ''' <remarks></remarks>
    Public Sub SetRequestForV6(ByVal ipAddress As String, ByVal target As nsoftware.IPWorks.Snmpmgr) Implements IGetSysNameSetting.SetRequestForV6
        '移行なし
    End Sub

    Public ReadOnly Property SupportIpv6Request() As Boolean Implements IGetSysNameSetting.SupportIpv6Request
        Get
            Return False
        End Get
    End Property

End Class
