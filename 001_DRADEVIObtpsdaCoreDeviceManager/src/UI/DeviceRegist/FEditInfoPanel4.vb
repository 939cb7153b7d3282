' Edits the TCP socket port and SSL port of a device registration record held in a Bean, as one
' panel of the device registration dialog through IDeviceRegistPanel. SetTargetData stores the
' Bean and copies its values into the text boxes, and Load repeats that copy, so the panel shows
' data whichever of the two comes first. UpdateTargetData validates both boxes in order and writes
' them back only if both pass, and GetErrorControl tells the caller which box failed. When the
' record is flagged for local file management, the panel is disabled and nothing is validated or
' written.
Imports DRADEVIO.bt.psda.Core.PluginAppInterface
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility

Namespace UI.DeviceRegist
Public Class FEditInfoPanel4
    Implements pluginInterface.IDeviceRegistPanel

    Private Sub FEditInfoPanel4_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 初期化
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
        Utility.UIUtility.CCommonUI.InitLabel(New Windows.Forms.Control() {Me.lblTcpSocketPort, Me.lblTcpSocketPortSSL}, _
                                              New Windows.Forms.Control() {Me.lblTcpSocketPort, Me.lblTcpSocketPortSSL})

        'データ更新
        updateToGui()
    End Sub

    ''' <summary>
    ''' Copies the Bean into the controls. With no Bean yet, as when Load runs before SetTargetData,
    ''' it does nothing and the boxes keep their designer values. The local-file flag is cached here
    ''' and later decides whether UpdateTargetData validates at all.
    ''' </summary>
    Private Sub updateToGui()
        If (m_EditInfo Is Nothing) Then
            Return
        End If
        m_IsLocalFile = m_EditInfo.GetValueAsBoolean("IsLocalFileManagement")

        If (m_IsLocalFile) Then
            ' The port boxes are not refreshed in this branch, so they keep whatever text they
            ' held before.
            Me.Enabled = False
        Else
            Me.Enabled = True
            Me.txtTcpSocketPort.Text = m_EditInfo.GetValueAsString("TcpSocketPort")
            Me.txtTcpSocketSslPort.Text = m_EditInfo.GetValueAsString("TcpSocketSslPort")
        End If
    End Sub

    Private m_EditInfo As DataContainer.BeanDefine.Bean
    ''' <summary>
    ''' Stays False until a Bean has been loaded, so validation still runs if UpdateTargetData is
    ''' called before SetTargetData.
    ''' </summary>
    Private m_IsLocalFile As Boolean
    Public Sub SetTargetData(ByVal target As DataContainer.BeanDefine.Bean) Implements pluginInterface.IDeviceRegistPanel.SetTargetData
        m_EditInfo = target
        updateToGui()
    End Sub

    Private m_ErrorControl As Control
    Private m_ErrorMessage As String
    ''' <summary>
    ''' Each box is checked in turn for empty text, then for a non-integer, then for the 1 to 65535
    ''' range, stopping at the first failure. A failure focuses that box, records it for
    ''' GetErrorControl, shows a warning and returns False without touching target. For example, "0"
    ''' and "65536" parse but fail the range test, while "443" passes. The isClosing argument is not
    ''' consulted.
    ''' </summary>
    Public Function UpdateTargetData(ByVal target As DataContainer.BeanDefine.Bean,
                                     ByVal isClosing As Boolean) As Boolean Implements pluginInterface.IDeviceRegistPanel.UpdateTargetData
        m_ErrorMessage = ""
        ' With the panel disabled, the call succeeds without writing, so target keeps its existing
        ' port values.
        If (m_IsLocalFile) Then
            Return True
        End If

        ' テキスト入力の確認を行いながら目標値の設定を行う
        Dim iTemp As Integer
        Dim tempValue As String
        tempValue = Me.txtTcpSocketPort.Text

        ' The empty check comes before TryParse, so an empty box gets the required-field message
        ' rather than the generic input error.
        If ((tempValue Is Nothing) OrElse (tempValue.Equals(""))) Then

            ' 入力必須項目を満たしません
            Me.txtTcpSocketPort.Focus()
            m_ErrorControl = Me.txtTcpSocketPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_REQUIRED, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Not Integer.TryParse(tempValue, iTemp) Then
            ' 数値ではありません
            Me.txtTcpSocketPort.Focus()
            m_ErrorControl = Me.txtTcpSocketPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, Application.ProductName,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If ((iTemp < 1) OrElse (iTemp > 65535)) Then
            Me.txtTcpSocketPort.Focus()
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, Application.ProductName,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            m_ErrorControl = Me.txtTcpSocketPort
            Return False
        End If

        tempValue = Me.txtTcpSocketSslPort.Text
        If ((tempValue Is Nothing) OrElse (tempValue.Equals(""))) Then
            ' 入力必須項目を満たしません
            Me.txtTcpSocketSslPort.Focus()
            m_ErrorControl = Me.txtTcpSocketSslPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_REQUIRED, Application.ProductName,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Not Integer.TryParse(tempValue, iTemp) Then
            ' 数値ではありません
            Me.txtTcpSocketSslPort.Focus()
            m_ErrorControl = Me.txtTcpSocketSslPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, Application.ProductName, MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            Return False
        End If

        If ((iTemp < 1) OrElse (iTemp > 65535)) Then
            Me.txtTcpSocketSslPort.Focus()
            m_ErrorControl = Me.txtTcpSocketSslPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, Application.ProductName, MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
            Return False
        End If

        ' 値の設定
        target.SetValue("TcpSocketPort", Me.txtTcpSocketPort.Text)
        target.SetValue("TcpSocketSslPort", Me.txtTcpSocketSslPort.Text)

        Return True
    End Function

    ''' <summary>
    ''' m_ErrorMessage is only ever assigned an empty string, so this returns Nothing before the
    ''' first UpdateTargetData call and an empty string after it.
    ''' </summary>
    Public Function GetErrorMessage() As String Implements pluginInterface.IDeviceRegistPanel.GetErrorMessage
        Return m_ErrorMessage
    End Function

    Public Function GetErrorControl() As Control Implements pluginInterface.IDeviceRegistPanel.GetErrorControl
        ' When no failure has been recorded, this falls back to the first port box. m_ErrorControl
        ' is not reset when validation starts, so after a failed call and then a successful one,
        ' it still names the earlier box.
        If m_ErrorControl Is Nothing Then Return Me.txtTcpSocketPort
        Return m_ErrorControl
    End Function
End Class
End Namespace
