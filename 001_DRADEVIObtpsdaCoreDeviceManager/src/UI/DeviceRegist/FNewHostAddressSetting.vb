Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.DataConvert

Namespace UI.DeviceRegist

''' <summary>
''' 登録デバイスの新しいホストアドレスを入力させる。新しいアドレスはデバイスの SNMP 設定 (DeviceInfo の "SNMP") で読む。
''' </summary>
Public Class FNewHostAddressSetting
    Inherits FSimpleInputDialog

    ''' <summary>
    ''' Read-only: it shows the device's current address next to the new one.
    ''' </summary>
    Friend txtHostAddress As New TextBox With {.Name = "txtHostAddress", .ReadOnly = True}
    Friend txtNewHostAddress As New TextBox With {.Name = "txtNewHostAddress"}
    Private m_DeviceInfo As Bean

    Public Sub New()
        AddRow(My.Resources.DEVICE_ITEMNAME_HOSTADDRESS, txtHostAddress)
        AddRow("New host address:", txtNewHostAddress)
    End Sub

    Public Property DeviceInfo() As Bean
        Get
            Return m_DeviceInfo
        End Get
        Set(ByVal value As Bean)
            m_DeviceInfo = value
            ' The current address is shown as soon as the device is assigned.
            txtHostAddress.Text = value.GetValueAsString("HostAddress")
        End Set
    End Property

    Public ReadOnly Property HostAddress() As String
        Get
            ' Trimmed, so input of only spaces counts as empty in ValidateInput, and surrounding
            ' spaces are never passed on.
            Return txtNewHostAddress.Text.Trim()
        End Get
    End Property

    ''' <summary>新しいアドレスを読むときの SNMP 設定 (デバイスの設定。無ければ空で、既定の設定になる)</summary>
    Public Function GetSnmpSettingList() As CSnmpSettingCollection
        Dim list As New CSnmpSettingCollection
        ' With no DeviceInfo, or a device with no SNMP bean, the collection stays empty.
        If m_DeviceInfo IsNot Nothing AndAlso m_DeviceInfo.GetValueAsBean("SNMP") IsNot Nothing Then
            ' At most one setting is added: the device's SNMP bean converted by
            ' CSnmpDeviceConverter.
            list.Add(CSnmpDeviceConverter.SnmpBeanToSnmpSetting(m_DeviceInfo.GetValueAsBean("SNMP")))
        End If
        Return list
    End Function

    Protected Overrides Function ValidateInput() As Boolean
        If HostAddress.Length = 0 Then
            ' Returns whatever the base ShowInputError returns, after pointing it at the
            ' new-address box.
            Return ShowInputError(My.Resources.COMMON_INPUTERROR_REQUIRED, txtNewHostAddress)
        End If
        Return True
    End Function

End Class

End Namespace
