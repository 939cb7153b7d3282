' A device-registration panel that shows and edits the OpenAPI port, SSL port and saved login
' settings kept in the nested "OpenAPI" bean of the selected device's master data. SetTargetData
' stores the master bean and fills the controls through updateToGui, which the Load handler also
' calls. UpdateTargetData validates the text boxes and writes them back into that same nested
' bean. When the master data is flagged for local file management, the whole panel is disabled and
' UpdateTargetData returns True without checking or writing anything. A failed check records its
' control so GetErrorControl can hand it back.
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist
Public Class FEditInfoPanel3
    Implements IDeviceRegistPanel

#Region "member variable"
    ''' <summary>
    ''' Stays Nothing until SetTargetData is called, and updateToGui does nothing while it is
    ''' Nothing.
    ''' </summary>
    Dim m_EditInfo As Bean ' 選択された装置のマスタ情報
    ''' <summary>
    ''' Set only in updateToGui, so UpdateTargetData sees the flag from the last data shown, not
    ''' from its own target argument.
    ''' </summary>
    Dim m_IsLocalFile As Boolean
    ''' <summary>
    ''' Not cleared when a later validation succeeds; GetErrorControl falls back to the port box
    ''' while it is Nothing.
    ''' </summary>
    Dim m_ErrorControl As Control
    ''' <summary>
    ''' UpdateTargetData writes the edited values into this bean, not into its target argument.
    ''' </summary>
    Dim m_OpenApi As Bean ' OpenAP設定
    Dim m_ErrorMessage As String
#End Region

#Region "event definition"

    ''' <summary>
    ''' Load may run before SetTargetData, and the Nothing guard in updateToGui covers that order.
    ''' </summary>
    Private Sub FEditInfoPanel3_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CCommonUI.InitFormCommonUi(Me, ToolTip1)
        CCommonUI.InitLabel(New Label() {lblOpenApiPort, lblOpenApiPortSsl, _
                               lblUsername, lblPassword, lblPasswordConfirm}, _
                  New Label() {lblOpenApiPort, lblOpenApiPortSsl})

        '情報を更新する。
        updateToGui()

    End Sub

#End Region

#Region "User defined function"
    ''' <summary>
    ''' Guiの更新を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateToGui()

        If m_EditInfo Is Nothing Then
            Return
        End If

        Dim isAccessLimiteEnable As Boolean = False
        ' Read before the local-file branch but used only when the panel stays enabled.
        isAccessLimiteEnable = m_EditInfo.GetValueAsBoolean("IsAccessLimitEnable")

        '機器側でOpenAPIの設定を行う
        m_OpenApi = m_EditInfo.GetValueAsBean("OpenAPI")

        m_IsLocalFile = m_EditInfo.GetValueAsBoolean("IsLocalFileManagement") '機器管理アプリからマスタファイルの読み込みを行う

        ' Disabling the panel itself disables every child control, so nothing here can be edited.
        If m_IsLocalFile Then '機器管理アプリからマスタファイルの読み込みを行う場合はコントロールを無効にする
            Me.Enabled = False
        Else
            Me.Enabled = True
            txtOpenApiPort.Text = m_OpenApi.GetValueAsString("OpenApiPort")
            txtOpenApiSslPort.Text = m_OpenApi.GetValueAsString("OpenApiSslPort")
            'open apiの装置のパスワード保持が有効である
            chkIsOpenApiPasswordSaved.Checked = m_OpenApi.GetValueAsBoolean("IsOpenApiPasswordSaved")
            txtOpenApiLoginName.Text = m_OpenApi.GetValueAsString("OpenApiLoginName")
            txtOpenApiPassword.Text = m_OpenApi.GetValueAsString("OpenApiPassword")
            ' The confirmation box gets the same stored password, so an untouched password passes
            ' the match check in UpdateTargetData.
            txtOpenApiPassword_Confirm.Text = m_OpenApi.GetValueAsString("OpenApiPassword")

            ' 装置のパスワード保持油と設定により、選択できる状態にする
            pnlAdminPassword.Enabled = chkIsOpenApiPasswordSaved.Checked

            ' 機器のアクセス制限の設定とか状態により、選択できる状態にする
            pnlAdminPasswordSetting.Enabled = Not isAccessLimiteEnable

        End If
    End Sub

#End Region

#Region "private member variable/inherit from IDeviceRegistPanel"
    Public Sub SetTargetData(ByVal target As DataContainer.BeanDefine.Bean) Implements IDeviceRegistPanel.SetTargetData
        m_EditInfo = target
        updateToGui()
    End Sub

    Public Function UpdateTargetData(ByVal target As DataContainer.BeanDefine.Bean, ByVal isClosing As Boolean) As Boolean Implements IDeviceRegistPanel.UpdateTargetData
        ' Local-file mode accepts the page as is, leaving the OpenAPI bean unchanged.
        If m_IsLocalFile Then
            Return True
        End If

        m_ErrorMessage = ""
        Dim strText As String
        Dim num As Integer

        'OpenAPIポート
        strText = txtOpenApiPort.Text
        ' Each port goes through three checks in order: not empty, an integer, then a valid port.
        ' The first failure focuses the box, records it, shows a message and returns False, so no
        ' later field is checked.
        If strText Is Nothing OrElse strText.Equals("") Then
            txtOpenApiPort.Focus()
            m_ErrorControl = txtOpenApiPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_REQUIRED, _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Return False
        End If
        If Integer.TryParse(strText, num) = False Then
            txtOpenApiPort.Focus()
            m_ErrorControl = txtOpenApiPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Return False
        End If
        ' For example, "0" and "70000" parse as integers but are rejected here, while "8080"
        ' passes.
        If num < 1 OrElse num > 65535 Then
            txtOpenApiPort.Focus()
            m_ErrorControl = txtOpenApiPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Return False
        End If

        'OpenAPI SSL ポート
        strText = txtOpenApiSslPort.Text
        ' The same three checks apply to the SSL port. Whether it equals the plain port is not
        ' checked.
        If strText Is Nothing OrElse strText.Equals("") Then
            txtOpenApiSslPort.Focus()
            m_ErrorControl = txtOpenApiSslPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_REQUIRED, _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Return False
        End If
        If Integer.TryParse(strText, num) = False Then
            txtOpenApiSslPort.Focus()
            m_ErrorControl = txtOpenApiSslPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Return False
        End If
        If num < 1 OrElse num > 65535 Then
            txtOpenApiSslPort.Focus()
            m_ErrorControl = txtOpenApiSslPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, _
                        Application.ProductName, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
            Return False
        End If

        'パスワードチェック
        If chkIsOpenApiPasswordSaved.Checked Then
            ' Only runs when passwords are to be saved. The comparison is exact and
            ' case-sensitive, and the login name is not validated.
            If Not txtOpenApiPassword.Text.Equals(txtOpenApiPassword_Confirm.Text) Then
                MessageBox.Show(My.Resources.COMMON_INPUTERROR_PASSWORD_NOTSAME, _
                                Application.ProductName, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                txtOpenApiPassword.Focus()
                m_ErrorControl = txtOpenApiPassword
                Return False
            End If
        End If

        ' パスワード関連の設定の読み込み
        m_OpenApi.SetValue("OpenApiPort", txtOpenApiPort.Text)
        m_OpenApi.SetValue("OpenApiSslPort", txtOpenApiSslPort.Text)
        m_OpenApi.SetValue("IsOpenApiPasswordSaved", chkIsOpenApiPasswordSaved.Checked)
        If chkIsOpenApiPasswordSaved.Checked Then
            m_OpenApi.SetValue("OpenApiLoginName", txtOpenApiLoginName.Text)
            m_OpenApi.SetValue("OpenApiPassword", txtOpenApiPassword.Text)
        Else
            ' With saving turned off, any stored login name and password are cleared rather than
            ' kept.
            m_OpenApi.SetValue("OpenApiLoginName", "")
            m_OpenApi.SetValue("OpenApiPassword", "")
        End If

        Return True

    End Function

    Public Function GetErrorMessage() As String Implements IDeviceRegistPanel.GetErrorMessage
        Return m_ErrorMessage

    End Function

    Public Function GetErrorControl() As System.Windows.Forms.Control Implements IDeviceRegistPanel.GetErrorControl
        ' Defaults to the first field when no check has failed yet.
        If m_ErrorControl Is Nothing Then
            Return txtOpenApiPort
        Else
            Return m_ErrorControl
        End If

    End Function
#End Region

#Region "internal event"

    Private Sub chkIsOpenApiPasswordSaved_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIsOpenApiPasswordSaved.CheckedChanged
        ' Keeps the password panel's enabled state tied to the checkbox, matching what updateToGui
        ' sets on load.
        pnlAdminPassword.Enabled = chkIsOpenApiPasswordSaved.Checked
    End Sub

#End Region

End Class
End Namespace
