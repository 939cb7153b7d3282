' Shows a two-page dialog in which the user chooses the old devices to import. Load builds lists
' of panels, titles and help keywords, all indexed by m_CurrentPage. showPanel swaps the current
' panel into WizardPanel, and before doing so it saves ImportedDeviceList from the panel it
' replaces. Next and Back move the page and relabel the Next button. Next on the last page reads
' the result from the shown panel, sets DialogResult to OK and closes. Callers set
' OldAppDeviceList and RegistedDeviceList before ShowDialog and read ImportedDeviceList
' afterwards.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility

Namespace UI.DeviceRegist.ImportFromPlugin
Public Class ImportDeviceWizard
    Implements IWizard

#Region " Fields "

    ''' <summary>
    '''アプリケーション共通情報
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AppContext As Bean

    ''' <summary>
    ''' 読込む機器リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ImportTargetDeviceList As List(Of Bean)

    ''' <summary>
    '''登録されている機器リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private m_RegistedDeviceList As List(Of Bean)

    ''' <summary>
    '''読み込まれた機器リスト
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ImportedDeviceList As List(Of Bean)

    ''' <summary>ヘルプキーワードのリスト</summary>
    Private m_HelpKeywordList As Specialized.StringCollection

    ''' <summary>パネルのリスト</summary>
    Private m_PanelList As List(Of UserControl)

    ''' <summary>タイトルのリスト</summary>
    Private m_TitleList As Specialized.StringCollection

    ''' <summary>現在のページ番号（０～）</summary>
    Private m_CurrentPage As Integer

#End Region

#Region " Properties "

    Public Property AppContext() As Bean Implements IWizard.AppContext
        Get
            Return m_AppContext
        End Get
        Set(ByVal value As Bean)
            m_AppContext = value
        End Set
    End Property

    Public Property ImportedDeviceList() As List(Of Bean) Implements IWizard.ImportedDeviceList
        Get
            Return Me.m_ImportedDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            Me.m_ImportedDeviceList = value
        End Set
    End Property

    Public Property RegistedDeviceList() As List(Of Bean)
        Get
            Return Me.m_RegistedDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            Me.m_RegistedDeviceList = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' This runs for every close, including the Close() in btnNext_Click, so a disabled Cancel
    ''' button also blocks finishing.
    ''' </summary>
    Private Sub ImportDeviceWizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'キャンセルボタンが使用可能でないときは閉じるのを止める
        If Not Me.btnCancel.Enabled Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Only the panel now inside WizardPanel is a child of the form, so this loop disposes all of
    ''' them. The Nothing check covers a form that is disposed before Load has run.
    ''' </summary>
    Private Sub ImportDeviceWizard_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        'パネルを破棄する（表示中でないパネルはフォームと共に破棄されないため）
        If m_PanelList Is Nothing Then Return
        For Each p As UserControl In m_PanelList
            p.Dispose()
        Next
    End Sub

    Private Sub ImportDeviceWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '初期化処理
        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)

        'パネルリスト作成
        m_PanelList = New List(Of UserControl)
        ' The order here sets the page order. m_TitleList and m_HelpKeywordList need one entry per
        ' panel at the same index, because showPanel indexes all three with m_CurrentPage.
        m_PanelList.Add(New ImportDeviceWizardPanel1)
        m_PanelList.Add(New ImportDeviceWizardPanel2)

        ' タイトルリスト作成
        m_TitleList = New Specialized.StringCollection
        m_TitleList.Add(My.Resources.IMPORTDEVICEWIZARD_TITLE1)
        m_TitleList.Add(My.Resources.IMPORTDEVICEWIZARD_TITLE2)

        ' ヘルプキーワードリスト作成
        m_HelpKeywordList = New Specialized.StringCollection
        m_HelpKeywordList.Add("/data/DM_OldImport.html#wiz1")
        m_HelpKeywordList.Add("/data/DM_OldImport.html#wiz2")

        ' 現在のページ番号初期化
        m_CurrentPage = 0

        ' 先頭ページを表示する
        showPanel()

    End Sub

    ''' <summary>
    ''' 現在のパネルページを表示する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub showPanel()

        ' 現在のページ表示
        Me.lblPage.Text = String.Format("{0} / {1}", m_CurrentPage + 1, m_PanelList.Count)

        ' 現在のパネルタイトル表示
        Me.lblTitle.Text = m_TitleList.Item(m_CurrentPage)

        ' 現在のパネル準備
        Dim panel As UserControl = m_PanelList.Item(m_CurrentPage)
        ' This is False on the first call from Load, so m_ImportedDeviceList keeps its earlier
        ' value. On later calls, the outgoing panel's list is saved before the panel is removed.
        ' Every panel must implement IWizardPanel, or the DirectCast throws.
        If Me.WizardPanel.Controls.Count > 0 Then
            '前のパネルに入力されていたデータを取得して保持する
            m_ImportedDeviceList = DirectCast(Me.WizardPanel.Controls(0), IWizardPanel).ImportedDeviceList
            Me.WizardPanel.Controls.Clear()
        End If

        'ヘルプキーワード設定
        Me.HelpProvider1.SetHelpKeyword(Me, m_HelpKeywordList.Item(m_CurrentPage))

        ' パネルをデスクトップに貼り付けて表示
        Me.WizardPanel.Controls.Add(panel)

        ' パネルのボタン制御
        If m_CurrentPage = 0 Then
            ' Page 0 has no previous page.
            Me.btnBack.Enabled = False
        Else
            Me.btnBack.Enabled = True
        End If

        '現在のパネルへ機器情報リストをセット
        CType(panel, IWizardPanel).Reflesh()

    End Sub

    Public Property OldAppDeviceList() As List(Of Bean) Implements IWizard.OldAppDeviceList
        Get
            Return Me.m_ImportTargetDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            Me.m_ImportTargetDeviceList = value
        End Set
    End Property

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        ' ページ繰越可能
        If m_CurrentPage + 1 < m_PanelList.Count Then

            ' With two panels, this moves from page 0 to page 1. updateButtonLabel switches the
            ' button to the load text, and showPanel then shows "2 / 2".
            m_CurrentPage = m_CurrentPage + 1
            updateButtonLabel()
            showPanel()

        Else
            'ユーザーの入力結果を取得する
            m_ImportedDeviceList = DirectCast(Me.WizardPanel.Controls(0), IWizardPanel).ImportedDeviceList
            ' m_ImportedDeviceList was just read from the last panel, so it is what CImportWizard
            ' receives, and an OK result lets the import go on.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click

        ' ページを戻せる場合
        If m_CurrentPage > 0 Then

            ' Going back from the last page restores the Next label, and the guard keeps
            ' m_CurrentPage from going below 0.
            m_CurrentPage = m_CurrentPage - 1
            updateButtonLabel()
            showPanel()
        End If

    End Sub

    ''' <summary>
    ''' ボタンのラベルを更新する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub updateButtonLabel()
        '次へorインポートボタン制御
        If m_CurrentPage = m_PanelList.Count - 1 Then
            ' Only the last page shows the load text. updateButtonLabel runs only from the Next
            ' and Back handlers, so page 0 first shows whatever text btnNext already had.
            btnNext.Text = My.Resources.IMPORTDEVICEWIZARD_LOADBUTTON
            Me.ToolTip1.SetToolTip(btnNext, My.Resources.IMPORTDEVICEWIZARD_TITLE2)
        Else
            btnNext.Text = My.Resources.COMMON_WIZARD_NEXT
            Me.ToolTip1.SetToolTip(btnNext, My.Resources.UI_DeviceRegist_Export_ExportDeviceWizard_Panel2_btnNext_ToolTip)
        End If
    End Sub

End Class


End Namespace
