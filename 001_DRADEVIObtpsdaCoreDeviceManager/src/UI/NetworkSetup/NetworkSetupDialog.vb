Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.NetworkSetup

''' <summary>
''' ネットワーク設定: 登録デバイスの一覧から 1 台を選び (選んだデバイスの登録内容を SettingDialogExPanel1 に示す)、
''' SettingDialog でその機器の名前, 設置場所と IP 設定を SNMP で変更する。
''' </summary>
Public Class NetworkSetupDialog
    Inherits Form

    ''' <summary>
    ''' MultiSelect is off, so the current row always stands for exactly one device.
    ''' </summary>
    Friend DeviceDataGridView As New DataGridView With {.Name = "DeviceDataGridView", .Dock = DockStyle.Fill, .ReadOnly = True, _
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False, _
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    ''' <summary>
    ''' Disabled, so the panel only displays the chosen device's registration.
    ''' </summary>
    Friend ExPanel As New SettingDialogExPanel1 With {.Dock = DockStyle.Right, .Enabled = False}
    Friend WithEvents btnSetting As New Button With {.Name = "btnSetting", .Text = "Settings...", .AutoSize = True}
    Private btnClose As New Button With {.Name = "btnClose", .Text = "Close", .DialogResult = DialogResult.Cancel}
    Private m_RegisteredDeviceList As New List(Of Bean)

    Public Sub New()
        Me.Text = "Network setup"
        ' The client area is the panel's size plus 360 pixels of width for the grid and 40 pixels
        ' of height for the button row.
        Me.ClientSize = New Size(ExPanel.Width + 360, ExPanel.Height + 40)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.CancelButton = btnClose
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.AddRange(New Control() {btnClose, btnSetting})
        ' The grid is added first, so it docks last and its Fill takes what the right panel and
        ' the bottom buttons leave.
        Me.Controls.Add(DeviceDataGridView)
        Me.Controls.Add(ExPanel)
        Me.Controls.Add(buttons)
        DeviceDataGridView.Columns.Add("RegistrationName", My.Resources.DEVICE_ITEMNAME_REGISTRATIONNAME)
        DeviceDataGridView.Columns.Add("HostAddress", My.Resources.DEVICE_ITEMNAME_HOSTADDRESS)
        DeviceDataGridView.Columns.Add("ModelName", My.Resources.DEVICE_ITEMNAME_MODELNAME)
        AddHandler DeviceDataGridView.SelectionChanged, AddressOf showSelectedDevice
        ' The header row has index -1, so only a double-click on a data row opens the settings.
        AddHandler DeviceDataGridView.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then btnSetting.PerformClick()
    End Sub

    ''' <summary>選べるデバイス (表示の前に設定する)</summary>
    Public Property RegisteredDeviceList() As List(Of Bean)
        Get
            Return m_RegisteredDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            ' Rows are built from this list in OnLoad, so a list assigned after the dialog has
            ' loaded is not shown.
            m_RegisteredDeviceList = value
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        CCommonUI.InitFormCommonUi(Me, Nothing)
        For Each device As Bean In m_RegisteredDeviceList
            ' The row's Tag keeps the Bean itself, so selection maps back to a device without a
            ' key lookup.
            Dim idx As Integer = DeviceDataGridView.Rows.Add(device.GetValue("RegistrationName"), device.GetValue("HostAddress"), device.GetValue("ModelName"))
            DeviceDataGridView.Rows(idx).Tag = device
        Next
        ' Rows are added before the base OnLoad, so Load handlers already see a filled grid.
        MyBase.OnLoad(e)
        ' Called explicitly to set the panel and button for the first current row; an empty list
        ' leaves Settings disabled.
        showSelectedDevice(Me, EventArgs.Empty)
    End Sub

    Private Function selectedDevice() As Bean
        If DeviceDataGridView.CurrentRow Is Nothing Then Return Nothing
        Return CType(DeviceDataGridView.CurrentRow.Tag, Bean)
    End Function

    Private Sub showSelectedDevice(ByVal sender As Object, ByVal e As EventArgs)
        ' With no current row the panel is not cleared and keeps the last device shown.
        If selectedDevice() IsNot Nothing Then
            ExPanel.UpdateUI(selectedDevice())
        End If
        btnSetting.Enabled = selectedDevice() IsNot Nothing
    End Sub

    ''' <summary>選んだデバイスの設定画面 (開くとデバイスの現在の設定を SNMP で読む)</summary>
    Private Sub btnSetting_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSetting.Click
        Dim device As Bean = selectedDevice()
        If device Is Nothing Then
            CMessageBox.ShowConfirm(My.Resources.MESSAGE_DONTHAVE_TARGETDATA)
            Return
        End If
        Using dialog As New SettingDialog
            ' The dialog receives the same Bean that the grid row holds.
            dialog.DeviceManagementInfo = device
            dialog.ShowDialog(Me)
        End Using
    End Sub

End Class

End Namespace
