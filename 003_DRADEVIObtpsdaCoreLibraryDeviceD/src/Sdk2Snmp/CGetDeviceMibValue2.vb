Imports DRADEVIO.bt.psda.Core.Library.SnmpLib

Namespace Global.DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
''' <summary>
''' Reads one device's system values with the SNMP settings of SnmpSettingList, tried in turn
''' (with no list or an empty one, the defaults of CGetDeviceMibValue).
''' </summary>
Public Class CGetDeviceMibValue2
    Public Property SnmpSettingList As CSnmpSettingCollection

    ''' <returns>the device from the first setting it answers, or Nothing</returns>
    Public Function GetSnmpDevice(ByVal address As String) As CSNMPDevice
        If SnmpSettingList Is Nothing OrElse SnmpSettingList.Count = 0 Then
            Return CGetDeviceMibValue.Read(address, Nothing)
        End If
        Return CGetDeviceMibValue.ReadFirst(address, SnmpSettingList.Cast(Of CSnmpSetting)())
    End Function
End Class
End Namespace
