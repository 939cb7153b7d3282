' Sends SNMP v1 set requests that change a device's IPv4 address, subnet mask, gateway and
' boot-protocol mode. CSetIpSetting holds the target address, port, communities and requested
' values. Execute picks one ISetIpSetting implementation by matching the device's system OID,
' copies the requested values into it, and lets that object fill the single variable of each
' request. In automatic mode one request turns the boot protocol on. Otherwise four requests go
' out in turn, each checked through the implementation's OnSetIpResponse handler, and the first
' reported error ends the run. The implementations differ only in OID subtree and in how the
' boot-protocol value is encoded.
Option Strict On

Imports nsoftware.IPWorks

''' <summary>
''' Runs one IP change against a single device. Set the New* properties, Port and TargetSysOID
''' before calling Execute, which reads them only when it runs.
''' </summary>
Public Class CSetIpSetting

    Private Const sIfIndex As String = ".1"
    Private m_SourceIP As String
    ''' <summary>
    ''' 161 is the standard SNMP agent port; change it through Port before Execute.
    ''' </summary>
    Private m_Port As Integer = 161
    Private m_WriteCommunityName As String
    Private m_ReadCommunityName As String
    Private m_NewIP As String
    Private m_NewSubnet As String
    Private m_NewGateway As String
    Private m_NewBootProtocolAuto As Boolean
    Private m_TargetSysOID As String
    Private oGetSysNameSetting As IGetSysNameSetting
    ''' <summary>
    ''' Holds the implementation chosen by the latest Execute call; it stays referenced after
    ''' Execute returns.
    ''' </summary>
    Private oSetIpSetting As ISetIpSetting
    Private m_Result As Boolean = False
    Private Const DEFAULT_COMMUNITY_NAME_READ As String = "public"
    Private Const DEFAULT_COMMUNITY_NAME_WRITE As String = "private"
    ''' <summary>
    ''' Name of the item most recently sent by the four-step loop in Execute. After a False return
    ''' from that loop caused by an error response, it names the item that failed. The
    ''' automatic-mode path never updates it.
    ''' </summary>
    Public LastSettingItem As String
    'ディフォルトコンストラクタは隠蔽されているために定義する意味がない
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New(ByVal sourceIP As String, ByVal TargetSysOID As String, ByVal CommunityName As String)
        ' The read community always starts as the default and can only be changed through
        ' ReadCommunityName. The CommunityName argument becomes the write community, which Execute
        ' puts on every request.
        m_SourceIP = sourceIP
        m_TargetSysOID = TargetSysOID
        m_ReadCommunityName = DEFAULT_COMMUNITY_NAME_READ
        m_WriteCommunityName = CommunityName
    End Sub


    Public Property NewIP() As String
        Get
            Return m_NewIP
        End Get
        Set(ByVal value As String)
            m_NewIP = value
        End Set
    End Property

    Public Property NewSubnet() As String
        Get
            Return m_NewSubnet
        End Get
        Set(ByVal value As String)
            m_NewSubnet = value
        End Set
    End Property

    Public Property NewGateway() As String
        Get
            Return m_NewGateway
        End Get
        Set(ByVal value As String)
            m_NewGateway = value
        End Set
    End Property

    ''' <summary>
    ''' True makes Execute send only the boot-protocol-auto request and skip the address, subnet and
    ''' gateway writes entirely.
    ''' </summary>
    Public Property NewBootProtocolAuto() As Boolean
        Get
            Return m_NewBootProtocolAuto
        End Get
        Set(ByVal value As Boolean)
            m_NewBootProtocolAuto = value
        End Set
    End Property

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

    ''' <summary>
    ''' Decides which ISetIpSetting implementation createSetRequest returns, so it must be set
    ''' correctly before Execute.
    ''' </summary>
    Public Property TargetSysOID() As String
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


    ''' <summary>
    ''' SnmpSetRequest実行処理
    ''' </summary>
    ''' <returns>実行結果ステータス</returns>
    Public Function Execute() As Boolean
        ' Declared outside the Try so the Finally block can reach it.
        Dim m_Snmpmgr As nsoftware.IPWorks.Snmpmgr = Nothing
        Try
            m_Snmpmgr = New nsoftware.IPWorks.Snmpmgr
            m_Snmpmgr.Config("ShareLocalPort=True")
            m_Snmpmgr.RemoteHost = m_SourceIP
            m_Snmpmgr.RemotePort = m_Port
            m_Snmpmgr.Community = m_WriteCommunityName
            ' Version 1 and a timeout of 1 apply to every request in this run. ObjCount = 1 means
            ' each request carries exactly one variable, which the implementations address as
            ' index 1.
            m_Snmpmgr.SNMPVersion = SnmpmgrSNMPVersions.snmpverV1
            m_Snmpmgr.Timeout = 1
            m_Snmpmgr.ObjCount = 1
            m_Snmpmgr.Community = m_WriteCommunityName

            ' Selection depends only on TargetSysOID. Any exception here ends in the Catch and a
            ' False result.
            oSetIpSetting = createSetRequest()
            oSetIpSetting.IsBootProtocolAuto = m_NewBootProtocolAuto
            oSetIpSetting.IP = m_NewIP
            oSetIpSetting.Subnet = m_NewSubnet
            oSetIpSetting.Gateway = m_NewGateway
            ' Automatic mode is a single request: the implementation fills object 1 with its
            ' boot-protocol OID and AUTO value. The run's result is whatever OnSetIpResponse
            ' recorded for that response.
            If m_NewBootProtocolAuto Then
                oSetIpSetting.SetBootProtocolAutoRequest(m_SourceIP, m_Snmpmgr)
                ' The handler is attached only around the send and removed right after. Leaving it
                ' attached would add a second subscription on the next AddHandler, so the handler
                ' would run twice per response.
                AddHandler m_Snmpmgr.OnResponse, AddressOf oSetIpSetting.OnSetIpResponse
                m_Snmpmgr.SendSetRequest()
                RemoveHandler m_Snmpmgr.OnResponse, AddressOf oSetIpSetting.OnSetIpResponse
                ' Result is written by OnSetIpResponse: False when the response carries a nonzero
                ' error status, True otherwise.
                If oSetIpSetting.Result = False Then
                    Return False
                Else
                    Return True
                End If

            End If


            ' Manual mode: with SetCount 4, each implementation sends subnet (0), gateway (1),
            ' boot protocol set to manual (2) and finally the IPv4 address (3), one request each
            ' to m_SourceIP. Because the address is last, every earlier write goes out while
            ' RemoteHost still names the address the device has been answering on.
            For index As Integer = 0 To oSetIpSetting.SetCount - 1
                oSetIpSetting.SetIpRequest(index, m_SourceIP, m_Snmpmgr)
                ' Recorded before the send, so a failure leaves the name of the failing item for
                ' the caller.
                LastSettingItem = oSetIpSetting.GetItemName(index)
                AddHandler m_Snmpmgr.OnResponse, AddressOf oSetIpSetting.OnSetIpResponse
                m_Snmpmgr.SendSetRequest()
                RemoveHandler m_Snmpmgr.OnResponse, AddressOf oSetIpSetting.OnSetIpResponse
                ' The first error stops the loop. Items already sent are not undone.
                If oSetIpSetting.Result = False Then
                    Return False
                End If
            Next

            Return True


        Catch ex As Exception
            Return False
        Finally
            ' Runs after every Return above, so the manager is released on each path.
            m_Snmpmgr.Dispose()
            m_Snmpmgr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks run in order and the first match wins, so an OID that passes more than one test gets
    ''' the earliest class; anything unmatched falls back to CSetIpSettingNDL. For example, an OID
    ''' starting 1.3.6.1.4.1.18334.1. that both CDefineFiery.IsFiery and CDefineTigris.IsTarget
    ''' reject gets CSetIpSettingTougou.
    ''' </summary>
    Private Function createSetRequest() As ISetIpSetting
        If CDefineFiery.IsFiery(m_TargetSysOID) = True Then
            Return New CSetIpSettingFiery
        End If
        If CDefineTigris.IsTarget(m_TargetSysOID) = True Then
            Return New CSetIpSettingTigris
        End If
        ' A plain prefix test that includes the trailing dot. So 1.3.6.1.4.1.18334.10.5 does not
        ' match, and neither does 1.3.6.1.4.1.18334.1 with nothing after it. A Nothing
        ' TargetSysOID that reaches this line throws NullReferenceException.
        If m_TargetSysOID.StartsWith("1.3.6.1.4.1.18334.1.") = True Then
            Return New CSetIpSettingTougou
        End If
        If CDefineTss2.IsTarget(m_TargetSysOID) = True Then
            Return New CSetIpSettingTss2
        End If
        Return New CSetIpSettingNDL

    End Function

    ''' <summary>
    ''' Mirrors createSetRequest's order and prefix rule without the CDefineFiery test, returning
    ''' IGetSysNameSetting implementations with CGetSysNameSettingNDL as the fallback.
    ''' </summary>
    Private Function createGetRequest() As IGetSysNameSetting
        If CDefineTigris.IsTarget(m_TargetSysOID) = True Then
            Return New CGetSysNameSettingTigris
        End If
        If m_TargetSysOID.StartsWith("1.3.6.1.4.1.18334.1.") = True Then
            Return New CGetSysNameSettingTougou
        End If
        If CDefineTss2.IsTarget(m_TargetSysOID) = True Then
            Return New CGetSysNameSettingTss2
        End If
        Return New CGetSysNameSettingNDL

    End Function

    ''' <summary>
    ''' Shaped as an OnResponse handler: a nonzero error status interrupts the manager that raised
    ''' the event.
    ''' </summary>
    Private Sub m_Snmpmgr_OnSetipResponse(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrResponseEventArgs)

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            mgr.Interrupt()
        End If
    End Sub
    ''' <summary>
    ''' Interrupts the sender when the error status is nonzero, then still scans every returned
    ''' variable. It copies the value of sysObjectID.0 (1.3.6.1.2.1.1.2.0, the standard MIB-II
    ''' object) into m_TargetSysOID, the field both create functions branch on.
    ''' </summary>
    Private Sub m_Snmpmgr_OnGetIpResponse(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrResponseEventArgs)

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            mgr.Interrupt()
        End If

        ' Object indexes run from 1 to ObjCount inclusive, the same 1-based numbering the set
        ' implementations use for object 1.
        For index As Integer = 1 To mgr.ObjCount
            Select Case mgr.ObjId(index)
                Case "1.3.6.1.2.1.1.2.0"
                    m_TargetSysOID = mgr.ObjValue(index)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Releases nothing: the Snmpmgr is created and disposed within each Execute call.
    ''' </summary>
    Public Sub Dispose()
    End Sub
End Class

''' <summary>
''' ISetIpSetting for OIDs that CDefineFiery.IsFiery accepts. It writes to columns of the
''' 1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1 table at instance .1, with the boot protocol at column 6
''' using 2 for automatic and 0 for manual.
''' </summary>
Public Class CSetIpSettingFiery
    Implements ISetIpSetting
    Private m_Result As Boolean
    Private m_SysOID As String

    Private m_IP As String
    Private m_Subnet As String
    Private m_Gateway As String
    Private m_BootProtocolEnable As Integer
    ''' <summary>
    ''' Number of manual-mode requests, one per SetIpRequest index 0 to 3; Execute loops exactly
    ''' this many times.
    ''' </summary>
    Private Const IP_SETTING_COUNT As Integer = 4
    Private Const BOOT_PROTOCOL_AUTO As Integer = 2
    Private Const BOOT_PROTOCOL_MANUAL As Integer = 0

    Private Const sIfIndex As String = ".1"

    Public Property Result() As Boolean Implements ISetIpSetting.Result
        Get
            Return m_Result
        End Get

        Set(ByVal value As Boolean)
            m_Result = value
        End Set
    End Property

    ''' <summary>
    ''' Called by the manager during SendSetRequest while Execute has it attached. It records the
    ''' outcome in Result and, on a nonzero error status, interrupts the manager.
    ''' </summary>
    Public Sub OnSetIpResponse(ByVal sender As System.Object, ByVal e As SnmpmgrResponseEventArgs) Implements ISetIpSetting.OnSetIpResponse

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            m_Result = False
            mgr.Interrupt()

        Else
            m_Result = True
        End If
    End Sub

    Public Property BootProtocolEnable() As Integer Implements ISetIpSetting.BootProtocolEnable
        Get
            Return m_BootProtocolEnable
        End Get
        Set(ByVal value As Integer)
            m_BootProtocolEnable = value
        End Set
    End Property

    Public Property Gateway() As String Implements ISetIpSetting.Gateway
        Get
            Return m_Gateway
        End Get
        Set(ByVal value As String)
            m_Gateway = value
        End Set
    End Property

    Public Property Subnet() As String Implements ISetIpSetting.Subnet
        Get
            Return m_Subnet
        End Get
        Set(ByVal value As String)
            m_Subnet = value
        End Set
    End Property

    Public Property SysOID() As String Implements ISetIpSetting.SysOID
        Get
            Return m_SysOID
        End Get
        Set(ByVal value As String)
            m_SysOID = value
        End Set
    End Property

    'OL3071に対応   Start
    Public Property IsBootProtocolAuto() As Boolean Implements ISetIpSetting.IsBootProtocolAuto
        Get
            ' Only 0 reads as manual; 2 and any other value, such as 1, read as automatic.
            Select Case m_BootProtocolEnable
                Case BOOT_PROTOCOL_AUTO
                    Return True
                Case BOOT_PROTOCOL_MANUAL
                    Return False
                Case Else
                    Return True
            End Select
        End Get
        Set(ByVal value As Boolean)
            If value Then
                m_BootProtocolEnable = BOOT_PROTOCOL_AUTO
            Else
                m_BootProtocolEnable = BOOT_PROTOCOL_MANUAL
            End If
        End Set
    End Property

    ''' <summary>
    ''' Relies on Execute having already set ObjCount to 1. It fills only object 1, sending the text
    ''' "2" as an SNMP integer.
    ''' </summary>
    Public Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetBootProtocolAutoRequest
        target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6.1"
        target.ObjValue(1) = BOOT_PROTOCOL_AUTO.ToString()
        target.ObjType(1) = SnmpmgrObjTypes.otInteger
    End Sub
    'OL3071に対応   End

    Public ReadOnly Property SetCount() As Integer Implements ISetIpSetting.SetCount
        Get
            Return IP_SETTING_COUNT
        End Get
    End Property

    Public Property IP() As String Implements ISetIpSetting.IP
        Get
            Return m_IP
        End Get
        Set(ByVal value As String)
            m_IP = value
        End Set
    End Property
    ''' <summary>
    ''' Fills object 1 for one step of Execute's loop. Index 2 always sends BOOT_PROTOCOL_MANUAL
    ''' ("0") rather than BootProtocolEnable, because this path runs only when automatic mode was
    ''' not requested. An index outside 0 to 3 matches no case and leaves object 1 as the previous
    ''' call set it.
    ''' </summary>
    Public Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetIpRequest
        ' Resets timeout and count on every step, so each request holds one variable.
        target.Timeout = 1
        target.ObjCount = 1

        Select Case index
            Case 0
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4.1"
                target.ObjValue(1) = m_Subnet
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5.1"
                target.ObjValue(1) = m_Gateway
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 2
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6.1"
                target.ObjValue(1) = BOOT_PROTOCOL_MANUAL.ToString()
                target.ObjType(1) = SnmpmgrObjTypes.otInteger
            Case 3
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"
                target.ObjValue(1) = m_IP
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
        End Select
    End Sub
    ''' <summary>
    ''' Labels line up with SetIpRequest's indexes and are copied into LastSettingItem by Execute;
    ''' any other index gives an empty label.
    ''' </summary>
    Public Function GetItemName(ByVal index As Integer) As String Implements ISetIpSetting.GetItemName
        Select Case index
            Case 0
                Return "Subnet"
            Case 1
                Return "Gateway"
            Case 2
                Return "BootProtocl"
            Case 3
                Return "IPv4"
            Case Else
                Return ""
        End Select


    End Function
End Class

''' <summary>
''' Fallback for any system OID that createSetRequest does not match. It uses the same four steps
''' and 2/0 boot-protocol values as CSetIpSettingFiery, but under the 1.3.6.1.4.1.2590 subtree.
''' </summary>
Public Class CSetIpSettingNDL

    Implements ISetIpSetting
    Private m_Result As Boolean
    Private m_SysOID As String

    Private m_IP As String
    Private m_Subnet As String
    Private m_Gateway As String
    Private m_BootProtocolEnable As Integer
    Private Const IP_SETTING_COUNT As Integer = 4
    Private Const BOOT_PROTOCOL_AUTO As Integer = 2
    Private Const BOOT_PROTOCOL_MANUAL As Integer = 0

    ''' <summary>
    ''' Column OIDs without an instance; the literals in SetIpRequest and SetBootProtocolAutoRequest
    ''' are these values with the instance suffix .1 added.
    ''' </summary>
    Private Const OID_KM_IPADDRESS As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.3"
    Private Const OID_KM_SUBNET As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.4"
    Private Const OID_KM_GATEWAY As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.5"
    Private Const OID_KM_USE_BOOT_PROTOCOL As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6"

    Private Const sIfIndex As String = ".1"

    Public Property Result() As Boolean Implements ISetIpSetting.Result
        Get
            Return m_Result
        End Get

        Set(ByVal value As Boolean)
            m_Result = value
        End Set
    End Property

    ''' <summary>
    ''' A nonzero error status sets Result to False and interrupts the sender; otherwise Result
    ''' becomes True.
    ''' </summary>
    Public Sub OnSetIpResponse(ByVal sender As System.Object, ByVal e As SnmpmgrResponseEventArgs) Implements ISetIpSetting.OnSetIpResponse

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            m_Result = False
            mgr.Interrupt()

        Else
            m_Result = True
        End If
    End Sub

    Public Property BootProtocolEnable() As Integer Implements ISetIpSetting.BootProtocolEnable
        Get
            Return m_BootProtocolEnable
        End Get
        Set(ByVal value As Integer)
            m_BootProtocolEnable = value
        End Set
    End Property

    Public Property Gateway() As String Implements ISetIpSetting.Gateway
        Get
            Return m_Gateway
        End Get
        Set(ByVal value As String)
            m_Gateway = value
        End Set
    End Property

    Public Property Subnet() As String Implements ISetIpSetting.Subnet
        Get
            Return m_Subnet
        End Get
        Set(ByVal value As String)
            m_Subnet = value
        End Set
    End Property

    Public Property SysOID() As String Implements ISetIpSetting.SysOID
        Get
            Return m_SysOID
        End Get
        Set(ByVal value As String)
            m_SysOID = value
        End Set
    End Property

    Public Property IsBootProtocolAuto() As Boolean Implements ISetIpSetting.IsBootProtocolAuto
        Get
            ' 0 is the only value read as manual; every other value counts as automatic.
            Select Case m_BootProtocolEnable
                Case BOOT_PROTOCOL_AUTO
                    Return True
                Case BOOT_PROTOCOL_MANUAL
                    Return False
                Case Else
                    Return True
            End Select
        End Get
        Set(ByVal value As Boolean)
            If value Then
                m_BootProtocolEnable = BOOT_PROTOCOL_AUTO
            Else
                m_BootProtocolEnable = BOOT_PROTOCOL_MANUAL
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes "2" to the boot-protocol column at instance .1 as an integer, filling only object 1.
    ''' </summary>
    Public Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetBootProtocolAutoRequest
        target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6.1"
        target.ObjValue(1) = BOOT_PROTOCOL_AUTO.ToString()
        target.ObjType(1) = SnmpmgrObjTypes.otInteger
    End Sub

    Public ReadOnly Property SetCount() As Integer Implements ISetIpSetting.SetCount
        Get
            Return IP_SETTING_COUNT
        End Get
    End Property

    Public Property IP() As String Implements ISetIpSetting.IP
        Get
            Return m_IP
        End Get
        Set(ByVal value As String)
            m_IP = value
        End Set
    End Property
    ''' <summary>
    ''' Same step order as the other implementations: subnet, gateway, manual boot protocol ("0"),
    ''' then the address last.
    ''' </summary>
    Public Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetIpRequest
        target.Timeout = 1
        target.ObjCount = 1

        Select Case index
            Case 0
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.4.1"
                target.ObjValue(1) = m_Subnet
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 1
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.5.1"
                target.ObjValue(1) = m_Gateway
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 2
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6.1"
                target.ObjValue(1) = BOOT_PROTOCOL_MANUAL.ToString()
                target.ObjType(1) = SnmpmgrObjTypes.otInteger
            Case 3
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.3.1"
                target.ObjValue(1) = m_IP
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
        End Select
    End Sub
    ''' <summary>
    ''' Must stay aligned with SetIpRequest's index order, or LastSettingItem will name the wrong
    ''' step.
    ''' </summary>
    Public Function GetItemName(ByVal index As Integer) As String Implements ISetIpSetting.GetItemName
        Select Case index
            Case 0
                Return "Subnet"
            Case 1
                Return "Gateway"
            Case 2
                Return "BootProtocl"
            Case 3
                Return "IPv4"
            Case Else
                Return ""
        End Select


    End Function
End Class


''' <summary>
''' Selected when CDefineTigris.IsTarget accepts the OID after the IsFiery test has failed. Its OIDs
''' and 2/0 values match CSetIpSettingFiery exactly.
''' </summary>
Public Class CSetIpSettingTigris
    Implements ISetIpSetting
    Private m_Result As Boolean
    Private m_SysOID As String

    Private m_IP As String
    Private m_Subnet As String
    Private m_Gateway As String
    Private m_BootProtocolEnable As Integer
    Private Const IP_SETTING_COUNT As Integer = 4
    Private Const BOOT_PROTOCOL_AUTO As Integer = 2
    Private Const BOOT_PROTOCOL_MANUAL As Integer = 0


    Private Const sIfIndex As String = ".1"

    Public Property Result() As Boolean Implements ISetIpSetting.Result
        Get
            Return m_Result
        End Get

        Set(ByVal value As Boolean)
            m_Result = value
        End Set
    End Property

    ''' <summary>
    ''' Records the outcome of each set response in Result and interrupts the sender on a nonzero
    ''' error status.
    ''' </summary>
    Public Sub OnSetIpResponse(ByVal sender As System.Object, ByVal e As SnmpmgrResponseEventArgs) Implements ISetIpSetting.OnSetIpResponse

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            m_Result = False
            mgr.Interrupt()

        Else
            m_Result = True
        End If
    End Sub

    Public Property BootProtocolEnable() As Integer Implements ISetIpSetting.BootProtocolEnable
        Get
            Return m_BootProtocolEnable
        End Get
        Set(ByVal value As Integer)
            m_BootProtocolEnable = value
        End Set
    End Property

    Public Property Gateway() As String Implements ISetIpSetting.Gateway
        Get
            Return m_Gateway
        End Get
        Set(ByVal value As String)
            m_Gateway = value
        End Set
    End Property

    Public Property Subnet() As String Implements ISetIpSetting.Subnet
        Get
            Return m_Subnet
        End Get
        Set(ByVal value As String)
            m_Subnet = value
        End Set
    End Property

    Public Property SysOID() As String Implements ISetIpSetting.SysOID
        Get
            Return m_SysOID
        End Get
        Set(ByVal value As String)
            m_SysOID = value
        End Set
    End Property

    'OL3071に対応   Start
    Public Property IsBootProtocolAuto() As Boolean Implements ISetIpSetting.IsBootProtocolAuto
        Get
            ' Any value other than 0 reads as automatic.
            Select Case m_BootProtocolEnable
                Case BOOT_PROTOCOL_AUTO
                    Return True
                Case BOOT_PROTOCOL_MANUAL
                    Return False
                Case Else
                    Return True
            End Select
        End Get
        Set(ByVal value As Boolean)
            If value Then
                m_BootProtocolEnable = BOOT_PROTOCOL_AUTO
            Else
                m_BootProtocolEnable = BOOT_PROTOCOL_MANUAL
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same object and value as CSetIpSettingFiery's automatic request: column 6, instance .1, text
    ''' "2".
    ''' </summary>
    Public Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetBootProtocolAutoRequest
        target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6.1"
        target.ObjValue(1) = BOOT_PROTOCOL_AUTO.ToString()
        target.ObjType(1) = SnmpmgrObjTypes.otInteger
    End Sub
    'OL3071に対応   End

    Public ReadOnly Property SetCount() As Integer Implements ISetIpSetting.SetCount
        Get
            Return IP_SETTING_COUNT
        End Get
    End Property

    Public Property IP() As String Implements ISetIpSetting.IP
        Get
            Return m_IP
        End Get
        Set(ByVal value As String)
            m_IP = value
        End Set
    End Property

    ''' <summary>
    ''' Step order must match GetItemName below so that LastSettingItem names the right item.
    ''' </summary>
    Public Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetIpRequest
        target.Timeout = 1
        target.ObjCount = 1

        Select Case index
            Case 0
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4.1"
                target.ObjValue(1) = m_Subnet
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5.1"
                target.ObjValue(1) = m_Gateway
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 2
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6.1"
                target.ObjValue(1) = BOOT_PROTOCOL_MANUAL.ToString()
                target.ObjType(1) = SnmpmgrObjTypes.otInteger
            Case 3
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"
                target.ObjValue(1) = m_IP
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
        End Select
    End Sub

    Public Function GetItemName(ByVal index As Integer) As String Implements ISetIpSetting.GetItemName
        Select Case index
            Case 0
                Return "Subnet"
            Case 1
                Return "Gateway"
            Case 2
                Return "BootProtocl"
            Case 3
                Return "IPv4"
            Case Else
                Return ""
        End Select

    End Function
End Class
''' <summary>
''' Selected for OIDs beginning 1.3.6.1.4.1.18334.1. that the Fiery and Tigris tests reject. Unlike
''' the others, it writes the boot-protocol setting to column 7 and treats that value as a bit
''' field.
''' </summary>
Public Class CSetIpSettingTougou
    Implements ISetIpSetting


    Private m_Result As Boolean
    Private m_SysOID As String

    Private m_IP As String
    Private m_Subnet As String
    Private m_Gateway As String
    Private m_BootProtocolEnable As Integer

    Private Const IP_SETTING_COUNT As Integer = 4
    ''' <summary>
    ''' Sent as the texts "29" and "17". In binary, &amp;H1D is 00011101 and &amp;H11 is 00010001,
    ''' so they differ only in bits 2 and 3: the bits IsBootProtocolAuto tests and sets.
    ''' </summary>
    Private Const BOOT_PROTOCOL_AUTO As Integer = &H1D
    Private Const BOOT_PROTOCOL_MANUAL As Integer = &H11

    Private Const OID_KM_IPADDRESS As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3"
    Private Const OID_KM_SUBNET As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4"
    Private Const OID_KM_GATEWAY As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5"
    ''' <summary>
    ''' Column of the boot-protocol bit field; the requests add instance suffix .1.
    ''' </summary>
    Private Const OID_KM_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7"


    Private Const sIfIndex As String = ".1"

    Public Property Result() As Boolean Implements ISetIpSetting.Result
        Get
            Return m_Result
        End Get

        Set(ByVal value As Boolean)
            m_Result = value
        End Set
    End Property

    ''' <summary>
    ''' A nonzero error status sets Result to False and interrupts the sender; otherwise Result
    ''' becomes True.
    ''' </summary>
    Public Sub OnSetIpResponse(ByVal sender As System.Object, ByVal e As SnmpmgrResponseEventArgs) Implements ISetIpSetting.OnSetIpResponse

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            m_Result = False
            mgr.Interrupt()

        Else
            m_Result = True
        End If
    End Sub

    Public Property BootProtocolEnable() As Integer Implements ISetIpSetting.BootProtocolEnable
        Get
            Return m_BootProtocolEnable
        End Get
        Set(ByVal value As Integer)
            m_BootProtocolEnable = value
        End Set
    End Property

    Public Property Gateway() As String Implements ISetIpSetting.Gateway
        Get
            Return m_Gateway
        End Get
        Set(ByVal value As String)
            m_Gateway = value
        End Set
    End Property

    Public Property Subnet() As String Implements ISetIpSetting.Subnet
        Get
            Return m_Subnet
        End Get
        Set(ByVal value As String)
            m_Subnet = value
        End Set
    End Property

    Public Property SysOID() As String Implements ISetIpSetting.SysOID
        Get
            Return m_SysOID
        End Get
        Set(ByVal value As String)
            m_SysOID = value
        End Set
    End Property

    Public Property IsBootProtocolAuto() As Boolean Implements ISetIpSetting.IsBootProtocolAuto
        Get
            ' A BitArray built from one byte numbers bit 0 as the least significant, so bits 2 and
            ' 3 carry the values 4 and 8. Either bit set reads as automatic: &H1D (29) gives True,
            ' while &H11 (17) and the initial 0 give False. Convert.ToByte throws
            ' OverflowException for values below 0 or above 255.
            Dim BA As New BitArray(New Byte() {System.Convert.ToByte(m_BootProtocolEnable)})
            If BA.Item(2) = True OrElse BA.Item(3) = True Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            ' Sets or clears both bits and keeps the rest. Clearing from &H1D yields &H11, setting
            ' from &H11 yields &H1D, and setting from 0 yields &H0C (12).
            Dim BA As New BitArray(New Byte() {System.Convert.ToByte(m_BootProtocolEnable)})
            If (value) Then
                BA.Set(2, True)
                BA.Set(3, True)
            Else
                BA.Set(2, False)
                BA.Set(3, False)
            End If
            Dim ret(0) As Byte
            ' CopyTo packs the eight bits back into one byte with the same bit order, which then
            ' replaces the stored value.
            BA.CopyTo(ret, 0)
            m_BootProtocolEnable = ret(0)
        End Set
    End Property

    ''' <summary>
    ''' Sends BOOT_PROTOCOL_AUTO as the text "29" to column 7 at instance .1. The whole byte is
    ''' written, not just bits 2 and 3.
    ''' </summary>
    Public Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetBootProtocolAutoRequest
        target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7.1"
        target.ObjValue(1) = BOOT_PROTOCOL_AUTO.ToString()
        target.ObjType(1) = SnmpmgrObjTypes.otInteger
    End Sub

    Public ReadOnly Property SetCount() As Integer Implements ISetIpSetting.SetCount
        Get
            Return IP_SETTING_COUNT
        End Get
    End Property

    Public Property IP() As String Implements ISetIpSetting.IP
        Get
            Return m_IP
        End Get
        Set(ByVal value As String)
            m_IP = value
        End Set
    End Property
    ''' <summary>
    ''' Index 2 writes "17" to the column 7 object; the other steps use the same columns as the
    ''' other implementations under the 18334 subtree.
    ''' </summary>
    Public Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetIpRequest
        target.Timeout = 1
        target.ObjCount = 1

        Select Case index
            Case 0
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4.1"
                target.ObjValue(1) = m_Subnet
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5.1"
                target.ObjValue(1) = m_Gateway
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 2
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7.1"
                target.ObjValue(1) = BOOT_PROTOCOL_MANUAL.ToString()
                target.ObjType(1) = SnmpmgrObjTypes.otInteger
            Case 3
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3.1"
                target.ObjValue(1) = m_IP
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
        End Select
    End Sub

    ''' <summary>
    ''' Labels follow SetIpRequest's index order so LastSettingItem names the step that failed.
    ''' </summary>
    Public Function GetItemName(ByVal index As Integer) As String Implements ISetIpSetting.GetItemName
        Select Case index
            Case 0
                Return "Subnet"
            Case 1
                Return "Gateway"
            Case 2
                Return "BootProtocl"
            Case 3
                Return "IPv4"
            Case Else
                Return ""
        End Select

    End Function
End Class
''' <summary>
''' Selected when CDefineTss2.IsTarget accepts the OID and every earlier test has failed. Its OIDs
''' and values match CSetIpSettingNDL: the 2590 subtree with 2/0 boot-protocol values.
''' </summary>
Public Class CSetIpSettingTss2
    Implements ISetIpSetting
    Private m_Result As Boolean
    Private m_SysOID As String

    Private m_IP As String
    Private m_Subnet As String
    Private m_Gateway As String
    Private m_BootProtocolEnable As Integer
    Private Const IP_SETTING_COUNT As Integer = 4
    Private Const BOOT_PROTOCOL_AUTO As Integer = 2
    Private Const BOOT_PROTOCOL_MANUAL As Integer = 0

    ''' <summary>
    ''' Same columns as CSetIpSettingNDL; the request literals add the instance suffix .1.
    ''' </summary>
    Private Const OID_KM_IPADDRESS As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.3"
    Private Const OID_KM_SUBNET As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.4"
    Private Const OID_KM_GATEWAY As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.5"
    Private Const OID_KM_USE_BOOT_PROTOCOL As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6"

    Private Const sIfIndex As String = ".1"

    Public Property Result() As Boolean Implements ISetIpSetting.Result
        Get
            Return m_Result
        End Get

        Set(ByVal value As Boolean)
            m_Result = value
        End Set
    End Property

    ''' <summary>
    ''' A nonzero error status sets Result to False and interrupts the sender; otherwise Result
    ''' becomes True.
    ''' </summary>
    Public Sub OnSetIpResponse(ByVal sender As System.Object, ByVal e As SnmpmgrResponseEventArgs) Implements ISetIpSetting.OnSetIpResponse

        Dim mgr As Snmpmgr
        mgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            m_Result = False
            mgr.Interrupt()

        Else
            m_Result = True
        End If
    End Sub

    Public Property BootProtocolEnable() As Integer Implements ISetIpSetting.BootProtocolEnable
        Get
            Return m_BootProtocolEnable
        End Get
        Set(ByVal value As Integer)
            m_BootProtocolEnable = value
        End Set
    End Property

    Public Property Gateway() As String Implements ISetIpSetting.Gateway
        Get
            Return m_Gateway
        End Get
        Set(ByVal value As String)
            m_Gateway = value
        End Set
    End Property

    Public Property Subnet() As String Implements ISetIpSetting.Subnet
        Get
            Return m_Subnet
        End Get
        Set(ByVal value As String)
            m_Subnet = value
        End Set
    End Property

    Public Property SysOID() As String Implements ISetIpSetting.SysOID
        Get
            Return m_SysOID
        End Get
        Set(ByVal value As String)
            m_SysOID = value
        End Set
    End Property

    Public Property IsBootProtocolAuto() As Boolean Implements ISetIpSetting.IsBootProtocolAuto
        Get
            ' Only 0 reads as manual; any other value reads as automatic.
            Select Case m_BootProtocolEnable
                Case BOOT_PROTOCOL_AUTO
                    Return True
                Case BOOT_PROTOCOL_MANUAL
                    Return False
                Case Else
                    Return True
            End Select
        End Get
        Set(ByVal value As Boolean)
            If value Then
                m_BootProtocolEnable = BOOT_PROTOCOL_AUTO
            Else
                m_BootProtocolEnable = BOOT_PROTOCOL_MANUAL
            End If
        End Set
    End Property

    ''' <summary>
    ''' Writes "2" to column 6 at instance .1, relying on Execute's ObjCount of 1.
    ''' </summary>
    Public Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetBootProtocolAutoRequest
        target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6.1"
        target.ObjValue(1) = BOOT_PROTOCOL_AUTO.ToString()
        target.ObjType(1) = SnmpmgrObjTypes.otInteger
    End Sub

    Public ReadOnly Property SetCount() As Integer Implements ISetIpSetting.SetCount
        Get
            Return IP_SETTING_COUNT
        End Get
    End Property

    Public Property IP() As String Implements ISetIpSetting.IP
        Get
            Return m_IP
        End Get
        Set(ByVal value As String)
            m_IP = value
        End Set
    End Property

    ''' <summary>
    ''' Step order: subnet, gateway, manual boot protocol ("0"), then the address last. Indexes
    ''' outside 0 to 3 leave object 1 unchanged.
    ''' </summary>
    Public Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr) Implements ISetIpSetting.SetIpRequest
        target.Timeout = 1
        target.ObjCount = 1

        Select Case index
            Case 0
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.4.1"
                target.ObjValue(1) = m_Subnet
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 1
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.5.1"
                target.ObjValue(1) = m_Gateway
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
            Case 2
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6.1"
                target.ObjValue(1) = BOOT_PROTOCOL_MANUAL.ToString()
                target.ObjType(1) = SnmpmgrObjTypes.otInteger
            Case 3
                target.ObjId(1) = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.3.1"
                target.ObjValue(1) = m_IP
                target.ObjType(1) = SnmpmgrObjTypes.otIPAddress
        End Select
    End Sub
    ''' <summary>
    ''' Keep aligned with SetIpRequest so that LastSettingItem names the right step.
    ''' </summary>
    Public Function GetItemName(ByVal index As Integer) As String Implements ISetIpSetting.GetItemName
        Select Case index
            Case 0
                Return "Subnet"
            Case 1
                Return "Gateway"
            Case 2
                Return "BootProtocl"
            Case 3
                Return "IPv4"
            Case Else
                Return ""
        End Select


    End Function

End Class
