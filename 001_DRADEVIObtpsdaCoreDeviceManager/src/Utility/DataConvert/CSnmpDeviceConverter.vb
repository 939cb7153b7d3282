Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports CSnmpSettingManager = DRADEVIO.bt.psda.Core.Library.DeviceDiscoveryLib.DataModel.CSnmpSettingManager

Namespace Utility.DataConvert

''' <summary>
''' SNMP で読んだデバイス (CSNMPDevice) と登録デバイスの Bean, 検索設定と SNMP 設定の間の変換
''' </summary>
Public Class CSnmpDeviceConverter

    ''' <summary>読んだデバイスの値をすべて Bean へ (インポート時)</summary>
    Public Shared Sub SnmpToBean(ByVal device As CSNMPDevice, ByVal bean As Bean)
        ' The two steps write different keys, so their order does not change the result.
        UpdateBasicInfoForChangeHostAddress(device, bean)
        UpdateSnmpInfo(device, bean)
    End Sub

    ''' <summary>
    ''' 型名, sysObjectID, MAC アドレスと、読んだアドレス (IPv4, IPv6 グローバル/リンクローカル, それ以外は DNS 名) を Bean へ
    ''' </summary>
    Public Shared Sub UpdateBasicInfoForChangeHostAddress(ByVal device As CSNMPDevice, ByVal bean As Bean)
        ' The Bean's ModelName is filled from the device's SysDescription value.
        bean.SetValue("ModelName", device.SysDescription)
        bean.SetValue("sysObjectID", device.SysOID)
        bean.SetValue("MacAddress", device.MacAddress)
        Dim address As Net.IPAddress = Nothing
        If Not Net.IPAddress.TryParse(device.IPAddress, address) Then
            bean.SetValue("DnsHostName", device.IPAddress)
        ElseIf address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
            bean.SetValue("IPv4", device.IPAddress)
        ElseIf address.IsIPv6LinkLocal Then
            bean.SetValue("IPv6Local", device.IPAddress)
        Else
            bean.SetValue("IPv6Global", device.IPAddress)
        End If
    End Sub

    ''' <summary>SNMP で読んだ機器名称と設置場所を Bean へ</summary>
    Public Shared Sub UpdateSnmpInfo(ByVal device As CSNMPDevice, ByVal bean As Bean)
        bean.SetValue("sysName", device.SysName)
        bean.SetValue("sysLocation", device.SysLocation)
    End Sub

    ''' <summary>デバイス検索の設定 (CSnmpSettingManager.SettingList) を SNMP 設定の一覧へ</summary>
    Public Shared Function DiscoverSettingListToSdkSettingList(ByVal list As List(Of Hashtable)) As CSnmpSettingCollection
        Dim settings As New CSnmpSettingCollection
        ' A Nothing list gives an empty collection rather than Nothing, so callers can always
        ' enumerate the result.
        If list Is Nothing Then Return settings
        For Each entry As Hashtable In list
            Dim setting As New CSnmpSetting
            ' CStr of a missing Hashtable entry gives Nothing, so the community, user, IP and
            ' subnet may be Nothing.
            setting.CommunityName = CStr(entry(CSnmpSettingManager.KEY_COMMUNITY))
            setting.UserName = CStr(entry(CSnmpSettingManager.KEY_USERNAME))
            ' Only the context name is replaced by "" when it is missing.
            setting.ContextName = If(CStr(entry(CSnmpSettingManager.KEY_CONTEXT)), "")
            ' toPort accepts both numeric and string entries: 161 or "161" give 161, and a missing
            ' entry gives 0.
            setting.Port = toPort(entry(CSnmpSettingManager.KEY_PORT))
            setting.IPAddress = CStr(entry(CSnmpSettingManager.KEY_IP))
            setting.SubnetAddress = CStr(entry(CSnmpSettingManager.KEY_SUBNETMASK))
            settings.Add(setting)
        Next
        Return settings
    End Function

    ''' <summary>デバイスの "SNMP" Bean (FEditInfoPanel5 の値) を SNMP 設定へ</summary>
    Public Shared Function SnmpBeanToSnmpSetting(ByVal snmpBean As Bean) As CSnmpSetting
        ' Only the community, user, context and port are filled in; IPAddress and SubnetAddress
        ' keep their defaults.
        Dim setting As New CSnmpSetting
        setting.CommunityName = snmpBean.GetValueAsString("SnmpReadCommunityName")
        setting.UserName = snmpBean.GetValueAsString("SnmpV3DiscoveryUserName")
        setting.ContextName = If(snmpBean.GetValueAsString("SnmpV3ContextName"), "")
        setting.Port = toPort(snmpBean.GetValueAsString("SnmpUdpPort"))
        Return setting
    End Function

    ''' <summary>入力のままの文字列 (" 161" など) のポート番号。無いか数でなければ 0 (既定ポート)</summary>
    Private Shared Function toPort(ByVal value As Object) As Integer
        Dim port As Integer
        ' The return value is ignored because a failed TryParse leaves port at 0. Surrounding
        ' spaces are allowed, so " 161" gives 161. "abc" gives 0, and so does Nothing, which
        ' Convert.ToString turns into "".
        Integer.TryParse(Convert.ToString(value), port)
        Return port
    End Function

End Class

End Namespace
