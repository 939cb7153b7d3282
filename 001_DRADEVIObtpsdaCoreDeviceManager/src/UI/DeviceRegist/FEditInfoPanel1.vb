' Edits one registered device's bean for the caller, through the device-registration panel
' interface. The bean is kept in m_EditInfo and set by SetTargetData. updateToGui redraws the
' controls from it whenever it changes, and UpdateTargetData checks the user's edits and writes
' them into a target bean. A manual SNMP query fills the model name, system name and object ID
' while the model name is still empty. Changing the host address opens a dialog, then a
' BackgroundWorker queries the new address behind a progress form; the result replaces m_EditInfo
' only when its MAC address matches the stored one.
Imports DRADEVIO.bt.psa.v3.Library.Sdk2Snmp
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DRADEVIO.bt.psda.Core.DataContainer
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.DataConvert
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.ComControl
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppOption.RegistGroup

Namespace UI.DeviceRegist

Public Class FEditInfoPanel1
    Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IDeviceRegistPanel

    ''' <summary>
    ''' Groups are loaded before updateToGui so the bean's group name is written over the default
    ''' selection, not the other way round.
    ''' </summary>
    Private Sub FEditInfoPanel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'init common ui;
        CCommonUI.InitFormCommonUi(Me, ToolTip1)
        CCommonUI.InitLabel(New Control() {lblGroupName_Acs, lblRegistName_Acs, lblAdminPassword_Acs, lblAdminPasswordConfirm_Acs}, _
                                                  New Control() {lblRegistName_Acs})
        iniGroupCombobox()

        updateToGui()
    End Sub

    Private Sub updateToGui()
        ' There is nothing to show until SetTargetData has supplied a bean, and the load handler
        ' may run before that.
        If m_EditInfo Is Nothing Then
            Exit Sub
        End If

        '' 暫定対応 Local IF MF配下アクセス制限フラグ = Trueの場合に設定項目を不可にする
        Dim isAccessLimited As Boolean = False
        Dim isLocalFileMf As Boolean = False
        ' ホストアドレス
        Me.txtHostAddress.Text = m_EditInfo.GetValueAsString("HostAddress")
        ' 型名
        Me.txtModelName_No.Text = m_EditInfo.GetValueAsString("ModelName")
        ' 機器名称
        Me.txtSysName_No.Text = m_EditInfo.GetValueAsString("sysName")
        ' グループ名
        cmbGroupName.Text = m_EditInfo.GetValueAsString("GroupName")
        ' 登録名
        Me.txtRegisterName.Text = m_EditInfo.GetValueAsString("RegistrationName")
        Me.chkVisible.Checked = m_EditInfo.GetValueAsBoolean("Visible")
        Me.chkSaveAdminPassword_Acs.Checked = m_EditInfo.GetValueAsBoolean("IsAdminPasswordSaved")
        ' 保存した管理者パスワード
        Me.txtAdminPassword.Text = m_EditInfo.GetValueAsString("AdministratorPassword")
        ' 保存した管理者パスワード（確認用）
        Me.txtAdminPassword_Confirm.Text = m_EditInfo.GetValueAsString("AdministratorPassword")
        'm_sysObjectID
        m_sysObjectID = m_EditInfo.GetValueAsString("sysObjectID")
        'LocalファイルMF_アクセス制限
        isAccessLimited = m_EditInfo.GetValueAsBoolean("IsAccessLimitEnable")
        isLocalFileMf = m_EditInfo.GetValueAsBoolean("IsLocalFileManagement")
        ' 型名が取得できていない場合、ボタンを活性にして、取得できている場合には非活性にする
        If Me.txtModelName_No.Text Is Nothing OrElse String.Empty.Equals(Me.txtModelName_No.Text) Then
            GetSystemInfoButton.Enabled = True
        Else
            GetSystemInfoButton.Enabled = False
        End If

        'LocalファイルMF配下場合が、強制的に変更ボタンを無効
        If m_EditInfo.GetValueAsBoolean("IsLocalFileManagement") = True Then
            btnChangeHostAddress.Enabled = False
        End If

        ' The password fields follow the save checkbox, here and in its CheckedChanged handler.
        pnlAdminPassword.Enabled = Me.chkSaveAdminPassword_Acs.Checked

        ' The whole admin password settings area is locked when the bean sets either access
        ' limiting or local file management.
        pnlAdminPasswordSetting.Enabled = Not (isAccessLimited Or isLocalFileMf)

    End Sub

    ''' <summary>
    ''' Replaces the edited bean and redraws. The bean also supplies values the panel does not show,
    ''' which UpdateTargetData copies over.
    ''' </summary>
    Public Sub SetTargetData(ByVal target As DataContainer.BeanDefine.Bean) Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IDeviceRegistPanel.SetTargetData
        m_EditInfo = target
        updateToGui()
    End Sub

    ''' <summary>
    ''' Checks the input first and writes nothing to target on failure. On False the failing control
    ''' is kept in m_ErrorControl for GetErrorControl. isClosing is not read.
    ''' </summary>
    Public Function UpdateTargetData(ByVal target As DataContainer.BeanDefine.Bean, ByVal isClosing As Boolean) As Boolean Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IDeviceRegistPanel.UpdateTargetData
        '' 登録名を入力した後にOKボタンをクリックする
        If Me.txtRegisterName.Text Is Nothing OrElse "".Equals(Me.txtRegisterName.Text.Trim) Then
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_REQUIRED, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtRegisterName.Focus()
            m_ErrorControl = Me.txtRegisterName
            Return False
        End If

        '' パスワードの一致性をチェックする
        If Me.chkSaveAdminPassword_Acs.Checked AndAlso Not Me.txtAdminPassword.Text.Equals(Me.txtAdminPassword_Confirm.Text) Then
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_PASSWORD_NOTSAME, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.txtAdminPassword.Focus()
            m_ErrorControl = Me.txtAdminPassword
            Return False
        End If

        target.SetValue("HostAddress", Me.txtHostAddress.Text)
        target.SetValue("RegistrationName", Me.txtRegisterName.Text)
        target.SetValue("GroupName", Me.cmbGroupName.Text)
        target.SetValue("Visible", Me.chkVisible.Checked)
        target.SetValue("IsAdminPasswordSaved", Me.chkSaveAdminPassword_Acs.Checked)

        If Me.chkSaveAdminPassword_Acs.Checked Then
            target.SetValue("AdministratorPassword", Me.txtAdminPassword.Text)
        Else
            ' With saving unchecked the stored password is cleared, whatever the text boxes still
            ' hold.
            target.SetValue("AdministratorPassword", "")
        End If

        target.SetValue("ModelName", txtModelName_No.Text)
        target.SetValue("sysObjectID", m_sysObjectID)

        ' The address fields and SNMP data come from m_EditInfo, not from controls, so after a
        ' host address change they carry the values from the new query.
        target.SetValue("DnsHostName", m_EditInfo.GetValueAsString("DnsHostName"))
        target.SetValue("SmbHostName", m_EditInfo.GetValueAsString("SmbHostName"))
        target.SetValue("IPv4", m_EditInfo.GetValueAsString("IPv4"))
        target.SetValue("IPv6Global", m_EditInfo.GetValueAsString("IPv6Global"))
        target.SetValue("IPv6Local", m_EditInfo.GetValueAsString("IPv6Local"))

        target.SetValue("SNMP", m_EditInfo.GetValueAsBean("SNMP").Copy())
        Return True
    End Function

    Public Function GetErrorMessage() As String Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IDeviceRegistPanel.GetErrorMessage
        Return m_ErrorMessage
    End Function

    Public Function GetErrorControl() As System.Windows.Forms.Control Implements DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface.IDeviceRegistPanel.GetErrorControl
        Return m_ErrorControl
    End Function

    ''' <summary>
    ''' Fills the combo from the application's group list and selects the group flagged as default.
    ''' With no flagged group, index 0 is selected; with several, the last one wins.
    ''' </summary>
    Private Sub iniGroupCombobox()
        m_RegistGroupList = MainModule.MyApp.RegistGroupList
        ' DropDown style lets the user type a group name that is not in the list, and the typed
        ' text is what UpdateTargetData stores.
        cmbGroupName.DropDownStyle = ComboBoxStyle.DropDown
        cmbGroupName.Items.Clear()
        Dim idx As Integer
        Dim defaultIdx As Integer
        For idx = 0 To m_RegistGroupList.Count - 1
            cmbGroupName.Items.Add(m_RegistGroupList(idx).GroupName)
            If m_RegistGroupList(idx).IsDefault Then
                defaultIdx = idx
            End If
        Next
        cmbGroupName.SelectedIndex = defaultIdx
    End Sub

    ' MFPシステム情報取得(modelnameとsysObjectID取得）
    Private Delegate Sub updateDeviceStatusDelegate(ByVal device As CSNMPDevice)
    ''' <summary>
    ''' Queries the address now in the text box synchronously, so the form waits for the SNMP call
    ''' to return.
    ''' </summary>
    Private Sub GetSystemInfoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetSystemInfoButton.Click
        Dim dv As CGetDeviceMibValue
        dv = New CGetDeviceMibValue()
        Dim target As CSNMPDevice = Nothing
        Dim ip As String = txtHostAddress.Text
        Try
            target = dv.GetSnmpDevice(ip, False)
            If Me.Visible Then
                ' The click handler already runs on the UI thread, so Invoke runs
                ' updateSystemInfo at once. SNMP failures are swallowed and leave the fields
                ' unchanged.
                Me.Invoke(New updateDeviceStatusDelegate(AddressOf updateSystemInfo), New Object() {target})
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A device with a missing or empty SysOID counts as not answered, and nothing changes.
    ''' Otherwise the model name takes SysDescription, and the object ID is kept in m_sysObjectID
    ''' for UpdateTargetData.
    ''' </summary>
    Private Sub updateSystemInfo(ByVal device As CSNMPDevice)
        If device Is Nothing Then
            Return
        End If

        If device.SysOID IsNot Nothing AndAlso Not String.Empty.Equals(device.SysOID) Then
            '' Snmp値更新
            txtModelName_No.Text = device.SysDescription
            m_sysObjectID = device.SysOID
            txtSysName_No.Text = device.SysName
        End If

    End Sub

    ''' <summary>
    ''' ホストアドレスの変更ボタンクリック時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnChangeHostAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeHostAddress.Click

        ' The dialog receives the current bean and returns the new address plus the SNMP settings
        ' to query it with.
        Dim dialog As New FNewHostAddressSetting
        dialog.DeviceInfo = m_EditInfo

        Dim ret As DialogResult = dialog.ShowDialog(Me)
        If ret = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        m_NewAddress = dialog.HostAddress

        m_SnmpSettingList = dialog.GetSnmpSettingList()
        GetDeviceInfomation()

    End Sub

    ''' <summary>
    ''' Shows a progress dialog modally with getDeviceInfo registered as its start procedure, which
    ''' starts the worker. Cancelling the dialog asks the worker to stop. The progress form is
    ''' disposed and cleared in Finally on every path, so later callbacks find it Nothing.
    ''' </summary>
    Private Sub GetDeviceInfomation()
        Try
            Try
                BackgroundWorker1.WorkerSupportsCancellation = True
                progressForm = New FCommonProgress
                progressForm.SetInitializeProcessingTime(4)
                progressForm.SetStatusString(My.Resources.STATUS_PROCESSING_ACCESSTOMFP)
                progressForm.setStartProc(AddressOf getDeviceInfo)
                Application.DoEvents()

                If progressForm.ShowDialog(Me) = DialogResult.Cancel Then
                    If BackgroundWorker1 IsNot Nothing Then
                        BackgroundWorker1.CancelAsync()
                    End If
                    Return
                End If
            Catch ex As Exception
            Finally
                If progressForm IsNot Nothing Then
                    progressForm.Dispose()
                End If
                progressForm = Nothing
            End Try
        Catch ex As Exception
        End Try
    End Sub

    Private Sub getDeviceInfo()
        ' The address is passed as the worker argument rather than read from a control on the
        ' worker thread.
        BackgroundWorker1.RunWorkerAsync(m_NewAddress)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread and queries the new address with the dialog's SNMP settings. On
    ''' success, e.Result is an updated copy of the bean. It is Nothing when the device does not
    ''' answer or the address cannot be applied.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim dv As CGetDeviceMibValue2
        dv = New CGetDeviceMibValue2()
        Dim target As CSNMPDevice = Nothing
        Dim ip As String = Convert.ToString(e.Argument)

        ' Changes go to the copy; m_EditInfo is replaced only in showAppendForm, after the MAC
        ' check.
        Dim dvInfo As Bean = m_EditInfo.Copy()

        dv.SnmpSettingList = Me.m_SnmpSettingList

        target = dv.GetSnmpDevice(ip)

        ' Cancellation is checked after each slow step, and a cancelled run sets e.Cancel so
        ' RunWorkerCompleted shows nothing.
        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Return
        End If

        ' A MAC address is required because showAppendForm uses it to confirm the same device
        ' answered.
        If target IsNot Nothing AndAlso target.MacAddress IsNot Nothing Then
            '' Snmp値更新
            CSnmpDeviceConverter.UpdateBasicInfoForChangeHostAddress(target, dvInfo)
            CSnmpDeviceConverter.UpdateSnmpInfo(target, dvInfo)

            '' ホストアドレスを変更する
            If Not CHostAddressCheck.UpdateHostAddress(dvInfo, ip) Then

                If BackgroundWorker1.CancellationPending Then
                    e.Cancel = True
                    Return
                End If
                ''If the address not changed
                If Not CHostAddressCheck.UpdateHostAddress(dvInfo, ip) Then
                    e.Result = Nothing
                    Return
                End If
                If BackgroundWorker1.CancellationPending Then
                    e.Cancel = True
                    Return
                End If

            End If
            e.Result = dvInfo
        Else
            e.Result = Nothing
        End If

        If BackgroundWorker1.CancellationPending Then
            e.Cancel = True
            Return
        End If

    End Sub
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' Cancelled runs end here without any message.
        If BackgroundWorker1.CancellationPending Then
            Return
        End If
        If e.Cancelled Then
            Return
        End If
        Try
            'call UI updata api;
            Me.Invoke(New showAppendFormDelegate(AddressOf showAppendForm), New Object() {If(e.Error Is Nothing, e.Result, Nothing)})
        Catch ex As Exception
        Finally
            If progressForm IsNot Nothing Then
                progressForm.TaskEnd()
            End If
        End Try
    End Sub

    Private Delegate Sub showAppendFormDelegate(ByVal target As Object)
    ''' <summary>
    ''' Reports the outcome. Nothing means no usable answer. A different MAC address means another
    ''' device answered at the new address, and the change is rejected. Otherwise the new bean
    ''' becomes m_EditInfo and the controls are redrawn.
    ''' </summary>
    Private Sub showAppendForm(ByVal target As Object)
        If progressForm IsNot Nothing Then
            Try
                progressForm.TaskEnd()
            Catch ex As Exception
            End Try
        End If
        If target Is Nothing Then
            MessageBox.Show(My.Resources.STATUS_ERROR_CONNECTTOMFP, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        Dim newDeviceInfo As Bean = CType(target, Bean)

        '' MACアドレスをチェックする 
        Dim oldMacAddress As String = m_EditInfo.GetValueAsString("MacAddress")
        Dim newMacAddress As String = newDeviceInfo.GetValueAsString("MacAddress")

        ' The comparison is exact string equality, so MAC values that differ in any character,
        ' including letter case, count as different devices.
        If Not oldMacAddress.Equals(newMacAddress) Then
            MessageBox.Show(My.Resources.STATUS_ERROR_NOTSAMEMFP, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        m_EditInfo = newDeviceInfo

        updateToGui()

        MessageBox.Show(My.Resources.MESSAGE_UPDATEHOSTADDRESS_COMPLETED, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub chkSaveAdminPassword_Acs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSaveAdminPassword_Acs.CheckedChanged
        pnlAdminPassword.Enabled = Me.chkSaveAdminPassword_Acs.Checked
    End Sub

#Region "Dev kit variables"
    '' Device
    Private m_EditInfo As Bean
    '' グループ一覧管理の変数
    Private m_RegistGroupList As CRegistGroupList
    '' 接続するモデルのオブジェクトID
    Private m_sysObjectID As String
    '' Snmp Setting
    Private m_SnmpSettingList As CSnmpSettingCollection

    ''' <summary>
    ''' Returned by GetErrorMessage; nothing in this class assigns it.
    ''' </summary>
    Private m_ErrorMessage As String

    ''' <summary>
    ''' The control that last failed validation, returned by GetErrorControl; a later successful
    ''' call does not reset it.
    ''' </summary>
    Private m_ErrorControl As Control

    ''' <summary>
    ''' Address chosen in the host address dialog, handed to the worker as its argument.
    ''' </summary>
    Private m_NewAddress As String

    Private m_SnmpSettingForUpdateAddress As CSnmpSettingCollection

    ''' <summary>
    ''' Set only while GetDeviceInfomation's progress dialog is open and Nothing otherwise, which is
    ''' why callers check it before TaskEnd.
    ''' </summary>
    Private progressForm As FCommonProgress

#End Region '' Dev kit variables.

End Class
End Namespace
