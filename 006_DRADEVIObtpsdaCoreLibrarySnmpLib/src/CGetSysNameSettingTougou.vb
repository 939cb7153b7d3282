''' <summary>
''' Collects a device's system name, location, boot-protocol bits, gateway and subnet over SNMP, and
''' through a second request its IP version and IPv6 settings, keeping the answers for the
''' IGetSysNameSetting properties. SetRequest and SetRequestForV6 each reset an Snmpmgr's object
''' list and load their own ids. OnGetIpResponse handles the replies to both: it matches each
''' returned OID against the union of both lists, so a reply fills only its own fields and leaves
''' the others as they were, and it sets Result to True. Boot protocol is held as a bit field in
''' which IsBootProtocolAuto reads and changes only bits 2 and 3. IPv6 addresses arrive as bytes
''' that IPUtility turns into text.
''' </summary>
Public Class CGetSysNameSettingTougou
    Implements IGetSysNameSetting

    ''' <summary>
    ''' Set to True after every handled reply, whether it answered SetRequest or SetRequestForV6.
    ''' </summary>
    Private m_Result As Boolean
    Private m_getSysOID As String
    Private m_getSysName As String
    Private m_getSysLocation As String
    Private m_getSubnet As String
    Private m_getGateway As String
    ''' <summary>
    ''' Bit field from OID_KM_BOOT_PROTOCOL_ENABLE; it must fit in a byte (0 to 255), because
    ''' IsBootProtocolAuto converts it with Convert.ToByte, which throws outside that range.
    ''' </summary>
    Private m_getBootProtocolEnable As Integer
    Private m_getIpVersion As Integer
    Private m_getIpV6Auto As Integer
    Private m_getIpV6Local As String
    Private m_getIpV6Global As String
    Private m_getIpV6Router As String
    Private m_getIpV6Prefix As Integer

    ''' <summary>
    ''' 29 and 17 differ only in bits 2 and 3 (29 = 17 + 4 + 8), the two bits IsBootProtocolAuto
    ''' tests and sets.
    ''' </summary>
    Private Const BOOT_PROTOCOL_AUTO As Integer = 29
    Private Const BOOT_PROTOCOL_MANUAL As Integer = 17


    Public Sub SetRequest(ByVal ip As String, ByVal target As nsoftware.IPWorks.Snmpmgr) Implements IGetSysNameSetting.SetRequest
        target.Timeout = 3
        target.RemoteHost = ip

        target.ObjCount = 0
        target.ObjCount = 5

        target.ObjId(1) = CMibDefine.OID_MIB2_SYSNAME
        target.ObjId(2) = CMibDefine.OID_MIB2_SYSLOCATION
        ' Reads the bit field at OID_KM_BOOT_PROTOCOL_ENABLE, not the OID_KM_USE_BOOT_PROTOCOL
        ' value that the Tigris variant reads.
        target.ObjId(3) = CMibDefine.OID_KM_BOOT_PROTOCOL_ENABLE & ".1"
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

        ' An error status interrupts the manager, yet the objects are still copied and Result is
        ' still set.
        If e.ErrorStatus <> 0 Then
            snmpMgr.Interrupt()
        End If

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
                Case CMibDefine.OID_KM_BOOT_PROTOCOL_ENABLE & ".1"
                    Me.m_getBootProtocolEnable = Convert.ToInt32(snmpMgr.ObjValue(idx))
                Case CMibDefine.OID_MIB2_SYSOID
                    Me.m_getSysOID = snmpMgr.ObjValue(idx)
                ' These cases match the ids loaded by SetRequestForV6; the IPv6 constants already
                ' end in their instance, so nothing is appended here.
                Case CMibDefine.OID_KMIPVERSION
                    Me.m_getIpVersion = Convert.ToInt32(snmpMgr.ObjValue(idx))
                Case CMibDefine.OID_IPV6AUTO
                    Me.m_getIpV6Auto = Convert.ToInt32(snmpMgr.ObjValue(idx))
                Case CMibDefine.OID_IPV6GLOBAL
                    ' Address objects are taken as raw bytes through ObjValueB rather than as
                    ' text, and are formatted by IPUtility.ByteArrayToIpV6String.
                    Me.m_getIpV6Global = IPUtility.ByteArrayToIpV6String(snmpMgr.ObjValueB(idx))
                Case CMibDefine.OID_IPV6LOCAL
                    Me.m_getIpV6Local = IPUtility.ByteArrayToIpV6String(snmpMgr.ObjValueB(idx))
                Case CMibDefine.OID_IPV6ROUTER
                    Me.m_getIpV6Router = IPUtility.ByteArrayToIpV6String(snmpMgr.ObjValueB(idx))
                Case CMibDefine.OID_IPV6PREFIX
                    Me.m_getIpV6Prefix = Convert.ToInt32(snmpMgr.ObjValue(idx))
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
            'BOOT_PROTOCOL_AUTOビットマスク
            Dim getVal As Byte() = New Byte() {Convert.ToByte(Me.m_getBootProtocolEnable)}
            ' The single byte becomes an eight-entry bit array whose index 0 is the lowest bit.
            Dim ba As BitArray = New BitArray(getVal)
            ' For 29 (binary 11101), bits 0, 2, 3 and 4 are set, so auto is reported; 17 (binary
            ' 10001) has neither bit 2 nor bit 3 set and reads as manual.
            If ba.Get(2) OrElse ba.Get(3) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            Dim setVal As Byte()
            ' Starts from the current value, so the bits other than 2 and 3 survive the change.
            setVal = New Byte() {Convert.ToByte(Me.m_getBootProtocolEnable)}
            Dim ba As BitArray = New BitArray(setVal)

            ' Bits 2 and 3 are set or cleared together: setting from 17 gives 17 + 4 + 8 = 29, and
            ' clearing from 29 gives 17.
            If Value Then
                ba.Set(2, True)
                ba.Set(3, True)
            Else
                ba.Set(2, False)
                ba.Set(3, False)
            End If
            'd) 各ビット値を配列に変換
            ba.CopyTo(setVal, 0)
            'e) Byte の値を取得
            Me.m_getBootProtocolEnable = setVal(0)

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
            ' Only 1 reports automatic IPv6; the value comes from OID_IPV6AUTO in the
            ' SetRequestForV6 reply.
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

        target.Timeout = 3
        target.RemoteHost = ipAddress

        target.ObjCount = 0
        ' Resetting to 0 first ensures no id from SetRequest remains among the six IPv6 slots.
        target.ObjCount = 6

        target.ObjId(1) = CMibDefine.OID_KMIPVERSION
        target.ObjId(2) = CMibDefine.OID_IPV6AUTO
        target.ObjId(3) = CMibDefine.OID_IPV6GLOBAL
        target.ObjId(4) = CMibDefine.OID_IPV6LOCAL
        target.ObjId(5) = CMibDefine.OID_IPV6ROUTER
        target.ObjId(6) = CMibDefine.OID_IPV6PREFIX

    End Sub

    Public ReadOnly Property SupportIpv6Request() As Boolean Implements IGetSysNameSetting.SupportIpv6Request
        Get
            ' Returns True, and SetRequestForV6 in this class does load six ids.
            Return True
        End Get
    End Property

End Class
