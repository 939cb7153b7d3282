#Region " Imports定義 "

Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

#End Region

Namespace UI.DeviceRegist.AccessControl
''' <summary>
''' Dialog for one access-control entry. Enter and Esc close it with DialogResult OK or Cancel
''' through AcceptButton and CancelButton; the caller reads the edited entry from TargetData.
''' </summary>
Public Class AccessControlFileEdit
    Inherits System.Windows.Forms.Form

#Region " プロパティー定義 "

    ''' <summary>
    ''' 対象データ
    ''' </summary>
    Public Property TargetData() As DataContainer.BeanDefine.Bean

        Get
            Return m_TargetData
        End Get
        Set(ByVal Value As DataContainer.BeanDefine.Bean)
            m_TargetData = Value
        End Set
    End Property

#End Region

#Region " クラスメンバ変数定義 "
    ''' <summary>
    ''' Entry being edited; Load reads it without a null check, so the caller must set TargetData
    ''' before showing the form.
    ''' </summary>
    Private m_TargetData As DataContainer.BeanDefine.Bean
#End Region

#Region " フォームロード"

    Private Sub AccessControlFileEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'タイトル表示
        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)
        CCommonUI.InitLabel(New Control() {Me.lblHostAddress, Me.lblGroupName_Acs, Me.lblRegistName_Acs, Me.lblAdminPassword_Acs, Me.lblAdminPasswordConfirm_Acs}, New Control() {})

        '対象データを表示する
        For Each group As AppOption.RegistGroup.CRegistGroup In MainModule.MyApp.RegistGroupList
            ' The group list is filled before the stored group name is assigned, so that name can
            ' be matched to a list item.
            Me.cmbGroupName.Items.Add(group.GroupName)
        Next
        Me.txtHostAddress.Text = m_TargetData.GetValueAsString("HostAddress")
        Me.txtRegisterName.Text = m_TargetData.GetValueAsString("RegistrationName")
        Me.cmbGroupName.SelectedItem = m_TargetData.GetValueAsString("GroupName")
        ' Model name and sysName are only displayed; the OK handler never writes them back.
        Me.txtModelName_No.Text = m_TargetData.GetValueAsString("ModelName")
        Me.txtSysName_No.Text = m_TargetData.GetValueAsString("sysName")
        Me.txtAdminPassword.Text = m_TargetData.GetValueAsString("AdministratorPassword")
        ' Prefilling the confirm box with the stored password lets an unchanged password pass the
        ' match check on OK.
        Me.txtAdminPassword_Confirm.Text = Me.txtAdminPassword.Text
    End Sub

    ''' <summary>入力を確かめて対象データに書く。エラーなら閉じない。</summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Holds the field of the first failed check: the host address is checked before the
        ' password pair, so only one message appears per click.
        Dim errorControl As Control = Nothing
        ' A host address of only spaces, such as "   ", trims to length 0 and counts as empty.
        If Me.txtHostAddress.Text.Trim().Length = 0 Then
            errorControl = Me.txtHostAddress
            MessageBox.Show(Me, My.Resources.COMMON_INPUTERROR_REQUIRED, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf Me.txtAdminPassword.Text <> Me.txtAdminPassword_Confirm.Text Then
            errorControl = Me.txtAdminPassword_Confirm
            MessageBox.Show(Me, My.Resources.COMMON_INPUTERROR_PASSWORD_NOTSAME, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        If errorControl IsNot Nothing Then
            ' Setting None keeps the dialog open after the click, so the user can correct the
            ' focused field.
            Me.DialogResult = Windows.Forms.DialogResult.None
            errorControl.Focus()
            Return
        End If
        ' Only the host address is stored trimmed; the other fields are written exactly as
        ' entered.
        m_TargetData.SetValue("HostAddress", Me.txtHostAddress.Text.Trim())
        m_TargetData.SetValue("RegistrationName", Me.txtRegisterName.Text)
        m_TargetData.SetValue("GroupName", Me.cmbGroupName.SelectedItem)
        m_TargetData.SetValue("AdministratorPassword", Me.txtAdminPassword.Text)
    End Sub

#End Region

End Class
End Namespace
