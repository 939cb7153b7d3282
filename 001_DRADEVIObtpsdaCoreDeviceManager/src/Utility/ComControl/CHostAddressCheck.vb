Imports DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.DataConvert

Namespace Utility.ComControl

''' <summary>デバイスのホストアドレスの確認</summary>
Public Class CHostAddressCheck

    ''' <summary>
    ''' address のデバイスをデバイスの SNMP 設定で読み、応答した機器の MAC アドレスが device のものと同じなら
    ''' HostAddress を address にして True を返す。応答が無いか別の機器なら何も変えずに False。
    ''' </summary>
    Public Shared Function UpdateHostAddress(ByVal device As Bean, ByVal address As String) As Boolean
        ' The reader is given only the device's own SNMP setting, so the probe asks with the
        ' community, user and port the device is registered with.
        Dim reader As New CGetDeviceMibValue2
        reader.SnmpSettingList = New CSnmpSettingCollection
        ' Without an "SNMP" Bean, the setting list stays empty.
        If device.GetValueAsBean("SNMP") IsNot Nothing Then
            reader.SnmpSettingList.Add(CSnmpDeviceConverter.SnmpBeanToSnmpSetting(device.GetValueAsBean("SNMP")))
        End If
        Dim found As CSNMPDevice = reader.GetSnmpDevice(address)
        ' OrElse stops before MacAddress is read when nothing answered. String.Equals is ordinal
        ' and case-sensitive, so the same MAC written in a different letter case counts as a
        ' different device.
        If found Is Nothing OrElse Not String.Equals(found.MacAddress, device.GetValueAsString("MacAddress")) Then
            Return False
        End If
        ' Reached only when the MACs match, so HostAddress is never moved to a different machine.
        device.SetValue("HostAddress", address)
        Return True
    End Function

End Class

End Namespace
