Imports DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.DeviceSearch
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.DataConvert
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.DeviceRegist

''' <summary>
''' 登録デバイスの一覧 (MyApp.DeviceList): 追加, 編集, 削除。変更はその都度 MyApp.SaveDeviceList で保存する。
''' </summary>
Public Class DeviceList
    Inherits Form

    ''' <summary>
    ''' The grid is read-only with single selection, so every action works on CurrentRow alone.
    ''' </summary>
    Friend DeviceDataGridView As New DataGridView With {.Name = "DeviceDataGridView", .Dock = DockStyle.Fill, .ReadOnly = True, _
        .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .MultiSelect = False, .RowHeadersVisible = False, _
        .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Friend WithEvents btnAdd As New Button With {.Name = "btnAdd", .Text = "Add..."}
    Friend WithEvents btnEdit As New Button With {.Name = "btnEdit", .Text = "Edit..."}
    Friend WithEvents btnDelete As New Button With {.Name = "btnDelete", .Text = "Delete"}
    ''' <summary>
    ''' Close returns OK and is also the CancelButton, so Esc closes the list too.
    ''' </summary>
    Private btnClose As New Button With {.Name = "btnClose", .Text = "Close", .DialogResult = DialogResult.OK}

    Public Sub New()
        Me.Text = "Registered devices"
        Me.ClientSize = New Size(640, 360)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.MinimizeBox = False
        Me.CancelButton = btnClose
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
        ' With RightToLeft flow, Close sits rightmost and Add leftmost.
        buttons.Controls.AddRange(New Control() {btnClose, btnDelete, btnEdit, btnAdd})
        Me.Controls.Add(DeviceDataGridView)
        Me.Controls.Add(buttons)
        DeviceDataGridView.Columns.Add("RegistrationName", My.Resources.DEVICE_ITEMNAME_REGISTRATIONNAME)
        DeviceDataGridView.Columns.Add("HostAddress", My.Resources.DEVICE_ITEMNAME_HOSTADDRESS)
        DeviceDataGridView.Columns.Add("ModelName", My.Resources.DEVICE_ITEMNAME_MODELNAME)
        DeviceDataGridView.Columns.Add("GroupName", My.Resources.DEVICE_ITEMNAME_GROUPNAME)
        ' A RowIndex of -1 is the header row, so double-clicking a header does not start an edit.
        AddHandler DeviceDataGridView.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then btnEdit.PerformClick()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        CCommonUI.InitFormCommonUi(Me, Nothing)
        updateDeviceList()
        MyBase.OnLoad(e)
    End Sub

    Private Sub updateDeviceList()
        DeviceDataGridView.Rows.Clear()
        For Each device As Bean In MainModule.MyApp.DeviceList
            Dim idx As Integer = DeviceDataGridView.Rows.Add(device.GetValue("RegistrationName"), device.GetValue("HostAddress"), _
                                                             device.GetValue("ModelName"), device.GetValue("GroupName"))
            ' The Tag holds the DeviceList Bean itself, which selectedDevice returns for IndexOf
            ' and Remove.
            DeviceDataGridView.Rows(idx).Tag = device
        Next
    End Sub

    Private Function selectedDevice() As Bean
        ' CurrentRow is Nothing when the grid is empty. The user is told and Nothing is returned,
        ' and callers stop.
        If DeviceDataGridView.CurrentRow Is Nothing Then
            CMessageBox.ShowConfirm(My.Resources.MESSAGE_DONTHAVE_TARGETDATA)
            Return Nothing
        End If
        Return CType(DeviceDataGridView.CurrentRow.Tag, Bean)
    End Function

    ''' <summary>
    ''' 追加: ホストアドレスを入力させ、編集画面の後、デバイスの SNMP 設定で機器を読む (MAC アドレスなど)。
    ''' 読めないか登録済みの機器と同じ (CDeviceUtility.IsDuplicate) なら登録しない。結果は ConfirmRegistDialog で示す。
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        Dim device As Bean = MainModule.MyApp.GetNewDevice()
        device.SetValue("Visible", True)
        Using address As New FNewHostAddressSetting
            address.DeviceInfo = device
            ' Cancelling either the address step or the edit dialog drops the new device, and
            ' nothing is registered or saved.
            If address.ShowDialog(Me) <> DialogResult.OK Then Return
            device.SetValue("HostAddress", address.HostAddress)
        End Using
        If Not EditDevice(device) Then Return

        Dim errorKeys As New Specialized.StringCollection
        Dim reader As New CGetDeviceMibValue2
        reader.SnmpSettingList = New CSnmpSettingCollection
        ' The read uses a single SNMP setting built from the device's own "SNMP" Bean as it stands
        ' after editing.
        reader.SnmpSettingList.Add(CSnmpDeviceConverter.SnmpBeanToSnmpSetting(device.GetValueAsBean("SNMP")))
        ' No answer from the device is treated the same as a duplicate: the device is not
        ' registered.
        Dim found As CSNMPDevice = reader.GetSnmpDevice(device.GetValueAsString("HostAddress"))
        If found IsNot Nothing Then
            CSnmpDeviceConverter.SnmpToBean(found, device)
            ComControl.CGetOpenApiVersion.GetOpenApiVersion(device)
        End If
        ' The duplicate check runs after the SNMP values are filled in. The device is not in the
        ' list yet, so it cannot match itself.
        If found Is Nothing OrElse CDeviceUtility.IsDuplicate(device, MainModule.MyApp.DeviceList) Then
            errorKeys.Add(device.GetValueAsString("Key"))
        Else
            MainModule.MyApp.DeviceList.Add(device)
            ' The list is saved to storage immediately after each successful addition.
            MainModule.MyApp.SaveDeviceList()
            updateDeviceList()
        End If
        Using result As New ConfirmRegistDialog
            ' The result dialog is shown every time with this device. On failure its Key is also
            ' in errorKeys.
            result.AppendedDeviceList = New List(Of Bean)(New Bean() {device})
            result.AppendErrorDeviceKeyList = errorKeys
            result.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>編集: 選んだデバイスのコピーを編集し、OK なら一覧の中で置き換えて保存する</summary>
    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
        Dim device As Bean = selectedDevice()
        If device Is Nothing Then Return
        ' Pages may write before a later page fails, so editing a copy keeps a cancelled edit from
        ' changing the stored device.
        Dim edited As Bean = device.Copy()
        If Not EditDevice(edited) Then Return
        ' The edited copy takes the original's position in DeviceList.
        MainModule.MyApp.DeviceList(MainModule.MyApp.DeviceList.IndexOf(device)) = edited
        MainModule.MyApp.SaveDeviceList()
        updateDeviceList()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim device As Bean = selectedDevice()
        If device Is Nothing OrElse CMessageBox.ShowYesNoWarning(My.Resources.MESSAGE_CONFIRM_DELETESELECTEDDATA) <> DialogResult.Yes Then
            Return
        End If
        MainModule.MyApp.DeviceList.Remove(device)
        MainModule.MyApp.SaveDeviceList()
        updateDeviceList()
    End Sub

    ''' <summary>編集画面を開く。OK なら device に各ページの値が入っている。</summary>
    Private Function EditDevice(ByVal device As Bean) As Boolean
        ' On OK every page has written into device. On Cancel the earlier pages may still have
        ' written part of their data.
        Using dialog As New EditDialog(device)
            Return dialog.ShowDialog(Me) = DialogResult.OK
        End Using
    End Function

    ''' <summary>
    ''' デバイス 1 台の編集画面: 基本 (FEditInfoPanel1), OpenAPI (3), TCP (4), SNMP (5) と各プラグインの登録パネルのタブ。
    ''' どのページにも同じ Bean を SetTargetData と UpdateTargetData に渡す (FEditInfoPanel3 は SetTargetData の Bean に書く)。
    ''' </summary>
    Public Class EditDialog
        Inherits Form

        Friend Tabs As New TabControl With {.Dock = DockStyle.Fill}
        Friend Panel1 As New FEditInfoPanel1
        Friend Panel3 As New FEditInfoPanel3
        Friend Panel4 As New FEditInfoPanel4
        Friend Panel5 As New FEditInfoPanel5
        ''' <summary>
        ''' 書き込む順。FEditInfoPanel1 はデバイスの "SNMP" を自分の持つ (ホストアドレス変更後は新しい) Bean のコピーで
        ''' 置き換えるので、"SNMP" に書く FEditInfoPanel5 はその後。
        ''' </summary>
        Friend Pages As New List(Of IDeviceRegistPanel)
        Friend WithEvents btnOK As New Button With {.Name = "btnOK", .Text = "OK"}
        Private btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel}
        ''' <summary>
        ''' The Bean that every page writes into when OK is clicked.
        ''' </summary>
        Private m_Device As Bean

        Public Sub New(ByVal device As Bean)
            m_Device = device
            Me.Text = "Device registration"
            Me.StartPosition = FormStartPosition.CenterParent
            Me.ShowInTaskbar = False
            Me.FormBorderStyle = FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.AcceptButton = btnOK
            Me.CancelButton = btnCancel
            addPage("Basic", Panel1)
            addPage("OpenAPI", Panel3)
            addPage("TCP", Panel4)
            addPage("SNMP", Panel5)
            ' Plugin pages are added after the built-in pages, so they are also written after
            ' them.
            For Each manifest As CPluginManifest In MainModule.MyApp.ManifestList
                Try
                    ' A plugin that throws while giving its panel is skipped, and it gets no tab.
                    Dim page As IDeviceRegistPanel = MainModule.MyApp.GetPluginFactory(manifest.id).Plugin.GetRegistDevicePanel(manifest.id)
                    ' Nothing and non-Control results fail TypeOf and are skipped, because addPage
                    ' casts the page to Control.
                    If TypeOf page Is Control Then
                        addPage(manifest.name, page)
                    End If
                Catch ex As Exception
                End Try
            Next
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True, .FlowDirection = FlowDirection.RightToLeft}
            buttons.Controls.AddRange(New Control() {btnCancel, btnOK})
            Me.Controls.Add(Tabs)
            Me.Controls.Add(buttons)
            ' The client size is taken from the largest page at its own size, plus fixed margins.
            Dim width As Integer = 0, height As Integer = 0
            For Each page As Control In Pages
                width = Math.Max(width, page.Width)
                height = Math.Max(height, page.Height)
            Next
            Me.ClientSize = New Size(width + 16, height + 70)
            ' Data is set only after all pages exist, and every page gets the same Bean.
            For Each page As IDeviceRegistPanel In Pages
                page.SetTargetData(device)
            Next
        End Sub

        Private Sub addPage(ByVal title As String, ByVal page As IDeviceRegistPanel)
            Dim tab As New TabPage(title)
            ' The page is not docked, so it keeps the size measured for the client size.
            tab.Controls.Add(CType(page, Control))
            Tabs.TabPages.Add(tab)
            Pages.Add(page)
        End Sub

        ''' <summary>各ページを順に書き込む。入力エラーのページで止まり、そのページと欄を示す。</summary>
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            For Each page As IDeviceRegistPanel In Pages
                If Not page.UpdateTargetData(m_Device, True) Then
                    ' Each page's parent is the TabPage made in addPage, so the failing page's tab
                    ' is brought forward.
                    Tabs.SelectedTab = CType(CType(page, Control).Parent, TabPage)
                    ' The message is shown only when it is non-empty. Focus moves to the error
                    ' control only when there is one.
                    If Not String.IsNullOrEmpty(page.GetErrorMessage()) Then
                        CMessageBox.ShowError(page.GetErrorMessage())
                    End If
                    If page.GetErrorControl() IsNot Nothing Then
                        page.GetErrorControl().Focus()
                    End If
                    Return
                End If
            Next
            ' DialogResult is set to OK only after every page has written successfully.
            Me.DialogResult = DialogResult.OK
        End Sub

    End Class

End Class

End Namespace
