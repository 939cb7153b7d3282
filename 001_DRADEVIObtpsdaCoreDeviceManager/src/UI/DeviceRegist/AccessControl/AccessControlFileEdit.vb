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
    Private m_TargetData As DataContainer.BeanDefine.Bean
#End Region

#Region " フォームロード"

    Private Sub AccessControlFileEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'タイトル表示
        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)
        CCommonUI.InitLabel(New Control() {Me.lblHostAddress, Me.lblGroupName_Acs, Me.lblRegistName_Acs, Me.lblAdminPassword_Acs, Me.lblAdminPasswordConfirm_Acs}, New Control() {})
    End Sub

#End Region

End Class
End Namespace
