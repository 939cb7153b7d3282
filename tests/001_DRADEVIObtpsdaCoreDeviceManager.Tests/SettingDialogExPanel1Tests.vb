Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.NetworkSetup

''' <summary>
''' Hosts the network setup panel on a form, loads a device into it and checks UpdateData.
''' UpdateData returns False and reports the offending control and message for a non-ASCII sysName
''' and for an out-of-range address octet. Only valid input fills its ByRef result, and it fills it
''' with a separate bean that holds the edited values.
''' </summary>
Public Class SettingDialogExPanel1Tests

    <Fact>
    Public Sub UpdateDataRefusesBadInputNamingTheControlAndReturnsTheEditedBean()
        Dim device = TestApp.FreshStart().GetNewDevice()
        device.SetValue("IPv4", "127.0.0.1")
        device.SetValue("sysName", "printer")
        device.SetValue("IPv4Subnet", "255.0.0.0")
        device.SetValue("IPv4Gateway", "127.0.0.254")
        device.SetValue("IPv4AutoConfig", False)
        Dim panel As New SettingDialogExPanel1
        Dim result As Bean = Nothing
        Using TestApp.Host(panel)
            panel.UpdateUI(device)

            panel.txtsysName.Text = "プリンタ"
            Assert.False(panel.UpdateData(result))
            Assert.Same(panel.txtsysName, panel.GetErrorControl())
            Assert.Equal(DRADEVIO.bt.psda.Core.DeviceManager.My.Resources.COMMON_INPUTERROR_NOTASCII, panel.GetErrorMessage())

            panel.txtsysName.Text = "printer2"
            panel.txtIpAddress_Setting.Text = "127.0.0.300"
            ' 300 is above 255 in the last octet; sysName is valid by now, so the address is the
            ' only error left.
            Assert.False(panel.UpdateData(result))
            Assert.Same(panel.GetControl("IPv4"), panel.GetErrorControl())
            Assert.Equal(DRADEVIO.bt.psda.Core.DeviceManager.My.Resources.COMMON_INPUTERROR_IPADDRESS, panel.GetErrorMessage())
            Assert.Null(result)

            panel.txtIpAddress_Setting.Text = "127.0.0.2"
            Assert.True(panel.UpdateData(result))
        End Using
        Assert.Equal("127.0.0.2", result.GetValueAsString("IPv4"))
        Assert.Equal("printer2", result.GetValueAsString("sysName"))
        Assert.False(result.GetValueAsBoolean("IPv4AutoConfig"))
        Assert.Equal("127.0.0.1", device.GetValueAsString("IPv4"))
    End Sub

End Class
