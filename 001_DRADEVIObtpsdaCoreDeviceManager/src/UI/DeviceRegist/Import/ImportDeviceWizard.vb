' Runs a two-page device import wizard. On load it builds two panels with matching titles and help
' keywords, and it shows one panel at a time inside WizardPanel. Next and Back change
' m_CurrentPage, then call updateButtonLabel and showPanel. Each page switch copies the device
' list out of the outgoing panel into m_ImportedDeviceList, so edits survive moving between pages.
' On the last page, Next reads the list from the shown panel, sets DialogResult to OK and closes
' the form.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.DeviceRegist.ImportExportUtil
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility.UIUtility
Imports System.Collections.Specialized

Namespace UI.DeviceRegist.Import
Partial Public Class ImportDeviceWizard
    Implements IWizard
#Region "プロパティ"
    ''' <summary>
    ''' AppContextプロパティ
    ''' </summary>
    Property AppContext() As Bean Implements IWizard.AppContext
        Get
            Return m_AppContext
        End Get
        Set(ByVal Value As Bean)
            m_AppContext = Value
        End Set
    End Property

    Dim m_AppContext As Bean

    ''' <summary>
    ''' Import先呼び出し元から渡されたリスト
    ''' </summary>
    Private m_ImportTargetDeviceList As List(Of Bean)

    ''' <summary>
    ''' Import完了後のリスト
    ''' </summary>
    Private m_RegistedDeviceList As List(Of Bean)

    ''' <summary>
    ''' Import対象のリスト
    ''' </summary>
    Private m_ImportedDeviceList As List(Of Bean)

    ''' <summary>
    ''' ヘルプキーワードリスト
    ''' </summary>
    Private m_HelpKeywordList As StringCollection

    ''' <summary>
    ''' パネルのリスト
    ''' </summary>
    Private m_PanelList As List(Of UserControl)

    ''' <summary>
    ''' タイトルのリスト
    ''' </summary>
    Private m_TitleList As StringCollection

    ''' <summary>
    ''' 現在のページ番号
    ''' </summary>
    Private m_CurrentPage As Integer

#End Region

    ''' <summary>
    ''' Importした機器一覧取得用プロパティ
    ''' </summary>
    Property ImportedDeviceList() As List(Of Bean) Implements IWizard.ImportedDeviceList
        Get
            Return m_ImportedDeviceList
        End Get
        Set(ByVal Value As List(Of Bean))
            m_ImportedDeviceList = Value
        End Set
    End Property

    ''' <summary>
    ''' 機器一覧出力先のプロパティ
    ''' </summary>
    Public Property RegistedDeviceList() As List(Of Bean)
        Get

            Return m_RegistedDeviceList
        End Get
        Set(ByVal Value As List(Of Bean))
            m_RegistedDeviceList = Value
        End Set
    End Property

    ''' <summary>
    ''' [Close]ボタン押下可否制御
    ''' </summary>
    Private Sub ImportDeviceWizard_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is blocked whenever Cancel is disabled, so the window's close box follows the
        ' same rule as the Cancel button.
        If Me.btnCancel.Enabled = False Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' 表示されていないパネルの破棄
    ''' </summary>
    Private Sub ImportDeviceWizard_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' If the form is disposed before Load has run, the panel list was never created.
        If m_PanelList Is Nothing Then
            Return
        End If
        For Each panel As UserControl In m_PanelList
            ' The panel on display is a child of WizardPanel and may already have been disposed
            ' along with the form, so only undisposed panels are disposed here.
            If Not panel.IsDisposed Then
                panel.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    '''フォームロード処理
    ''' </summary>
    Private Sub ImportDeviceWizard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' 共通UIユーティリティメソッドでUIの初期化処理（フォントの設定、用語集にしたがった名称への変換をおこなう）
        CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)

        ' These three lists run in parallel: index n of the panels, titles and help keywords all
        ' belong to page n, so they must keep the same length.
        m_PanelList = New List(Of UserControl)
        m_PanelList.Add(New ImportDeviceWizardPanel1)
        m_PanelList.Add(New ImportDeviceWizardPanel2)

        m_TitleList = New StringCollection
        m_TitleList.Add(My.Resources.IMPORTDEVICEWIZARD_TITLE1)
        m_TitleList.Add(My.Resources.IMPORTDEVICEWIZARD_TITLE2)

        m_HelpKeywordList = New StringCollection
        m_HelpKeywordList.Add("/data/DM_Import.html#in4")
        m_HelpKeywordList.Add("/data/DM_Import.html#in5")

        m_CurrentPage = 0

        showPanel()
    End Sub

    ''' <summary>
    ''' パネル表示処理
    ''' </summary>
    Private Sub showPanel()
        ' The page label is 1-based, so page index 0 of two panels reads "1 / 2".
        lblPage.Text = String.Format("{0} / {1}", m_CurrentPage + 1, m_PanelList.Count)
        lblTitle.Text = m_TitleList(m_CurrentPage)
        Dim panel As UserControl = m_PanelList(m_CurrentPage)
        ' On the first show WizardPanel is empty, so m_ImportedDeviceList keeps whatever the
        ' caller assigned through ImportedDeviceList.
        If WizardPanel.Controls.Count > 0 Then
            '前に表示していたパネルから機器のリストを引き継ぐ
            '引き継がないと、[<戻る]で戻ったパネルで操作を行った結果が失われる
            m_ImportedDeviceList = CType(WizardPanel.Controls(0), IWizardPanel).ImportedDeviceList
            ' Only one panel is ever hosted, which is why Controls(0) is always the outgoing
            ' panel.
            WizardPanel.Controls.Clear()
        End If
        HelpProvider1.SetHelpKeyword(Me, m_HelpKeywordList(m_CurrentPage))
        WizardPanel.Controls.Add(panel)
        ' Back is disabled on the first page, which keeps m_CurrentPage from going below zero.
        If m_CurrentPage = 0 Then
            btnBack.Enabled = False
        Else
            btnBack.Enabled = True
        End If
        ' Reflesh runs after the panel is hosted, so the panel refreshes itself while it is on
        ' display.
        CType(panel, IWizardPanel).Reflesh()
    End Sub

    Public Property OldAppDeviceList() As List(Of Bean)
        Get
            Return Me.m_ImportTargetDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            Me.m_ImportTargetDeviceList = value
        End Set
    End Property

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' With two panels, Next on page 0 moves to page 1, while on page 1 the test 2 < 2 fails
        ' and the wizard finishes.
        If (m_CurrentPage + 1) < m_PanelList.Count Then
            m_CurrentPage += 1
            ' updateButtonLabel must run after the index changes, because it reads the new page
            ' number.
            updateButtonLabel()
            showPanel()
        Else
            '2ページ目の処理朱理
            m_ImportedDeviceList = CType(WizardPanel.Controls(0), IWizardPanel).ImportedDeviceList
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If m_CurrentPage > 0 Then
            m_CurrentPage -= 1
            updateButtonLabel()
            showPanel()
        End If
    End Sub

    Private Sub updateButtonLabel()
        ' On the last page the Next button becomes the load button, and on every other page it
        ' shows the ordinary Next text.
        If m_CurrentPage = (m_PanelList.Count - 1) Then
            btnNext.Text = My.Resources.IMPORTDEVICEWIZARD_LOADBUTTON
            ToolTip1.SetToolTip(btnNext, My.Resources.IMPORTDEVICEWIZARD_TITLE2)
        Else
            btnNext.Text = My.Resources.COMMON_WIZARD_NEXT
            ToolTip1.SetToolTip(btnNext, My.Resources.UI_DeviceRegist_Export_ExportDeviceWizard_Panel2_btnNext_ToolTip)
        End If
    End Sub
End Class
End Namespace
