' Writes a new sysName and sysLocation to one SNMP agent with SNMPv1 set requests through the
' IPWorks Snmpmgr component. The constructor stores the host, write community and both new values,
' and Execute sends two single-variable sets on one manager instance, sysName first and
' sysLocation second. Set responses go to m_Snmpmgr_OnSetipResponse, which records success in
' m_Result, the value Execute returns. A second handler compares values read back from the agent
' with the requested ones, stores that outcome in m_Result, and fills GetSysName and
' GetSysLocation.
Imports nsoftware.IPWorks

Public Class CSysNameSet
    Private m_SourceIP As String
    ''' <summary>
    ''' Standard SNMP agent port; change it through Port before calling Execute.
    ''' </summary>
    Private m_Port As Integer = 161
    Private m_WriteCommunityName As String
    Private m_ReadCommunityName As String
    Private m_SetsysName As String
    Private m_SetsysLocation As String
    Private m_getSysName As String
    Private m_getSysLocation As String

    ''' <summary>
    ''' Starts False and changes only in a response handler, so Execute returns True only after a
    ''' handler has set it.
    ''' </summary>
    Private m_Result As Boolean = False                'SetIPの結果

    Private Const DEFAULT_COMMUNITY_NAME_READ As String = "public"
    Private Const DEFAULT_COMMUNITY_NAME_WRITE As String = "private"



    Public ReadOnly Property GetSysName() As String
        Get
            Return m_getSysName
        End Get
    End Property

    Public ReadOnly Property GetSysLocation() As String
        Get
            Return m_getSysLocation
        End Get
    End Property

    Public Property Port() As Integer
        Get
            Return m_Port
        End Get
        Set(ByVal Value As Integer)
            m_Port = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds "sysName" or "sysLocation" while that set is being sent, and keeps the last value
    ''' after Execute ends.
    ''' </summary>
    Public LastSettingItem As String

    Public Sub New(ByVal sourceIP As String, ByVal writeCommunityName As String, ByVal newSysName As String, ByVal newSysLocation As String)
        m_SourceIP = sourceIP
        m_WriteCommunityName = writeCommunityName
        m_ReadCommunityName = DEFAULT_COMMUNITY_NAME_READ
        m_SetsysName = newSysName
        m_SetsysLocation = newSysLocation
    End Sub

    ''' <summary>
    ''' SysNameとSysLocationの設定
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Execute() As Boolean
        Dim snmpMgr As Snmpmgr = Nothing
        Try
            snmpMgr = New Snmpmgr
            snmpMgr.Config("ShareLocalPort=True")
            snmpMgr.RemoteHost = m_SourceIP
            snmpMgr.RemotePort = m_Port
            snmpMgr.Community = m_WriteCommunityName
            snmpMgr.SNMPVersion = SnmpmgrSNMPVersions.snmpverV1
            snmpMgr.Timeout = 10
            ' One variable binding per request; slot 1 is overwritten for the second set.
            snmpMgr.ObjCount = 1

            AddHandler snmpMgr.OnResponse, AddressOf m_Snmpmgr_OnSetipResponse
            LastSettingItem = "sysName"
            snmpMgr.ObjId(1) = "1.3.6.1.2.1.1.5.0"
            snmpMgr.ObjValue(1) = m_SetsysName
            snmpMgr.ObjType(1) = SnmpmgrObjTypes.otOctetString
            snmpMgr.SendSetRequest()
            LastSettingItem = "sysLocation"
            snmpMgr.ObjId(1) = "1.3.6.1.2.1.1.6.0"
            snmpMgr.ObjValue(1) = m_SetsysLocation
            snmpMgr.ObjType(1) = SnmpmgrObjTypes.otOctetString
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

    ''' <summary>
    ''' SetIPのResponseに応じた処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_Snmpmgr_OnSetipResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)
        Dim _snmpMgr As Snmpmgr = CType(sender, Snmpmgr)

        'エラーが発生した場合は、処理中断
        If e.ErrorStatus <> 0 Then
            ' An error status interrupts the manager and leaves m_Result unchanged.
            _snmpMgr.Interrupt()
            Exit Sub
        Else
            ' Any response with ErrorStatus 0 sets True, and this handler never sets it back to
            ' False.
            m_Result = True
        End If
    End Sub

    ''' <summary>
    ''' GetIpResponseに応じた処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_Snmpmgr_OnGetIpResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)
        Dim _snmpMgr As Snmpmgr = CType(sender, Snmpmgr)

        'エラーが発生した場合は、処理中断
        If e.ErrorStatus <> 0 Then
            _snmpMgr.Interrupt()
        End If

        ' Copies whichever of sysName.0 and sysLocation.0 appear in the response and ignores other
        ' OIDs.
        For i As Integer = 1 To _snmpMgr.ObjCount
            Select Case (_snmpMgr.ObjId(i))
                ' system name
                Case "1.3.6.1.2.1.1.5.0"
                    m_getSysName = _snmpMgr.ObjValue(i)
                    ' system Location
                Case "1.3.6.1.2.1.1.6.0"
                    m_getSysLocation = _snmpMgr.ObjValue(i)
            End Select
        Next

        '2つとも一致である時
        If m_getSysName.Equals(m_SetsysName) AndAlso m_getSysLocation.Equals(m_SetsysLocation) Then
            ' True only when both read-back values equal the requested ones exactly, using
            ' case-sensitive String.Equals.
            m_Result = True
        Else
            m_Result = False
        End If
    End Sub

    ''' <summary>
    ''' dispose
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose()
    End Sub
End Class
