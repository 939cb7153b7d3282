Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.ImportFromPlugin
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.DeviceRegist.Import

''' <summary>
''' インポートウィザード 1 ページ目: エクスポートしたファイル (*.psa) をそのパスワードで読み込み、取り込む機器を選ぶ。
''' 登録済みの機器と同じもの (CUtility.IsDuplicate) は始めは選ばない。選んだ機器があるときだけ進める。
''' </summary>
Public Class ImportDeviceWizardPanel1
    Implements IWizardPanel

    ''' <summary>一覧の行 (lstDevice の項目と同じ順)</summary>
    Private m_RowList As New List(Of CRowStatus)

    Private Sub ImportDeviceWizardPanel1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        CCommonUI.InitFormCommonUi(Me, ToolTip1)
        CCommonUI.InitLabel(New Control() {lblDeviceList}, New Control() {lblFilename, lblPassword})
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Using dlg As New OpenFileDialog
            dlg.Filter = My.Resources.EXPORT_MESSAGE_FILTER
            ' Browsing starts in the user's documents folder.
            dlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                txtFilename.Text = dlg.FileName
            End If
        End Using
    End Sub

    ''' <summary>ファイルをパスワードで読む。読めなければ (パスワード違いも) 一覧は空のまま。</summary>
    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRead.Click
        ' A file name and a password are both required before any read is tried.
        If txtFilename.Text.Length = 0 Then
            showError(My.Resources.COMMON_INPUTERROR_REQUIRED, txtFilename)
            Return
        End If
        If txtPassword.Text.Length = 0 Then
            showError(My.Resources.COMMON_INPUTERROR_REQUIRED, txtPassword)
            Return
        End If
        ' The shown list is emptied first, so a failed read leaves nothing from an earlier file to
        ' select.
        ImportedDeviceList = New List(Of Bean)
        ' The manager is built from the application's context and plugin manifests, and reads into
        ' its own DeviceList.
        Dim manager As New AppUtility.CDeviceListManager(MainModule.MyApp.AppContext, MainModule.MyApp.ManifestList)
        If Not manager.LoadWithCrypto(txtFilename.Text, txtPassword.Text) Then
            ' Any read failure, including a wrong password, puts focus back on the password box.
            showError(My.Resources.MESSAGE_WARNING_READFILEFAILS, txtPassword)
            Return
        End If
        ' The setter lists the read devices, pre-checks them against the registered list, and
        ' updates Next.
        ImportedDeviceList = manager.DeviceList
    End Sub

    Private Sub showError(ByVal message As String, ByVal target As Control)
        MessageBox.Show(Me, message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        target.Focus()
    End Sub

    Private Sub lstDevice_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstDevice.ItemCheck
        ' An index past the row list has no row to update, so it is ignored.
        If e.Index < m_RowList.Count Then
            ' ItemCheck fires before the check state changes, so the new state comes from
            ' e.NewValue rather than from lstDevice.
            m_RowList(e.Index).IsSelected = (e.NewValue = CheckState.Checked)
            updateButtonEnable()
        End If
    End Sub

    Private Sub updateButtonEnable()
        ' Next is enabled only while some row is selected. The panel must be hosted in an
        ' ImportDeviceWizard for this cast to hold.
        CType(Me.ParentForm, ImportDeviceWizard).btnNext.Enabled = m_RowList.Exists(Function(row) row.IsSelected)
    End Sub

    ''' <summary>取得: 選んだ機器の写し。設定: 選ぶ機器の一覧として表示する。</summary>
    Public Property ImportedDeviceList() As List(Of Bean) Implements IWizardPanel.ImportedDeviceList
        Get
            ' The devices handed to the next page come from the selected rows, not from
            ' lstDevice's check marks.
            Return CUtility.GetSelectedDeviceList(m_RowList)
        End Get
        Set(ByVal value As List(Of Bean))
            ' The wizard's registered list is passed so ShowDeviceList can leave duplicates of
            ' registered devices unchecked.
            CUtility.ShowDeviceList(lstDevice, m_RowList, value, CType(Me.ParentForm, ImportDeviceWizard).RegistedDeviceList)
            updateButtonEnable()
        End Set
    End Property

    Public Sub Reflesh() Implements IWizardPanel.Reflesh
        ' Next is shared by every page, so its state is worked out again each time this page is
        ' shown.
        updateButtonEnable()
    End Sub

End Class

End Namespace
