' Reads a network device's name, location and IP settings over SNMP when the dialog loads, shows
' them for editing, and writes the changes back when the user applies them. On load, the device is
' read with the community "public", then "private", then a name the user types. The values read
' are kept in the m_Get* fields, copied to the controls, and later used as the baseline that
' checkModifyNetwork compares against. On apply, the input is validated, the name and location are
' written, and the network settings are written only when they changed. m_WriteCommunityName is
' shared by both write paths.
Imports System.Net
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DRADEVIO.bt.psda.Core.DataContainer
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI

Public Class SettingDialog
    ''' <summary>
    ''' These two community names are tried in this order by getCurrentSysName before the user is
    ''' asked for one.
    ''' </summary>
    Private Const DEFAULT_READ_COMMUNITY As String = "public"
    Private Const DEFAULT_WRITE_COMMUNITY As String = "private"

    ''' <summary>
    ''' Starts as the default write community and is replaced by whatever the user enters after a
    ''' failed write. Later writes in the same dialog session therefore reuse that name.
    ''' </summary>
    Private m_WriteCommunityName As String = DEFAULT_WRITE_COMMUNITY

    '描画開始時点の値を保持するためのプロパティ
    '開始時のユーザ設定値を保持するためのプロパティ
    Private m_GetSysName As String = ""
    ''' <summary>
    ''' Baseline from the last successful device read; stays empty when every read attempt fails.
    ''' </summary>
    Private m_GetSysLocation As String = ""
    Private m_GetGateway As String = ""
    Private m_GetSubnet As String = ""
    ''' <summary>
    ''' Defaults to False, so after a failed read updateToGui selects the manual radio button.
    ''' </summary>
    Private m_GetBootProtocolAuto As Boolean

    'デバイス情報を保持するプロパティ
    Private m_DeviceManagementInfo As BeanDefine.Bean

    '名前、アドレス等の変更結果を返すプロパティ
    Private m_ModifySysName As Boolean = False
    ''' <summary>
    ''' Set by checkModifyNetwork and cleared again when the user declines or the write fails, so
    ''' callers can read it after the dialog closes.
    ''' </summary>
    Private m_ModifyNetwork As Boolean = False
    ''' <summary>
    ''' When True, a successful apply also shows the registration notice after the completion
    ''' message.
    ''' </summary>
    Public ShowRegistrationMessage As Boolean = True

#Region "プロパティ"

    '名前、アドレス等の変更結果を返すプロパティ
    ReadOnly Property ModifySysName() As Boolean
        Get
            ' Reports whether the last apply changed the name or location; it is cleared on a
            ' declined or failed apply.
            Return m_ModifySysName
        End Get
    End Property

    ReadOnly Property ModifyNetwork() As Boolean
        Get
            ' Reports whether the last apply changed the address, mask, gateway or DHCP choice; it
            ' is cleared on a declined or failed apply.
            Return m_ModifyNetwork
        End Get
    End Property

    Property GetSysName() As String
        Get
            Return m_GetSysName
        End Get
        Set(ByVal Value As String)
            ' A value set here before Load is overwritten when a device read succeeds.
            m_GetSysName = Value
        End Set
    End Property

    Property GetSysLocation() As String
        Get
            Return m_GetSysLocation
        End Get
        Set(ByVal Value As String)
            m_GetSysLocation = Value
        End Set
    End Property

    Property GetGateway() As String
        Get
            Return m_GetGateway
        End Get
        Set(ByVal Value As String)
            m_GetGateway = Value
        End Set
    End Property

    Property GetSubnet() As String
        Get
            Return m_GetSubnet
        End Get
        Set(ByVal Value As String)
            m_GetSubnet = Value
        End Set
    End Property

    Property GetBootProtocolAuto() As Boolean
        Get
            Return m_GetBootProtocolAuto
        End Get
        Set(ByVal Value As Boolean)
            m_GetBootProtocolAuto = Value
        End Set
    End Property

    'デバイス情報を保持するプロパティ
    Property DeviceManagementInfo As BeanDefine.Bean
        Get
            Return m_DeviceManagementInfo
        End Get
        Set(ByVal Value As BeanDefine.Bean)
            ' Must be set before the dialog loads; Load and every SNMP call read IPv4, sysObjectID
            ' and the SNMP sub-bean from it.
            m_DeviceManagementInfo = Value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' 名前、アドレスに変更があるかチェックする。
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub checkModifyNetwork()
        '名前、アドレスに変更があるかチェックする
        m_ModifySysName = False
        m_ModifyNetwork = False
        ' Name and location both feed only the name flag, so a location edit alone still counts as
        ' a name change.
        If Not (m_GetSysName.Equals(txtsysName.Text)) Then
            m_ModifySysName = True
        End If
        If Not (m_GetSysLocation.Equals(txtsysLocation.Text)) Then
            m_ModifySysName = True
        End If
        ' The IP address is compared with the device bean's IPv4 value, not with a value read over
        ' SNMP, because the read does not return one.
        If Not (m_DeviceManagementInfo.GetValueAsString("IPv4").Equals(txtIpAddress_Setting.Text)) Then
            m_ModifyNetwork = True
        End If
        If Not (m_GetGateway.Equals(txtDefaultGateway.Text)) Then
            m_ModifyNetwork = True
        End If
        If Not (m_GetSubnet.Equals(txtSubnetMask.Text)) Then
            m_ModifyNetwork = True
        End If
        ' The network flag is set whenever the selected radio button differs from the boot
        ' protocol that was read, in either direction.
        If (rdoIpAddress_Auto.Checked) Then
            If (Not m_GetBootProtocolAuto) Then
                m_ModifyNetwork = True
            End If
        Else
            If (m_GetBootProtocolAuto) Then
                m_ModifyNetwork = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' 設定変更ボタンのイベント処理
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub btnApplySetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApplySetting.Click

        '入力チェックを行う
        '入力チェックNGの場合はメッセージを表示してそのまま終了
        If (checkInputData() = False) Then
            Return
        End If

        ' The flags are computed before the confirmation so that a "No" answer can clear them.
        checkModifyNetwork()

        '変更するかを問い合わせる
        If (CMessageBox.ShowYesNoWarning(My.Resources.NETWORKSETTING_CONFIRM_UPDATE) = DialogResult.No) Then
            m_ModifySysName = False
            m_ModifyNetwork = False
            Return
        End If

        Dim ret As Boolean = False

        Try
            grpSetting.Enabled = False
            btnApplySetting.Enabled = False
            btnClose.Enabled = False

            ' The name and location are written on every apply, even when they are unchanged. The
            ' network write runs only if that name write succeeded, so a community entered during
            ' the name write is reused by setNetwork.
            If (m_ModifyNetwork) Then
                '名前設定を行う
                ret = setSysName()
                If (ret) Then
                    ret = setNetwork()
                End If
            Else
                ret = setSysName()
            End If

            If (ret) Then
                If (m_ModifyNetwork) Then
                    ' After a network change the device is expected to restart, so apply stays
                    ' disabled and a restart warning is shown.
                    btnApplySetting.Enabled = False
                    CMessageBox.ShowConfirm(My.Resources.NETWORKSETTING_COMPLETE_WITHSUCCESS, My.Resources.NETWORKSETTING_WARNING_RESTART)
                Else
                    CMessageBox.ShowConfirm(My.Resources.NETWORKSETTING_COMPLETE_WITHSUCCESS)
                End If

                If (ShowRegistrationMessage) Then
                    CMessageBox.ShowConfirm(My.Resources.NETWORKSETTING_WARNING_REGIST)
                End If
            Else
                m_ModifySysName = False
                m_ModifyNetwork = False
                CMessageBox.ShowError(My.Resources.NETWORKSETTING_FAILS)
            End If
        Catch ex As Exception
            ' If the exception came after a successful write, ret is True; the flags are kept and
            ' no failure message appears.
            If (Not ret) Then
                m_ModifySysName = False
                m_ModifyNetwork = False
                CMessageBox.ShowError(My.Resources.NETWORKSETTING_FAILS)
            End If
        Finally
            ' After a successful network change, apply stays disabled. The settings group stays
            ' locked after any success and is unlocked again after a failure.
            If (ret AndAlso m_ModifyNetwork) Then
                btnApplySetting.Enabled = False
            Else
                btnApplySetting.Enabled = True
            End If
            grpSetting.Enabled = Not ret
            btnClose.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' 入力チェック
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function checkInputData() As Boolean


        ' In DHCP mode nothing is checked and the method returns True. In manual mode, all
        ' required-field checks run before any format checks, and focus moves to the first field
        ' that fails.
        If (rdoIpAddress_Manual.Checked) Then
            '手動設定の場合

            '固定した名前作成用のデータのみ必須入力とする。
            '必須入力チェック
            If txtIpAddress_Setting.Text Is Nothing OrElse _
               txtIpAddress_Setting.Text.Equals("") Then
                txtIpAddress_Setting.Focus()
                CMessageBox.ShowError(My.Resources.COMMON_INPUTERROR_REQUIRED)
                Return False
            End If

            If txtSubnetMask.Text Is Nothing OrElse _
               txtSubnetMask.Text.Equals("") Then
                txtSubnetMask.Focus()
                CMessageBox.ShowError(My.Resources.COMMON_INPUTERROR_REQUIRED)
                Return False
            End If

            If txtDefaultGateway.Text Is Nothing OrElse _
               txtDefaultGateway.Text.Equals("") Then
                txtDefaultGateway.Focus()
                CMessageBox.ShowError(My.Resources.COMMON_INPUTERROR_REQUIRED)
                Return False
            End If


            'IPアドレスチェック
            If (checkIp(txtIpAddress_Setting.Text) = False) Then
                txtIpAddress_Setting.Focus()
                CMessageBox.ShowError(My.Resources.COMMON_INPUTERROR_IPADDRESS)
                Return False
            End If

            If (checkIp(txtSubnetMask.Text) = False) Then
                txtSubnetMask.Focus()
                CMessageBox.ShowError(My.Resources.COMMON_INPUTERROR_IPADDRESS)
                Return False
            End If

            If (checkIp(txtDefaultGateway.Text) = False) Then
                txtDefaultGateway.Focus()
                CMessageBox.ShowError(My.Resources.COMMON_INPUTERROR_IPADDRESS)
                Return False
            End If


        End If

        Return True
    End Function

    Private Function checkIp(ByVal target As String) As Boolean

        Dim address As System.Net.IPAddress
        Try
            ' Parse also accepts shortened forms. For example, "192.168.1" parses, but splitting
            ' it gives 3 parts, so it is rejected below; any exception from Parse returns False.
            address = System.Net.IPAddress.Parse(target)
            Dim ipArray() As String = target.Split("."c)

            If (ipArray.Length <> 4) Then
                Return False
            End If

            For Each entry As String In ipArray
                ' Each of the four parts must be non-blank and no more than 3 characters long.
                If entry Is Nothing OrElse entry.Trim.Equals("") OrElse entry.Length > 3 Then
                    Return False
                End If
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' ネットワーク設定を行う
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function setNetwork() As Boolean

        'IPアドレス設定用ライブラリのインスタンスを生成
        Dim networkLib As New CSetIpSetting( _
                                                m_DeviceManagementInfo.GetValueAsString("IPv4"), _
                                                m_DeviceManagementInfo.GetValueAsString("sysObjectID"), _
                                                m_WriteCommunityName)

        'ポート番号設定
        Dim snmpBean As BeanDefine.Bean = m_DeviceManagementInfo.GetValueAsBean("SNMP")
        ' Ports outside 1 to 65534, or a missing SNMP bean, leave the library's own port in place;
        ' the same rule is used for the name write and the read.
        If snmpBean IsNot Nothing Then
            Dim value As Integer = snmpBean.GetValueAsInteger("SnmpUdpPort")
            If value > 0 AndAlso value < 65535 Then
                networkLib.Port = value
            End If
        End If

        'パラメータを設定

        If (rdoIpAddress_Auto.Checked) Then
            'DHCPが選択された
            networkLib.NewBootProtocolAuto = True
        Else
            'StaticIPが選択された
            networkLib.NewBootProtocolAuto = False
            networkLib.NewIP = txtIpAddress_Setting.Text
            networkLib.NewSubnet = txtSubnetMask.Text
            networkLib.NewGateway = txtDefaultGateway.Text
        End If

        'ライブラリの実行
        If networkLib.Execute() Then
            Return True
        Else
            'ライブラリの実行でエラーの場合は書き込みcommunity名を入力してもらう
            m_WriteCommunityName = inputCommunityName()
            If ("".Equals(m_WriteCommunityName)) Then
                Return False
            End If

            '書き込みcommunity名が取得できた場合はそれを設定して再実行
            networkLib.WriteCommunityName = m_WriteCommunityName
            ' The write is retried only once; a second failure returns False without asking again.
            If networkLib.Execute() Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Exposes the community most recently used or entered for writes.
    ''' </summary>
    Property WriteCommunityName As String
        Get
            Return m_WriteCommunityName
        End Get
        Set(ByVal Value As String)
            m_WriteCommunityName = Value
        End Set
    End Property

    ''' <summary>
    ''' 名前設定を行う
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Function setSysName() As Boolean
        Dim ret As Boolean = False
        '名前設定を行う
        If setSysName(m_WriteCommunityName) Then
            ret = True
        Else
            '書き込みcommunity名を入力してもらう
            m_WriteCommunityName = inputCommunityName()
            If "".Equals(m_WriteCommunityName) Then
                Return False
            End If

            '書き込みcommunity名が取得できた場合はそれを設定して再実行
            If setSysName(m_WriteCommunityName) Then
                ret = True
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Sends the current contents of the name and location text boxes, not the values read at load
    ''' time.
    ''' </summary>
    Private Function setSysName(ByVal communityName As String) As Boolean

        '名前設定用ライブラリのインスタンスを生成
        Dim snmpSet As New CSysNameSet( _
                                        m_DeviceManagementInfo.GetValueAsString("IPv4"), _
                                        communityName, _
                                        txtsysName.Text, _
                                        txtsysLocation.Text)

        Dim snmpBean As BeanDefine.Bean = m_DeviceManagementInfo.GetValueAsBean("SNMP")
        If snmpBean IsNot Nothing Then
            Dim value As Integer = snmpBean.GetValueAsInteger("SnmpUdpPort")
            If value > 0 AndAlso value < 65535 Then
                snmpSet.Port = value
            End If
        End If

        '名前設定用ライブラリの実行
        Return snmpSet.Execute()

    End Function

    ''' <summary>
    ''' 閉じるボタンのイベント処理
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' The result is always Cancel, even after a successful apply; callers use ModifySysName
        ' and ModifyNetwork to see what changed.
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' フォームロード時の処理
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub SettingDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)

        CCommonUI.InitLabel(New Control() {Me.lblSysname, Me.lblSyslocation, Me.lblIpSettingMethod, Me.lblIpAddress_After, Me.lblSubnetmask, Me.lblDefaultGateway}, New Control() {})

        'デバイスの現在の設定を読む
        getCurrentSysName()
        '表示欄への反映
        updateToGui()
        '使用可能な項目の設定
        updateEnable()

    End Sub

    Private Function getCurrentSysName() As Boolean
        'デフォルトrcommunity名で設定取得
        If (getCurrentSetting(DEFAULT_READ_COMMUNITY)) Then
            Return True
        End If
        'デフォルトwcommunity名で設定取得
        If (getCurrentSetting(DEFAULT_WRITE_COMMUNITY)) Then
            Return True
        End If

        'ユーザーからcommunity名入力で再実行
        Dim uname As String = inputCommunityName()
        ' A community the user enters here is used only for this read and is not stored as the
        ' write community.
        If (Not uname.Equals("")) Then
            'community名が入力された場合は設定を取得
            If (getCurrentSetting(uname)) Then
                Return True
            End If
        End If

        Return False

    End Function
    Private Function inputCommunityName() As String
        Dim ret As String = ""

        Dim winComunity As New FWriteCommunitySetting
        ' Returns an empty string unless the user confirms with OK; every caller treats an empty
        ' string as a cancel.
        If (winComunity.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            ret = winComunity.WriteCommunityName
        End If
        Return ret
    End Function

    Private Function getCurrentSetting(ByVal communityName As String) As Boolean
        '設定情報を取得する
        Dim snmpGet As New CSysNameGet( _
                                        m_DeviceManagementInfo.GetValueAsString("IPv4"), _
                                        communityName, _
                                        m_DeviceManagementInfo.GetValueAsString("sysObjectID"))
        ' The read uses the device's SNMP port, as the writes do.
        Dim snmpBean As BeanDefine.Bean = m_DeviceManagementInfo.GetValueAsBean("SNMP")
        If snmpBean IsNot Nothing AndAlso snmpBean.GetValueAsInteger("SnmpUdpPort") > 0 AndAlso snmpBean.GetValueAsInteger("SnmpUdpPort") < 65535 Then
            snmpGet.Port = snmpBean.GetValueAsInteger("SnmpUdpPort")
        End If

        ' The m_Get* fields are replaced only when Execute succeeds. An exception is caught
        ' without a Return, so the function yields the default False.
        Try
            If (snmpGet.Execute()) Then
                '取得された結果を設定
                m_GetSysName = snmpGet.GetSysName
                m_GetSysLocation = snmpGet.GetSysLocation
                m_GetGateway = snmpGet.GetGateway
                m_GetSubnet = snmpGet.GetSubnet
                m_GetBootProtocolAuto = snmpGet.GetBootProtocolAuto
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            '開放
            snmpGet = Nothing
        End Try
    End Function

    Private Sub updateToGui()

        'ユーザー設定ではない設定出の設定
        'CategoryMap DeviceManagementInfoにて属性の設定にタイトルとSNMPによる取得にすることで対応

        txtModelName.Text = m_DeviceManagementInfo.GetValueAsString("ModelName")
        txtIpAddress.Text = m_DeviceManagementInfo.GetValueAsString("IPv4")
        ' The editable address starts as the device's current address, which is what
        ' checkModifyNetwork compares it against.
        txtIpAddress_Setting.Text = m_DeviceManagementInfo.GetValueAsString("IPv4")
        txtMacAddress.Text = m_DeviceManagementInfo.GetValueAsString("MacAddress")

        'ユーザー設定の設定
        txtsysName.Text = m_DeviceManagementInfo.GetValueAsString("sysName")
        txtsysLocation.Text = m_GetSysLocation
        ' This replaces the bean's sysName set two lines above with the value read over SNMP, or
        ' with an empty string if the read failed.
        txtsysName.Text = m_GetSysName
        txtDefaultGateway.Text = m_GetGateway
        txtSubnetMask.Text = m_GetSubnet
        If (m_GetBootProtocolAuto = True) Then
            rdoIpAddress_Auto.Checked = True
        Else
            rdoIpAddress_Manual.Checked = True
        End If

    End Sub

    Private Sub updateEnable()

        ' In DHCP mode the address, mask and gateway boxes are locked but keep their text.
        If (rdoIpAddress_Auto.Checked = True) Then
            '自動の場合は使用不可
            txtIpAddress_Setting.Enabled = False
            txtSubnetMask.Enabled = False
            txtDefaultGateway.Enabled = False
        Else
            txtIpAddress_Setting.Enabled = True
            txtSubnetMask.Enabled = True
            txtDefaultGateway.Enabled = True

        End If
    End Sub

    Private Sub rdoIpAddress_Auto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoIpAddress_Auto.CheckedChanged
        ' Checking one radio button unchecks the other, so both handlers fire for a single change;
        ' updateEnable gives the same result either way.
        updateEnable()
    End Sub

    Private Sub rdoIpAddress_Manual_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdoIpAddress_Manual.CheckedChanged
        updateEnable()

    End Sub

End Class
