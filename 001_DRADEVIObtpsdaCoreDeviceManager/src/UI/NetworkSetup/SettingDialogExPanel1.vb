' Loads a device Bean into the network-settings panel, lets the user edit its IP, subnet, gateway,
' sysName and sysLocation, and writes valid edits back into the Bean. UpdateUI must run before
' UpdateData, because UpdateData writes into the working copy that UpdateUI stores in
' m_DeviceManagementInfo. When validation fails, UpdateData returns False and the caller reads
' GetErrorMessage and GetErrorControl, which report the first failing field. GetControl lets
' outside code find the input control for a named setting item.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.NetworkSetup
Public Class SettingDialogExPanel1
    Implements SettingDialogExPanelInterface
    ''' <summary>
    ''' Working copy made by Bean.Copy in UpdateUI; edits go here, and the caller's bean only
    ''' receives it when UpdateData succeeds.
    ''' </summary>
    Private m_DeviceManagementInfo As Bean
    ''' <summary>
    ''' Error text from the latest checkInputData run, cleared at the start of each run and returned
    ''' by GetErrorMessage.
    ''' </summary>
    Private m_LasgErrorMessage As String
    ''' <summary>
    ''' Control that failed the latest check, or Nothing if it passed; returned by GetErrorControl.
    ''' </summary>
    Private m_LastErrorControl As Control

    ''' <summary>
    ''' Update data from UI to DataObj
    ''' </summary>
    ''' <param name="deviceBean"></param>
    ''' <returns></returns>
    ''' <remarks>This function will be called by Framework</remarks>
    Public Function UpdateData(ByRef deviceBean As Bean) As Boolean Implements SettingDialogExPanelInterface.UpdateData
        'Input Check
        If Not checkInputData() Then
            ' On failure neither the working copy nor deviceBean is changed.
            Return False
        End If
        ' SettingData
        m_DeviceManagementInfo.SetValue("IPv4", txtIpAddress_Setting.Text)
        ' SettingData
        m_DeviceManagementInfo.SetValue("sysName", txtsysName.Text)
        ' SettingData
        m_DeviceManagementInfo.SetValue("sysLocation", txtsysLocation.Text)
        ' Setting
        m_DeviceManagementInfo.SetValue("IPv4Gateway", txtDefaultGateway.Text)
        ' SettingData
        m_DeviceManagementInfo.SetValue("IPv4Subnet", txtSubnetMask.Text)
        ' SettingData
        m_DeviceManagementInfo.SetValue("IPv4AutoConfig", rdoIpAddress_Auto.Checked)
        ' SettingData
        deviceBean = m_DeviceManagementInfo
        ' deviceBean is ByRef, so the caller's variable now points at the panel's working copy.
        Return True
    End Function

    ''' <summary>
    ''' Update UI by DataObj
    ''' </summary>
    ''' <param name="deviceBean"></param>
    ''' <remarks>This function will be called by Framework</remarks>
    Public Sub UpdateUI(ByVal deviceBean As Bean) Implements SettingDialogExPanelInterface.UpdateUI
        'SetValueTo UI
        m_DeviceManagementInfo = deviceBean.Copy()
        ' IPv4 fills two boxes: txtIpAddress shows the loaded value, while txtIpAddress_Setting is
        ' the one UpdateData writes back.
        txtModelName.Text = m_DeviceManagementInfo.GetValueAsString("ModelName")
        txtIpAddress.Text = m_DeviceManagementInfo.GetValueAsString("IPv4")
        txtIpAddress_Setting.Text = m_DeviceManagementInfo.GetValueAsString("IPv4")
        txtMacAddress.Text = m_DeviceManagementInfo.GetValueAsString("MacAddress")
        txtsysName.Text = m_DeviceManagementInfo.GetValueAsString("sysName")
        txtsysLocation.Text = m_DeviceManagementInfo.GetValueAsString("sysLocation")
        txtDefaultGateway.Text = m_DeviceManagementInfo.GetValueAsString("IPv4Gateway")
        txtSubnetMask.Text = m_DeviceManagementInfo.GetValueAsString("IPv4Subnet")
        ' Only one radio button is set. If Auto's Checked value changes, its CheckedChanged
        ' handler runs and updateEnable refreshes the manual fields.
        If m_DeviceManagementInfo.GetValueAsBoolean("IPv4AutoConfig") Then
            rdoIpAddress_Auto.Checked = True
        Else
            rdoIpAddress_Manual.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Enables the address, gateway and subnet boxes only in manual mode, since in auto mode those
    ''' values are not entered by hand.
    ''' </summary>
    Private Sub updateEnable()
        Dim IsEnable As Boolean = True
        If rdoIpAddress_Auto.Checked Then
            IsEnable = False
        End If

        txtIpAddress_Setting.Enabled = IsEnable
        txtDefaultGateway.Enabled = IsEnable
        txtSubnetMask.Enabled = IsEnable
    End Sub

    ''' <summary>
    ''' CheckedChanged fires when Auto becomes checked and when it becomes unchecked, so this one
    ''' handler covers switching in both directions.
    ''' </summary>
    Private Sub rdoIpAddress_Auto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoIpAddress_Auto.CheckedChanged
        updateEnable()
    End Sub

    ''' <summary>
    ''' Input Check
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function checkInputData() As Boolean
        ' Reset first so a pass leaves no stale error from an earlier call.
        m_LasgErrorMessage = ""
        m_LastErrorControl = Nothing
        ' sysName Input Check
        If Not CCheckUtil.IsAscii(txtsysName.Text) Then
            m_LastErrorControl = txtsysName
            m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_NOTASCII
            Return False
        End If
        ' sysLocation Input  Check
        If Not CCheckUtil.IsAscii(txtsysLocation.Text) Then
            m_LastErrorControl = txtsysLocation
            m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_NOTASCII
            Return False
        End If
        ' IP  Input  Check
        ' auto(BootProtocl) ,
        If rdoIpAddress_Manual.Checked Then
            ' The empty check runs before the format check, so a blank field reports REQUIRED
            ' rather than IPADDRESS.
            If txtIpAddress_Setting.Text Is Nothing OrElse txtIpAddress_Setting.Text.Equals("") Then
                m_LastErrorControl = txtIpAddress_Setting
                m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_REQUIRED
                Return False
            End If
            'IP  IP check
            If Not checkIp(txtIpAddress_Setting.Text) Then
                m_LastErrorControl = txtIpAddress_Setting
                m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_IPADDRESS
                Return False
            End If

            'sub Input Check
            If txtSubnetMask.Text Is Nothing OrElse txtSubnetMask.Text.Equals("") Then
                m_LastErrorControl = txtSubnetMask
                m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_REQUIRED
                Return False
            End If
            'subnet check
            If Not checkIp(txtSubnetMask.Text) Then
                m_LastErrorControl = txtSubnetMask
                m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_IPADDRESS
                Return False
            End If

            If txtDefaultGateway.Text Is Nothing OrElse txtDefaultGateway.Text.Equals("") Then
                m_LastErrorControl = txtDefaultGateway
                m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_REQUIRED
                Return False
            End If
            'check
            If Not checkIp(txtDefaultGateway.Text) Then
                m_LastErrorControl = txtDefaultGateway
                m_LasgErrorMessage = My.Resources.COMMON_INPUTERROR_IPADDRESS
                Return False
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Every IP-style field goes through this one helper, so changing the rule here changes it for
    ''' the address, subnet and gateway together.
    ''' </summary>
    Private Function checkIp(ByVal target As String) As Boolean
        Return CCheckUtil.IsIPV4(target)
    End Function

    Public Function GetErrorControl() As Control Implements SettingDialogExPanelInterface.GetErrorControl
        Return m_LastErrorControl
    End Function

    Public Function GetErrorMessage() As String Implements SettingDialogExPanelInterface.GetErrorMessage
        Return m_LasgErrorMessage
    End Function

    Private Sub SettingDialogExPanel1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Applies the shared form setup and tooltip, then passes the input labels to InitLabel.
        CCommonUI.InitFormCommonUi(Me, ToolTip1)
        CCommonUI.InitLabel(New Control() {lblSysname, lblSyslocation, lblIpSettingMethod, lblIpAddress_After, lblSubnetmask, lblDefaultGateway}, Nothing)
    End Sub

    ''' <summary>
    ''' Maps a setting item name to the control that edits it; unknown names return Nothing.
    ''' "BootProtocl" returns whichever radio button is currently checked, and "IPv4" returns the
    ''' editable box, not the display box.
    ''' </summary>
    Public Function GetControl(ByVal ItemName As String) As System.Windows.Forms.Control Implements SettingDialogExPanelInterface.GetControl
        GetControl = Nothing
        Select Case ItemName
            Case "sysName"
                GetControl = txtsysName
            Case "sysLocation"       '  SysLocation
                GetControl = txtsysLocation
            Case "Subnet"           'Subnet 
                GetControl = txtSubnetMask
            Case "Gateway"          'Gateway 
                GetControl = txtDefaultGateway
            Case "BootProtocl"      '  IP Setting Method
                If rdoIpAddress_Auto.Checked Then
                    GetControl = rdoIpAddress_Auto
                Else
                    GetControl = rdoIpAddress_Manual
                End If
            Case "IPv4"             ' IPv4IP  IP    
                GetControl = txtIpAddress_Setting
        End Select
    End Function
End Class
End Namespace
