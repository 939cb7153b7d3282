Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DataModel = DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel
Imports Discovery = DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.SNMP

Namespace Global.DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
''' <summary>
''' Reads one device's system values (sysObjectID, sysName, sysDescr, sysLocation, MAC) over SNMP
''' v1 with the default community and port of the search settings ("public", 161), through the
''' discovery library's SNMP.CGetDeviceMibValue.
''' </summary>
Public Class CGetDeviceMibValue

    ''' <param name="address">the device's IPv4 or IPv6 address</param>
    ''' <param name="flag">every caller passes False; the reads are the same either way</param>
    ''' <returns>the device, or Nothing when nothing answers</returns>
    Public Function GetSnmpDevice(ByVal address As String, ByVal flag As Boolean) As CSNMPDevice
        Return Read(address, Nothing)
    End Function

    ''' <summary>
    ''' Tries each setting in turn (Nothing entries are skipped) and returns the first device that
    ''' answers, or Nothing.
    ''' </summary>
    Friend Shared Function ReadFirst(ByVal address As String, ByVal settings As IEnumerable(Of CSnmpSetting)) As CSNMPDevice
        For Each nSetting As CSnmpSetting In settings
            If nSetting Is Nothing Then Continue For
            Dim nDevice As CSNMPDevice = Read(address, nSetting)
            If nDevice IsNot Nothing Then Return nDevice
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads with one setting: v1 with its community when EnableV1, else v3 with its user and
    ''' context; port 0 means 161. Nothing as setting means the search settings' defaults.
    ''' </summary>
    Friend Shared Function Read(ByVal address As String, ByVal setting As CSnmpSetting) As CSNMPDevice
        Dim nSearchSetting As New Discovery.CSnmpSearchSetting
        nSearchSetting.Port = CInt(DataModel.CSnmpSettingManager.DEFAULT_SNMP_PORT)
        nSearchSetting.CommunityName = DataModel.CSnmpSettingManager.DEFAULT_SNMP_COMMUNITY
        nSearchSetting.DiscoveryUserName = DataModel.CSnmpSettingManager.DEFAULT_SNMP_USER
        nSearchSetting.ContextName = ""
        If setting IsNot Nothing Then
            If setting.Port > 0 Then nSearchSetting.Port = setting.Port
            nSearchSetting.CommunityName = setting.CommunityName
            nSearchSetting.DiscoveryUserName = setting.UserName
            nSearchSetting.ContextName = setting.ContextName
            nSearchSetting.IsSnmpV3 = setting.EnableV3 AndAlso Not setting.EnableV1
        End If

        Dim nGetMibValue As New Discovery.CGetDeviceMibValue
        nGetMibValue.SnmpSetting = nSearchSetting
        nGetMibValue.SnmpDevice = New DataModel.CSnmpDevice
        nGetMibValue.SnmpDevice.SearchedAddress = address
        nGetMibValue.Execute()

        Dim nFound As DataModel.CSnmpDevice = nGetMibValue.SnmpDevice
        If nFound.SysOID Is Nothing AndAlso nFound.SysDescription Is Nothing AndAlso nFound.MacAddress Is Nothing Then
            Return Nothing
        End If
        Dim nDevice As New CSNMPDevice
        nDevice.IPAddress = address
        nDevice.SysOID = nFound.SysOID
        nDevice.SysName = nFound.SysName
        nDevice.SysDescription = nFound.SysDescription
        nDevice.SysLocation = nFound.SysLocation
        nDevice.MacAddress = nFound.MacAddress
        Return nDevice
    End Function
End Class
End Namespace
