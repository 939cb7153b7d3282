Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.Export

''' <summary>
''' エクスポートウィザード 2 ページ目: 書き出すファイル (保存ダイアログで選んだもの) を示し、
''' ファイルを暗号化するパスワードを確認つきで入力させる。
''' </summary>
Public Class ExportDeviceWizardPanel2
    Implements IWizardPanel

    ''' <summary>
    ''' RegisteredDeviceList and SelectedDeviceKeyList are not used by this page. They are only held
    ''' so the wizard can read them back.
    ''' </summary>
    Private m_RegisteredDeviceList As List(Of Bean)
    Private m_SelectedDeviceKeyList As Specialized.StringCollection

    Private Sub ExportDeviceWizardPanel2_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
        Utility.UIUtility.CCommonUI.InitLabel(New Control() {lblFilename}, New Control() {lblPassword, lblPasswordConfirm})
    End Sub

    ''' <summary>パスワードは必須で、確認と一致すること</summary>
    Public Shadows Function Validate() As Boolean Implements IWizardPanel.Validate
        ' Emptiness is checked before the match, so an empty password with an empty confirmation
        ' reports "required" rather than a mismatch.
        If txtPassword.Text.Length = 0 Then
            Return showInputError(My.Resources.COMMON_INPUTERROR_REQUIRED, txtPassword)
        End If
        ' String.Equals is ordinal and case-sensitive: "Abc" and "abc" fail here, and focus goes
        ' to the confirmation box.
        If Not txtPassword.Text.Equals(txtPasswordConfirm.Text) Then
            Return showInputError(My.Resources.COMMON_INPUTERROR_PASSWORD_NOTSAME, txtPasswordConfirm)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Always returns False, so Validate can return its result directly after showing the message.
    ''' </summary>
    Private Function showInputError(ByVal message As String, ByVal target As Control) As Boolean
        MessageBox.Show(Me, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        target.Focus()
        Return False
    End Function

    Public Property Filename() As String Implements IWizardPanel.Filename
        Get
            ' The file name lives only in the text box, so the getter returns whatever the box
            ' shows.
            Return txtFilename.Text
        End Get
        Set(ByVal value As String)
            txtFilename.Text = value
        End Set
    End Property

    Public Property Password() As String Implements IWizardPanel.Password
        Get
            Return txtPassword.Text
        End Get
        Set(ByVal value As String)
            txtPassword.Text = value
            ' Both boxes are filled, so a password set when returning to this page passes the
            ' match check without being typed again.
            txtPasswordConfirm.Text = value
        End Set
    End Property

    Public Property RegisteredDeviceList() As List(Of Bean) Implements IWizardPanel.RegisteredDeviceList
        Get
            Return m_RegisteredDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            m_RegisteredDeviceList = value
        End Set
    End Property

    Public Property SelectedDeviceKeyList() As Specialized.StringCollection Implements IWizardPanel.SelectedDeviceKeyList
        Get
            Return m_SelectedDeviceKeyList
        End Get
        Set(ByVal value As Specialized.StringCollection)
            m_SelectedDeviceKeyList = value
        End Set
    End Property

End Class

End Namespace
