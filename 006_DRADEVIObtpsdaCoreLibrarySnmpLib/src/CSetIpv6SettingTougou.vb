' Builds single-object SNMP set requests that turn off a device's automatic IPv6 configuration and
' write its prefix length, global address and router, and records whether the device accepted
' them. Each index from 0 to SetCount - 1 names one step, and SetIpRequest and GetSettingItemName
' use the same numbering. OnSetIpResponse updates Result from each reply's error status.
' SetBootProtocolAutoRequest writes to the same auto-configuration object and turns it back on.
Imports nsoftware.IPWorks
Imports System.Net

Public Class CSetIpv6SettingTougou
    Private m_Result As Boolean
    Private m_SysOID As String
    Private m_IP As String

    Private m_NewIPv6AutoConfig As Boolean
    Private m_NewIPv6Global As String
    Private m_NewIPv6Local As String
    Private m_NewIPv6Router As String
    Private m_NewIPv6PrefixLength As Int32

#Region "Property"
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

    Public Property Result() As Boolean
        Get
            Return m_Result
        End Get
        Set(ByVal value As Boolean)
            m_Result = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Result becomes True only for a reply with error status 0. Otherwise it is set to False and
    ''' the pending operation is interrupted.
    ''' </summary>
    Public Sub OnSetIpResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)
        Dim snmp As Snmpmgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            m_Result = False
            snmp.Interrupt()
            Exit Sub
        End If
        m_Result = True
    End Sub


    ''' <summary>
    ''' Matches the four indexes 0 to 3 that SetIpRequest and GetSettingItemName handle, so all
    ''' three must change together.
    ''' </summary>
    Private Const IP_SETTING_COUNT As Integer = 4
    ''' <summary>
    ''' 
    ''' ¥‘SNMP‚Ì‹@Ží‚É‚à‚Ù‚Ú‚Ù‘Ήž‚·‚é‚Ì‚Å“Á’è‚ÌƒŠƒNƒGƒXƒg‚Ì¶¬‚ð‚µ‚Ä‚í‚éBBB
    ''' 
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="target"></param>
    ''' <remarks></remarks>
    Public Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr)
        ' Writes IPV6AUTOCONFIG_ENABLE (1) to the OID that SetIpRequest step 0 sets to 2,
        ' reversing that step. It replaces whatever objects target held with this one integer.
        target.ObjCount = 1
        target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.2.1"
        target.ObjValue(1) = System.Convert.ToString(IPV6AUTOCONFIG_ENABLE)
        target.ObjType(1) = SnmpmgrObjTypes.snmptypeInteger
    End Sub
    ''' <summary>
    ''' These are the values written to the auto-configuration OID: 1 for enable and 2 for disable.
    ''' </summary>
    Private Const IPV6AUTOCONFIG_ENABLE As Integer = 1
    Private Const IPV6AUTOCONFIG_DISABLE As Integer = 2


    Public ReadOnly Property SetCount() As Integer
        Get
            Return IP_SETTING_COUNT
        End Get
    End Property

    Public Property IP() As String
        Get
            Return m_IP
        End Get
        Set(ByVal value As String)
            m_IP = value
        End Set
    End Property
    ''' <summary>
    ''' Any index outside 0 to 3 returns "", so a label lookup never throws.
    ''' </summary>
    Public Function GetSettingItemName(ByVal index As Integer) As String
        Select Case index
            Case 0
                Return "IPv6AutoConfig"
            Case 1
                Return "IPv6PrefixLength"
            Case 2
                Return "IPv6Global"
            Case 3
                Return "IPv6Router"
            Case Else

        End Select
        Return ""
    End Function

    Public Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr)

        ' Timeout is set to one second before the index is checked, so an out-of-range index still
        ' changes it while leaving the objects untouched.
        target.Timeout = 1

        Select Case index
            ' Step 0 writes 2 (disable) to the auto-configuration OID before the static values of
            ' steps 1 to 3.
            Case 0
                target.ObjCount = 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.2.1"
                target.ObjValue(1) = System.Convert.ToString(IPV6AUTOCONFIG_DISABLE)
                target.ObjType(1) = SnmpmgrObjTypes.snmptypeInteger
            ' The prefix length is sent as an integer in text form; for example, 64 becomes "64"
            ' in ObjValue.
            Case 1
                target.ObjCount = 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.6.1"
                target.ObjValue(1) = System.Convert.ToString(m_NewIPv6PrefixLength)
                target.ObjType(1) = SnmpmgrObjTypes.snmptypeInteger
            ' Addresses are converted by IPUtility.IpV6StringToByteArray and set as raw bytes
            ' through ObjValueB with octet-string type, not as text through ObjValue.
            Case 2
                target.ObjCount = 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.3.1"
                target.ObjValueB(1) = IPUtility.IpV6StringToByteArray(m_NewIPv6Global)
                target.ObjType(1) = SnmpmgrObjTypes.snmptypeOctetString
            Case 3
                target.ObjCount = 1
                target.ObjId(1) = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.5.1"
                target.ObjValueB(1) = IPUtility.IpV6StringToByteArray(m_NewIPv6Router)
                target.ObjType(1) = SnmpmgrObjTypes.snmptypeOctetString
            Case Else

        End Select
    End Sub

End Class
