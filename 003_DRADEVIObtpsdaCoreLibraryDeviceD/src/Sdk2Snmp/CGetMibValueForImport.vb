Imports DRADEVIO.bt.psda.Core.Library.SnmpLib

Namespace Global.DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
''' <summary>
''' Checks an imported device: reads its system values with its own SNMP setting (SnmpSetting)
''' first, then with each search setting of SnmpSettingList.
''' </summary>
Public Class CGetMibValueForImport
    Public Property SnmpSettingList As CSnmpSettingCollection
    Public Property SnmpSetting As CSnmpSetting

    ''' <param name="flag">every caller passes False; the reads are the same either way</param>
    ''' <returns>the device from the first setting it answers, or Nothing</returns>
    Public Function GetSnmpDevice(ByVal address As String, ByVal flag As Boolean) As CSNMPDevice
        Dim nSettings As New List(Of CSnmpSetting)
        nSettings.Add(SnmpSetting)
        If SnmpSettingList IsNot Nothing Then nSettings.AddRange(SnmpSettingList.Cast(Of CSnmpSetting)())
        Return CGetDeviceMibValue.ReadFirst(address, nSettings)
    End Function
End Class
End Namespace
