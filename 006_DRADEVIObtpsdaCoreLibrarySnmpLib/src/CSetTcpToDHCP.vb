' Sends one SNMPv1 set that writes 29 to a boot-protocol object on a device, and reports whether
' the device answered without error. Execute creates a fresh Snmpmgr, attaches the response
' handler, sends, and detaches, and it disposes the manager in Finally. The handler stores the
' outcome in m_Result, which Execute then returns.
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Sockets
Imports nsoftware.IPWorks

Public Class CSetTcpToDHCP

#Region "SNMP-VALUEÌŠî–{Šg’£"
    Const OID_KM_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7"
    Const KM_BOOT_PROTOCOL_ENABLE_VAL As Integer = 29
    Const sIfIndex As String = ".1"
#End Region

#Region " SNMP,Set,Event "
    Sub New(ByVal sourceIP As String, ByVal writeCommunityName As String)
        m_SourceIP = sourceIP
        m_WriteCommunityName = writeCommunityName
    End Sub

    Private m_SourceIP As String
    Private m_WriteCommunityName As String
    Private m_Result As Boolean = False

    ''' <summary>
    ''' The result is read right after SendSetRequest with a one-second timeout, so it depends on
    ''' the handler having run during that call. Any exception raised in the Try, including one from
    ''' the send, returns False.
    ''' </summary>
    Public Function Execute() As Boolean
        Dim _snmpmgr As Snmpmgr = Nothing
        Try

            _snmpmgr = New Snmpmgr
            _snmpmgr.Config("ShareLocalPort=True")
            _snmpmgr.RemoteHost = m_SourceIP
            _snmpmgr.Community = m_WriteCommunityName
            _snmpmgr.SNMPVersion = SnmpmgrSNMPVersions.snmpverV1
            _snmpmgr.Timeout = 1

            _snmpmgr.ObjCount = 1
            AddHandler _snmpmgr.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse

            _snmpmgr.ObjId(1) = OID_KM_BOOT_PROTOCOL_ENABLE & sIfIndex
            _snmpmgr.ObjValue(1) = KM_BOOT_PROTOCOL_ENABLE_VAL.ToString
            _snmpmgr.ObjType(1) = SnmpmgrObjTypes.snmptypeInteger
            _snmpmgr.SendSetRequest()
            RemoveHandler _snmpmgr.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse

            Return Me.m_Result

        Catch ex As Exception
            Return False
        Finally
            _snmpmgr.Dispose()
            _snmpmgr = Nothing
        End Try

    End Function


    'Œ‹‰Êƒn[ƒhƒRQ‡
    Private Sub m_Snmpmgr_OnSetipResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)
        ' An error status other than 0 interrupts the operation and records False; status 0
        ' records True.
        Dim snmp As Snmpmgr = CType(sender, Snmpmgr)
        If e.ErrorStatus <> 0 Then
            snmp.Interrupt()
            Me.m_Result = False
            Exit Sub
        End If
        Me.m_Result = True
    End Sub


    Public Sub Dispose()

    End Sub

#End Region


End Class
