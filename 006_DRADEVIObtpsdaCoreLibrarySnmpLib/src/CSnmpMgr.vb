' Wraps one long-lived IPWorks Snmpmgr that sends SNMPv1 set and get requests and reports their
' replies through events. SetValue and GetIP each configure the current manager, attach a response
' handler and send. That handler detaches itself, interrupts and disposes the manager, and builds
' a new one through RecreateSnmpmgr before it raises OnAutoIpSetSuccess or OnGetIpResponse. Each
' request reuses the current manager, so a second request sent before the first reply reconfigures
' the same object.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Net.Sockets
Imports nsoftware.IPWorks
Imports System.Net


Public Class CSnmpMgr

#Region "SNMP-VALUE‚ÌŠî–{Šg’£"
    Const OID_KM_IPADDRESS As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3"
    Const OID_KM_SUBNET As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4"
    Const OID_KM_GATEWAY As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5"
    Const OID_KM_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7"
    Const sIfIndex As String = ".1"
#Region "EventHandler"

    ''' <summary>
    ''' Raised from the set-reply handler with the reply's source address, whatever the reply's
    ''' error status.
    ''' </summary>
    Public Event OnAutoIpSetSuccess(ByVal sender As Object, ByVal newAddress As String)
    ''' <summary>
    ''' ip is the reply's source address, not a value read from the device. The other three values
    ''' come from the objects GetIP requests.
    ''' </summary>
    Public Event OnGetIpResponse(ByVal ip As String, ByVal subnet As String, ByVal gateway As String, ByVal bootProtocolEnable As Integer)
#End Region
    Public Enum EObjectType
        OctetString
        IPAddress
        Oid
        IntegerData
    End Enum
#End Region

#Region " SNMP,Set,Event "
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new instance in RecreateSnmpmgr moves the
    ''' OnError Handles link to that instance. Handlers added with AddHandler do not carry over, so
    ''' each request adds its own.
    ''' </summary>
    Friend WithEvents m_Snmpmgr As New nsoftware.IPWorks.Snmpmgr
    Public Sub New()
        m_Snmpmgr.Config("ShareLocalPort=True")
    End Sub

    ''' <summary>
    ''' Š¯‚ÉÝ’è‚ª‚³‚ê‚Ä‚¢‚éƒRƒ~ƒ…ƒjƒeƒBƒl[ƒ€‚ł̑‚č‚ð‚µ‚½‚¢ê‡
    ''' </summary>
    ''' <param name="IP"></param>
    ''' <param name="Community"></param>
    ''' <param name="Oid"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Public Sub SetValue(ByVal IP As String, ByVal Community As String, ByVal Oid As String, ByVal Value As Object, ByVal objectType As EObjectType)
        ' Value is sent as text from Convert.ToString and typed by objectType; a value outside the
        ' listed enum cases falls back to octet string.
        m_Snmpmgr.RemoteHost = IP
        m_Snmpmgr.Community = Community
        m_Snmpmgr.SNMPVersion = SnmpmgrSNMPVersions.snmpverV1
        m_Snmpmgr.ObjCount = 1
        ' The timeout here is 0, while the Execute methods in other classes use one second; the
        ' outcome is handled only in m_Snmpmgr_OnSetipResponse.
        m_Snmpmgr.Timeout = 0
        m_Snmpmgr.ObjId(1) = Oid
        m_Snmpmgr.ObjValue(1) = System.Convert.ToString(Value)
        Select Case objectType

            Case EObjectType.IntegerData
                m_Snmpmgr.ObjType(1) = SnmpmgrObjTypes.snmptypeInteger
            Case EObjectType.IPAddress
                m_Snmpmgr.ObjType(1) = SnmpmgrObjTypes.snmptypeIPAddress
            Case EObjectType.OctetString
                m_Snmpmgr.ObjType(1) = SnmpmgrObjTypes.snmptypeOctetString
            Case EObjectType.Oid
                m_Snmpmgr.ObjType(1) = SnmpmgrObjTypes.snmptypeObjectId
            Case Else
                m_Snmpmgr.ObjType(1) = SnmpmgrObjTypes.snmptypeOctetString

        End Select
        AddHandler m_Snmpmgr.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse
        m_Snmpmgr.SendSetRequest()
    End Sub

    Private Sub m_Snmpmgr_OnSetipResponse(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrResponseEventArgs)
        Dim snmp As nsoftware.IPWorks.Snmpmgr = CType(sender, nsoftware.IPWorks.Snmpmgr)
        ' The handler detaches before anything else. The sending manager is then disposed and
        ' replaced before the event is raised, so a listener that starts a new request gets a
        ' fresh manager.
        RemoveHandler snmp.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse
        snmp.Interrupt()
        snmp.Dispose()
        RecreateSnmpmgr()
        RaiseEvent OnAutoIpSetSuccess(Me, e.SourceAddress)
    End Sub

    Private Sub RecreateSnmpmgr()
        m_Snmpmgr = New nsoftware.IPWorks.Snmpmgr
        m_Snmpmgr.Config("ShareLocalPort=True")
    End Sub

    ''' <summary>
    ''' —vŒ¡”‚ðŒŸõ‚·‚é
    ''' </summary>
    ''' <param name="target"></param>
    ''' <remarks></remarks>
    Public Sub GetIP(ByVal TargetIp As String, ByVal Community As String)
        ' Requests the subnet, gateway and boot-protocol objects with the .1 suffix. The device IP
        ' is not requested because the reply handler takes it from the source address.
        m_Snmpmgr.RemoteHost = TargetIp
        m_Snmpmgr.Community = Community
        m_Snmpmgr.SNMPVersion = SnmpmgrSNMPVersions.snmpverV1
        m_Snmpmgr.Timeout = 0

        'ó‚¯Žæ‚é”‚Ìƒf[ƒ^‚Ì”
        m_Snmpmgr.ObjCount = 3

        'ó‚¯Žæ‚é”‚Ìƒf[ƒ^ID
        m_Snmpmgr.ObjId(1) = OID_KM_SUBNET & sIfIndex
        m_Snmpmgr.ObjId(2) = OID_KM_GATEWAY & sIfIndex
        m_Snmpmgr.ObjId(3) = OID_KM_BOOT_PROTOCOL_ENABLE & sIfIndex
        'Response “o˜^
        AddHandler m_Snmpmgr.OnResponse, AddressOf m_Snmpmgr_OnGetipResponse
        m_Snmpmgr.SendGetRequest()
    End Sub

    ''' <summary>
    ''' Only a reply with error status 0 fills the values and raises OnGetIpResponse. On error the
    ''' manager is still replaced but no event is raised. Objects are matched by OID, so their order
    ''' in the reply does not matter, and a missing object leaves "" or 0.
    ''' </summary>
    Private Sub m_Snmpmgr_OnGetipResponse(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrResponseEventArgs)

        Dim snmp As nsoftware.IPWorks.Snmpmgr = CType(sender, nsoftware.IPWorks.Snmpmgr)
        Dim bootProtocolEnable As Integer
        Dim ip As String = ""
        Dim Subnet As String = ""
        Dim gateway As String = ""
        ip = e.SourceAddress
        Dim index As Integer
        If e.ErrorStatus = 0 Then
        For index = 1 To snmp.ObjCount
            Select Case snmp.ObjId(index)
                Case OID_KM_SUBNET & sIfIndex
                    Subnet = snmp.ObjValue(index)
                Case OID_KM_GATEWAY & sIfIndex
                    gateway = snmp.ObjValue(index)
                Case OID_KM_BOOT_PROTOCOL_ENABLE & sIfIndex
                    bootProtocolEnable = System.Convert.ToInt32(snmp.ObjValue(index))
            End Select
        Next index
        End If
        RemoveHandler m_Snmpmgr.OnResponse, AddressOf m_Snmpmgr_OnGetipResponse
        m_Snmpmgr.Interrupt()
        m_Snmpmgr.Dispose()
        RecreateSnmpmgr()
        If e.ErrorStatus = 0 Then
            RaiseEvent OnGetIpResponse(ip, Subnet, gateway, bootProtocolEnable)
        End If
    End Sub
    ''' <summary>
    ''' Interrupts and disposes the current manager without recreating it, so requests made
    ''' afterwards use a disposed object.
    ''' </summary>
    Public Sub Dispose()
        m_Snmpmgr.Interrupt()
        m_Snmpmgr.Dispose()
    End Sub

    Private Sub m_Snmpmgr_OnError(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrErrorEventArgs) Handles m_Snmpmgr.OnError

    End Sub
#End Region

End Class
