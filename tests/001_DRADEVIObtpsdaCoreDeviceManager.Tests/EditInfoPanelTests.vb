Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist

''' <summary>編集画面のページの入力エラー (書き込みは DeviceListTests.EditOpenApiTcpAndSnmpValuesThenDelete)</summary>
Public Class EditInfoPanelTests

    ''' <summary>
    ''' The OpenAPI ports are first set to valid values, so the typed port is the only bad input and
    ''' the stored port can be checked afterwards.
    ''' </summary>
    <Fact>
    Public Sub Panel3RefusesAPortOutOfRange()
        Dim device = TestApp.FreshStart().GetNewDevice()
        Dim openApi = device.GetValueAsBean("OpenAPI")
        openApi.SetValue("OpenApiPort", "80")
        openApi.SetValue("OpenApiSslPort", "443")
        Dim panel As New FEditInfoPanel3
        Using TestApp.Host(panel)
            panel.SetTargetData(device)
            ' 範囲外のポートは入力エラー (メッセージを閉じる)
            panel.txtOpenApiPort.Text = "70000"
            ' The OK answer is registered before UpdateTargetData, because the refused port raises
            ' a message box that must be closed without a user.
            TestApp.AnswerMessageBox(DialogResult.OK)
            Assert.False(panel.UpdateTargetData(device, False))
            Assert.Same(panel.txtOpenApiPort, panel.GetErrorControl())
        End Using
        ' This runs after the panel is gone: a refused update must leave the bean's port at its
        ' seeded "80".
        Assert.Equal("80", openApi.GetValueAsString("OpenApiPort"))
    End Sub

    <Fact>
    Public Sub Panel5RefusesANonAsciiCommunity()
        Dim device = TestApp.FreshStart().GetNewDevice()
        ' A valid UDP port leaves the community text as the only input under test.
        device.GetValueAsBean("SNMP").SetValue("SnmpUdpPort", "161")
        Dim panel As New FEditInfoPanel5
        Using TestApp.Host(panel)
            panel.SetTargetData(device)
            panel.txtCommunity.Text = "コミュニティ"
            TestApp.AnswerMessageBox(DialogResult.OK)
            Assert.False(panel.UpdateTargetData(device, False))
            Assert.Same(panel.txtCommunity, panel.GetErrorControl())
        End Using
        ' The community was never set, so Null shows that the refused update wrote nothing into
        ' the SNMP bean.
        Assert.Null(device.GetValueAsBean("SNMP").GetValue("SnmpReadCommunityName"))
    End Sub

End Class
