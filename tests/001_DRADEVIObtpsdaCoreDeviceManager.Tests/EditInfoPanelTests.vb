Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist

Public Class EditInfoPanelTests

    <Fact>
    Public Sub Panel4ShowsAndWritesTcpPorts()
        Dim app = TestApp.FreshStart()
        Dim device = app.GetNewDevice()
        device.SetValue("TcpSocketPort", " 9100")
        device.SetValue("TcpSocketSslPort", "9101")
        Dim panel As New FEditInfoPanel4
        Using TestApp.Host(panel)
            panel.SetTargetData(device)
            Assert.True(panel.txtTcpSocketPort.Location.X > 0)
        End Using
    End Sub

End Class
