''' <summary>
''' Network設定クラス
''' </summary>
Public Class CNetworkSetup
    ''' <summary>
    ''' Same values as the matching CMibDefine constants, kept here as private copies.
    ''' </summary>
    Private Const OID_KM_IPADDRESS As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3"
    Private Const OID_KM_SUBNET As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4"
    Private Const OID_KM_GATEWAY As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5"
    Private Const OID_KM_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7"
    ''' <summary>
    ''' Written to the boot-protocol-enable OID; in CGetSysNameSettingTougou's reading, 29 has bits
    ''' 2 and 3 set and so counts as auto.
    ''' </summary>
    Private Const KM_BOOT_PROTOCOL_ENABLE_VAL As Integer = 29

    ''' <summary>
    ''' Instance suffix appended to the column OID, as the reading classes do.
    ''' </summary>
    Private Const sIfIndex As String = ".1"

    Private m_SourceIP As String
    Private m_WriteCommunityName As String
    Private m_Result As Boolean

    Public Sub New(ByVal sourceIP As String, ByVal writeCommunityName As String)
        ' データセット
        m_Result = False
        m_SourceIP = sourceIP
        m_WriteCommunityName = writeCommunityName

    End Sub

    ''' <summary>
    ''' Network設定実行処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Execute() As Boolean
        Dim snmpMgr As nsoftware.IPWorks.Snmpmgr = Nothing

        Try
            ' インスタンス作成
            snmpMgr = New nsoftware.IPWorks.Snmpmgr()
            snmpMgr.Config("ShareLocalPort=True")
            snmpMgr.RemoteHost = m_SourceIP
            snmpMgr.Community = m_WriteCommunityName
            ' An SNMPv1 SET sent with the write community passed to the constructor.
            snmpMgr.SNMPVersion = nsoftware.IPWorks.SnmpmgrSNMPVersions.snmpverV1
            snmpMgr.Timeout = 1

            snmpMgr.ObjCount = 1

            ' The handler is attached before sending because Execute returns m_Result right after
            ' SendSetRequest, relying on the reply having been handled during that call.
            AddHandler snmpMgr.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse
            snmpMgr.ObjId(1) = OID_KM_BOOT_PROTOCOL_ENABLE & sIfIndex
            snmpMgr.ObjValue(1) = KM_BOOT_PROTOCOL_ENABLE_VAL.ToString
            snmpMgr.ObjType(1) = nsoftware.IPWorks.SnmpmgrObjTypes.otInteger

            ' Any exception from here on lands in the Catch, and Execute returns False.
            snmpMgr.SendSetRequest()

            RemoveHandler snmpMgr.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse

            Return m_Result
        Catch ex As Exception
            Return False
        Finally
            snmpMgr.Dispose()
            snmpMgr = Nothing
        End Try
    End Function

    Private Sub m_Snmpmgr_OnSetipResponse(ByVal sender As Object, ByVal e As nsoftware.IPWorks.SnmpmgrResponseEventArgs)
        Dim snmpMgr As nsoftware.IPWorks.Snmpmgr = CType(sender, nsoftware.IPWorks.Snmpmgr)

        ' Success means an ErrorStatus of 0; any other status also interrupts the manager.
        m_Result = (e.ErrorStatus = 0)
        If e.ErrorStatus <> 0 Then
            snmpMgr.Interrupt()
        End If
    End Sub

    Public Sub Dispose()

    End Sub

End Class
