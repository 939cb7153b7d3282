Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist

Public Class EditInfoPanelTests

    <Fact>
    Public Sub Panel3LoadsOpenApiValuesAndWritesTheEdits()
        Dim device = TestApp.FreshStart().GetNewDevice()
        Dim openApi = device.GetValueAsBean("OpenAPI")
        openApi.SetValue("OpenApiPort", "80")
        openApi.SetValue("OpenApiSslPort", "443")
        openApi.SetValue("IsOpenApiPasswordSaved", True)
        openApi.SetValue("OpenApiLoginName", "admin")
        openApi.SetValue("OpenApiPassword", "secret")
        Dim panel As New FEditInfoPanel3
        Using TestApp.Host(panel)
            panel.SetTargetData(device)
            Assert.Equal("80", panel.txtOpenApiPort.Text)
            Assert.Equal("admin", panel.txtOpenApiLoginName.Text)
            Assert.Equal("secret", panel.txtOpenApiPassword_Confirm.Text)

            ' 範囲外のポートは入力エラー (メッセージを閉じる)
            panel.txtOpenApiPort.Text = "70000"
            TestApp.AnswerMessageBox(DialogResult.OK)
            Assert.False(panel.UpdateTargetData(device, False))
            Assert.Same(panel.txtOpenApiPort, panel.GetErrorControl())
            Assert.Equal("80", openApi.GetValueAsString("OpenApiPort"))

            panel.txtOpenApiPort.Text = "8080"
            panel.txtOpenApiLoginName.Text = "root"
            panel.txtOpenApiPassword.Text = "pw"
            panel.txtOpenApiPassword_Confirm.Text = "pw"
            Assert.True(panel.UpdateTargetData(device, False))
        End Using
        Assert.Equal(8080, openApi.GetValueAsInteger("OpenApiPort"))
        Assert.Equal("root", openApi.GetValueAsString("OpenApiLoginName"))
        Assert.Equal("pw", openApi.GetValueAsString("OpenApiPassword"))
    End Sub

    <Fact>
    Public Sub Panel4LoadsTcpPortsAndWritesTheEdits()
        Dim device = TestApp.FreshStart().GetNewDevice()
        device.SetValue("TcpSocketPort", " 9100")
        device.SetValue("TcpSocketSslPort", "9101")
        Dim panel As New FEditInfoPanel4
        Using TestApp.Host(panel)
            panel.SetTargetData(device)
            Assert.Equal(" 9100", panel.txtTcpSocketPort.Text)
            panel.txtTcpSocketSslPort.Text = "9443"
            Assert.True(panel.UpdateTargetData(device, False))
        End Using
        Assert.Equal(9100, device.GetValueAsInteger("TcpSocketPort"))
        Assert.Equal("9443", device.GetValueAsString("TcpSocketSslPort"))
    End Sub

    <Fact>
    Public Sub Panel5LoadsSnmpValuesAndWritesTheEdits()
        Dim device = TestApp.FreshStart().GetNewDevice()
        Dim snmp = device.GetValueAsBean("SNMP")
        snmp.SetValue("SnmpReadCommunityName", "public")
        snmp.SetValue("SnmpUdpPort", "161")
        Dim panel As New FEditInfoPanel5
        Using TestApp.Host(panel)
            panel.SetTargetData(device)
            Assert.Equal("public", panel.txtCommunity.Text)
            Assert.Equal("161", panel.txtPort.Text)

            panel.txtCommunity.Text = "コミュニティ"
            TestApp.AnswerMessageBox(DialogResult.OK)
            Assert.False(panel.UpdateTargetData(device, False))
            Assert.Same(panel.txtCommunity, panel.GetErrorControl())

            panel.txtCommunity.Text = "private"
            panel.txtPort.Text = "1161"
            Assert.True(panel.UpdateTargetData(device, False))
        End Using
        Assert.Equal("private", snmp.GetValueAsString("SnmpReadCommunityName"))
        Assert.Equal(1161, snmp.GetValueAsInteger("SnmpUdpPort"))
    End Sub

End Class
