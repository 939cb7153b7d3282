Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.DeviceRegist.ImportFromPlugin

''' <summary>
''' 旧バージョン取り込みウィザード 1 ページ目: プラグインが渡した旧バージョンの機器から取り込むものを選ぶ。
''' 登録済みの機器と同じもの (CUtility.IsDuplicate) は始めは選ばない。選んだ機器があるときだけ進める。
''' </summary>
Public Class ImportDeviceWizardPanel1
    Implements IWizardPanel

    ''' <summary>一覧の行 (lstDevice の項目と同じ順)</summary>
    Private m_RowList As New List(Of CRowStatus)

    Private Sub ImportDeviceWizardPanel1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        CCommonUI.InitFormCommonUi(Me, ToolTip1)
        ' Only the list label is passed; this page has no input fields to align.
        CCommonUI.InitLabel(New Control() {lblDeviceList}, Nothing)
    End Sub

    Private Sub lstDevice_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstDevice.ItemCheck
        If e.Index < m_RowList.Count Then
            ' ItemCheck fires before the state changes, so e.NewValue gives the state being set.
            m_RowList(e.Index).IsSelected = (e.NewValue = CheckState.Checked)
            updateButtonEnable()
        End If
    End Sub

    Private Sub updateButtonEnable()
        ' Next is enabled only while some row is selected; the parent form must be this
        ' namespace's ImportDeviceWizard.
        CType(Me.ParentForm, ImportDeviceWizard).btnNext.Enabled = m_RowList.Exists(Function(row) row.IsSelected)
    End Sub

    ''' <summary>取得: 選んだ機器の写し。設定: 選ぶ機器の一覧として表示する。</summary>
    Public Property ImportedDeviceList() As List(Of Bean) Implements IWizardPanel.ImportedDeviceList
        Get
            Return CUtility.GetSelectedDeviceList(m_RowList)
        End Get
        Set(ByVal value As List(Of Bean))
            ' Duplicates of devices in the wizard's registered list start unchecked.
            CUtility.ShowDeviceList(lstDevice, m_RowList, value, CType(Me.ParentForm, ImportDeviceWizard).RegistedDeviceList)
            updateButtonEnable()
        End Set
    End Property

    ''' <summary>初めて表示するときにウィザードの旧バージョンの機器を並べる (戻ったときは選択を残す)</summary>
    Public Sub Reflesh() Implements IWizardPanel.Reflesh
        ' An empty list is taken as the first showing. Coming back keeps the user's checks; if the
        ' plugin gave no devices, the empty list is simply read again.
        If lstDevice.Items.Count = 0 Then
            ImportedDeviceList = CType(Me.ParentForm, IWizard).OldAppDeviceList
        End If
        updateButtonEnable()
    End Sub

End Class

End Namespace
