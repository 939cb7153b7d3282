' Runs an SNMP device search over a list of search settings, one setting at a time, and reports
' results through two events. Execute starts the first pending setting. startDiscover configures a
' fresh SDK Snmp object from that setting, starts its broadcast and hands off to runningWatcher on
' a new thread. runningWatcher polls until the broadcast stops, advances m_SettingIndex and calls
' startDiscover again. Each device the SDK reports arrives in m_Sdk2Snmp_SearchCallback, which
' fills in its details with CGetDeviceMibValue before raising OnDeviceDiscover. When the settings
' run out or CancelSearch was called, one final OnDeviceDiscover with DiscoverEnd True and no
' device ends the search.
Option Explicit On
Option Strict On
Imports System
Imports System.Collections.Generic

Imports System.Net
Imports System.Net.Sockets
Imports DRADEVIO.OpenAPISDK.BaseLayer.Discovery


Namespace SNMP
Public Class CDeviceDiscover
    Private WithEvents m_Sdk2Snmp As DRADEVIO.OpenAPISDK.BaseLayer.Discovery.Snmp
    '
    Private m_SnmpSettingList As List(Of CSnmpSearchSetting)
    ''' <summary>
    ''' Position in m_SnmpSettingList of the setting being searched; it is set to 0 only in the
    ''' constructor and advanced only by runningWatcher.
    ''' </summary>
    Private m_SettingIndex As Integer
    Private m_CurrentSetting As CSnmpSearchSetting

    ''' <summary>
    ''' Held in seconds; startDiscover multiplies it by 1000 for BroadCastTime, so 10 becomes 10000.
    ''' </summary>
    Private m_BroadcastTimetOut As Integer = 10
    Private Const TIMER_INTERVAL As Integer = 500

    Public Event OnStatusUpdate As EventHandler(Of StatusUpdateEventArgs)

    Public Event OnDeviceDiscover As EventHandler(Of DeviceDiscoverEventArgs)

    Public Property BroadcastTimeout() As Integer
        Get
            Return m_BroadcastTimetOut
        End Get
        Set(ByVal value As Integer)
            m_BroadcastTimetOut = value
        End Set
    End Property

    ''' <summary>
    ''' Set by CancelSearch and cleared by Execute; startDiscover checks it before starting the next
    ''' setting.
    ''' </summary>
    Private m_Canceled As Boolean = False

    Public Sub New(ByVal SnmpSettingList As List(Of CSnmpSearchSetting))
        m_SettingIndex = 0
        m_SnmpSettingList = SnmpSettingList
        m_Sdk2Snmp = New DRADEVIO.OpenAPISDK.BaseLayer.Discovery.Snmp
    End Sub

    Public Sub Execute()
        m_Canceled = False

        startDiscover()
    End Sub

    Private Sub startDiscover()
        ' Detaches the callback from the previous Snmp object, so a late result from the finished
        ' broadcast is not handled against the next setting. Any error here is ignored.
        Try
            If Not m_Sdk2Snmp Is Nothing Then
                RemoveHandler m_Sdk2Snmp.SearchCallback, AddressOf m_Sdk2Snmp_SearchCallback
            End If
        Catch ex As Exception
        End Try

        ' An empty settings list ends at once with the DiscoverEnd event.
        If m_SettingIndex > (m_SnmpSettingList.Count - 1) OrElse m_Canceled Then
            Dim nEvent As DeviceDiscoverEventArgs = New DeviceDiscoverEventArgs

            nEvent.DiscoveredDevice = Nothing
            nEvent.DiscoverEnd = True

            RaiseEvent OnDeviceDiscover(Me, nEvent)
        Else
            Dim nBroadcastResult As Boolean = True
            m_CurrentSetting = m_SnmpSettingList.Item(m_SettingIndex)
            m_Sdk2Snmp = New DRADEVIO.OpenAPISDK.BaseLayer.Discovery.Snmp

            AddHandler m_Sdk2Snmp.SearchCallback, AddressOf m_Sdk2Snmp_SearchCallback

            m_Sdk2Snmp.BroadCastTime = m_BroadcastTimetOut * 1000
            Dim nAddressList() As String = m_CurrentSetting.GetTargetAddressList

            ' Tells the SDK how many target addresses are in this setting's list.
            m_Sdk2Snmp.BroadCastAddressMaxNum = nAddressList.Length

            m_Sdk2Snmp.Port = m_CurrentSetting.Port

            searchStartPrint(nAddressList)

            ' SNMPv3 settings search with the discovery user and context name; all other settings
            ' use the community name.
            If m_CurrentSetting.IsSnmpV3 Then
                m_Sdk2Snmp.Broadcast(nAddressList, m_CurrentSetting.DiscoveryUserName, m_CurrentSetting.ContextName, nBroadcastResult)
            Else
                m_Sdk2Snmp.Broadcast(nAddressList, m_CurrentSetting.CommunityName, nBroadcastResult)
            End If
            ' A watcher thread follows the broadcast instead of a blocking wait, so startDiscover
            ' returns to its caller immediately.
            Dim nThread As Threading.Thread = New Threading.Thread(AddressOf runningWatcher)
            nThread.Start()
        End If
    End Sub

    Private Sub searchStartPrint(ByVal addressList() As String)
        Dim nMsg As String = ""
        If addressList.Length = 1 Then
            nMsg = addressList(0)
        ElseIf addressList.Length > 1 Then
            nMsg = String.Format("{0} - {1}", addressList(0), addressList(addressList.Length - 1))
        End If

        Dim nEventArg As StatusUpdateEventArgs = New StatusUpdateEventArgs
        nEventArg.StatusString = nMsg
        RaiseEvent OnStatusUpdate(Me, nEventArg)
    End Sub

    ''' <summary>
    ''' Polls every 100 ms. Because it calls startDiscover itself, every later setting's broadcast
    ''' and the final end event are raised from a watcher thread, not from the caller's thread.
    ''' </summary>
    Private Sub runningWatcher()
        While True

            If Not m_Sdk2Snmp.IsBroadcastRunning Then
                m_SettingIndex += 1
                startDiscover()
                Exit Sub
            End If

            System.Threading.Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>
    ''' Returns False when no Snmp object exists or when the query throws.
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get
            Try
                If m_Sdk2Snmp Is Nothing Then Return False
                Return m_Sdk2Snmp.IsBroadcastRunning()
            Catch ex As Exception
                Return False
            Finally
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Runs CGetDeviceMibValue synchronously inside the callback, so each device's MIB reads finish
    ''' before its event is raised. The device is marked IPv6 only when the current setting's mode
    ''' is Ipv6Multicast. Devices whose OpenAPI URI is rejected by isUrlISNotSupport are dropped
    ''' silently, and the callback returns 0 either way.
    ''' </summary>
    Private Function m_Sdk2Snmp_SearchCallback(ByVal sender As Object, ByVal e As DRADEVIO.OpenAPISDK.BaseLayer.Discovery.cEventArgs_Search) As Integer
        Dim nSnmpDevice As New DataModel.CSnmpDevice
        nSnmpDevice.SearchedAddress = e.deviceInfo.IPAddress()
        nSnmpDevice.MacAddress = e.deviceInfo.MacAddress

        If m_CurrentSetting.SearchMode = DataModel.CSnmpSettingManager.SearchModeEnum.Ipv6Multicast Then
            nSnmpDevice.IsDiscoveredByIpV6 = True
        End If

        Dim nGetDeviceMib As New CGetDeviceMibValue
        nGetDeviceMib.SnmpDevice = nSnmpDevice
        nGetDeviceMib.SnmpSetting = m_CurrentSetting
        nGetDeviceMib.Execute()

        If isUrlISNotSupport(nGetDeviceMib.SnmpDevice.OpenApiUri) Then
            Return 0
        End If

        Dim nEvent As DeviceDiscoverEventArgs = New DeviceDiscoverEventArgs
        nEvent.DiscoveredDevice = nGetDeviceMib.SnmpDevice
        nEvent.DiscoverEnd = False

        RaiseEvent OnDeviceDiscover(Me, nEvent)
        Return 0
    End Function

    Private Shared Function isUrlISNotSupport(ByVal url As String) As Boolean
        If url Is Nothing OrElse url.Trim.Length = 0 Then
            Return False
        End If

        Try
            Dim u As UriBuilder = New UriBuilder(url)
            If u.Port > 0 AndAlso u.Path.Trim.Length >= 2 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub getOtherInfomationByMib(ByVal e As cEventArgs_Search)

    End Sub

    ''' <summary>
    ''' Does nothing unless a broadcast is running. The flag is set before BroadcastCancel, so when
    ''' runningWatcher sees the stop, startDiscover ends the search instead of moving to the next
    ''' setting.
    ''' </summary>
    Public Sub CancelSearch()
        If Not m_Sdk2Snmp Is Nothing AndAlso m_Sdk2Snmp.IsBroadcastRunning Then
            m_Canceled = True
            m_Sdk2Snmp.BroadcastCancel()
        End If
    End Sub

End Class
End Namespace
