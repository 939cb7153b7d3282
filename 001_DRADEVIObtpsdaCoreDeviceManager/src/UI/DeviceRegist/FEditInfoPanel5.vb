' Edits a device's SNMP settings (read community name, SNMPv3 discovery user name, context name
' and UDP port) as one panel of the device registration dialog through IDeviceRegistPanel. The
' values live in a nested Bean stored under the key "SNMP" of the record. SetTargetData and Load
' copy them into the text boxes, and UpdateTargetData validates the boxes and writes them into the
' SNMP Bean of the target it is given. GetErrorControl reports the box that most recently failed
' validation.
Imports DRADEVIO.bt.psda.Core.PluginAppInterface
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility

Namespace UI.DeviceRegist
Public Class FEditInfoPanel5
    Implements pluginInterface.IDeviceRegistPanel

    Public Sub New()
        InitializeComponent()
    End Sub
    Private Sub FEditInfoPanel5_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' 初期化
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
        Utility.UIUtility.CCommonUI.InitLabel(New Windows.Forms.Control() {Me.lblCommunity, Me.lblContext, Me.lblUser, Me.lblPort}, _
                                              New Windows.Forms.Control() {Me.lblPort})

        'データ更新
        updateToGui()
    End Sub
    Private m_EditInfo As DataContainer.BeanDefine.Bean
    Private m_ErrorControl As Control = Nothing
    ''' <summary>
    ''' Reads from the nested SNMP Bean of m_EditInfo. It does nothing until SetTargetData has
    ''' supplied a record, which is why both Load and SetTargetData call it.
    ''' </summary>
    Private Sub updateToGui()
        If (m_EditInfo Is Nothing) Then
            Return
        End If
        Dim snmpSetting As DataContainer.BeanDefine.Bean = m_EditInfo.GetValueAsBean("SNMP")

        Me.txtCommunity.Text = snmpSetting.GetValueAsString("SnmpReadCommunityName")
        Me.txtDiscoveryUsername.Text = snmpSetting.GetValueAsString("SnmpV3DiscoveryUserName")
        Me.txtContextName.Text = snmpSetting.GetValueAsString("SnmpV3ContextName")
        Me.txtPort.Text = snmpSetting.GetValueAsString("SnmpUdpPort")
    End Sub
    Public Sub SetTargetData(ByVal target As DataContainer.BeanDefine.Bean) Implements pluginInterface.IDeviceRegistPanel.SetTargetData
        m_EditInfo = target
        updateToGui()
    End Sub
    Private m_ErrorMessage As String
    ''' <summary>
    ''' The three name boxes may be empty, but any text they hold must pass IsAscii. The port is
    ''' required and must be an integer from 1 to 65535. Checks run in screen order and stop at the
    ''' first failure, which focuses the box, records it for GetErrorControl, shows a warning and
    ''' returns False before any SetValue call. The isClosing argument is not consulted.
    ''' </summary>
    Public Function UpdateTargetData(ByVal target As DataContainer.BeanDefine.Bean,
                                     ByVal isClosing As Boolean) As Boolean Implements pluginInterface.IDeviceRegistPanel.UpdateTargetData
        m_ErrorMessage = ""

        ' テキスト入力の確認を行いながら目標値の設定を行う
        Dim tempValue As String

        If (Me.txtCommunity.Text IsNot Nothing) Then
            If (Not Utility.UIUtility.CCheckUtil.IsAscii(Me.txtCommunity.Text)) Then
                Me.txtCommunity.Focus()
                MessageBox.Show(My.Resources.COMMON_INPUTERROR_NOTASCII, Application.ProductName,
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                m_ErrorControl = Me.txtCommunity
                Return False
            End If
        End If


        If (Me.txtDiscoveryUsername.Text IsNot Nothing) Then
            If (Not Utility.UIUtility.CCheckUtil.IsAscii(Me.txtDiscoveryUsername.Text)) Then
                Me.txtDiscoveryUsername.Focus()
                MessageBox.Show(My.Resources.COMMON_INPUTERROR_NOTASCII, Application.ProductName, _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                m_ErrorControl = Me.txtDiscoveryUsername
                Return False
            End If
        End If


        If (Me.txtContextName.Text IsNot Nothing) Then
            If (Not Utility.UIUtility.CCheckUtil.IsAscii(Me.txtContextName.Text)) Then
                Me.txtContextName.Focus()
                MessageBox.Show(My.Resources.COMMON_INPUTERROR_NOTASCII, _
                             Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                m_ErrorControl = Me.txtContextName
                Return False
            End If
        End If


        Dim iTemp As Integer
        tempValue = Me.txtPort.Text
        ' Example: an empty port gives the required-field message, "abc" fails TryParse, "0" or
        ' "70000" fail the range test, and "161" passes.
        If ((tempValue Is Nothing) OrElse (tempValue.Equals(""))) Then
            ' 入力必須項目を満たしません
            Me.txtPort.Focus()
            m_ErrorControl = Me.txtPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR_REQUIRED, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If Not Integer.TryParse(tempValue, iTemp) Then
            ' 数値ではありません
            Me.txtPort.Focus()
            m_ErrorControl = Me.txtPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If ((iTemp < 1) OrElse (iTemp > 65535)) Then
            Me.txtPort.Focus()
            m_ErrorControl = Me.txtPort
            MessageBox.Show(My.Resources.COMMON_INPUTERROR, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Dim snmpSetting As DataContainer.BeanDefine.Bean
        ' The SNMP Bean is looked up on target, not on m_EditInfo, so the caller decides which
        ' record receives the edits.
        snmpSetting = target.GetValueAsBean("SNMP")

        ' 値の設定
        snmpSetting.SetValue("SnmpReadCommunityName", Me.txtCommunity.Text)
        snmpSetting.SetValue("SnmpV3DiscoveryUserName", Me.txtDiscoveryUsername.Text)
        snmpSetting.SetValue("SnmpV3ContextName", Me.txtContextName.Text)
        ' The port is stored as the box's text rather than as the parsed iTemp value.
        snmpSetting.SetValue("SnmpUdpPort", Me.txtPort.Text)
        Return True
    End Function

    ''' <summary>
    ''' m_ErrorMessage is only ever assigned an empty string, so this returns Nothing before the
    ''' first validation and an empty string afterwards.
    ''' </summary>
    Public Function GetErrorMessage() As String Implements pluginInterface.IDeviceRegistPanel.GetErrorMessage
        Return m_ErrorMessage
    End Function

    Public Function GetErrorControl() As Control Implements pluginInterface.IDeviceRegistPanel.GetErrorControl
        ' Unlike the TCP port panel, there is no fallback here, so this returns Nothing if no
        ' check has failed yet. After a later successful call, it still returns the last failing
        ' box.
        Return m_ErrorControl
    End Function
End Class
End Namespace
