' Two-page wizard that collects an export file name, a password and the devices to export, showing
' one panel at a time inside WizardPanel. initPanel builds the panel, title and help lists, which
' are indexed in parallel by page and must stay the same length, so it must run before showPanel.
' showPanel moves by a page delta. It reads the values back from the outgoing panel and pushes
' them into the incoming one, so they survive page changes. Stepping past the last page closes the
' dialog with OK, and the caller then reads the properties.
Option Strict On

Namespace UI.DeviceRegist.Export
Public Class ExportDeviceWizard

    ''' <summary>
    ''' Zero-based index into m_PanelList, m_TitleList and m_HelpLinkList.
    ''' </summary>
    Private m_CurrentPage As Integer
    Private m_PanelList As List(Of UserControl)
    Private m_TitleList As Specialized.StringCollection
    Private m_RegisteredDeviceList As New List(Of DataContainer.BeanDefine.Bean)
    Private m_SelectedDeviceList As New Specialized.StringCollection
    Private m_Filename As String
    Private m_Password As String
    Private m_HelpLinkList As Specialized.StringCollection

    Public Property RegisteredDeviceList() As List(Of DataContainer.BeanDefine.Bean)
        Get
            Return m_RegisteredDeviceList
        End Get
        Set(ByVal value As List(Of DataContainer.BeanDefine.Bean))
            m_RegisteredDeviceList = value
        End Set
    End Property

    Public Property Filename() As String
        Get
            Return m_Filename
        End Get
        Set(ByVal value As String)
            m_Filename = value
        End Set
    End Property

    Public Property SelectedDeviceList() As Specialized.StringCollection
        Get
            Return m_SelectedDeviceList
        End Get
        Set(ByVal value As Specialized.StringCollection)
            m_SelectedDeviceList = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

    Private Sub initPanel()
        m_PanelList = New List(Of UserControl)
        m_PanelList.Add(New ExportDeviceWizardPanel1)
        m_PanelList.Add(New ExportDeviceWizardPanel2)

        m_TitleList = New Specialized.StringCollection
        m_TitleList.Add(My.Resources.EXPORTDEVICEWIZARD_TITLE1)
        m_TitleList.Add(My.Resources.EXPORTDEVICEWIZARD_TITLE2)

        m_HelpLinkList = New Specialized.StringCollection
        m_HelpLinkList.Add("/data/DM_Export.html#Ex1")
        m_HelpLinkList.Add("/data/DM_Export.html#Ex2")

        m_CurrentPage = 0

    End Sub

    Private Sub showPanel(ByVal pageChange As Integer)

        If WizardPanel.Controls.Count > 0 Then

            ' Validation runs only when moving forward, so Back and the first display never block
            ' on invalid input.
            If pageChange > 0 AndAlso Not DirectCast(WizardPanel.Controls(0), IWizardPanel).Validate Then
                Return
            End If
            ' Values are pulled from the panel being removed so that its edits carry over to the
            ' next page and to the caller.
            m_Filename = DirectCast(WizardPanel.Controls(0), IWizardPanel).Filename
            m_SelectedDeviceList = DirectCast(WizardPanel.Controls(0), IWizardPanel).SelectedDeviceKeyList
            m_Password = DirectCast(WizardPanel.Controls(0), IWizardPanel).Password
            WizardPanel.Controls.Clear()

        End If

        ' Example: on index 1 with two panels, Next gives 2, which equals Count, so the dialog
        ' closes with OK without showing another panel.
        m_CurrentPage += pageChange
        If m_CurrentPage = m_PanelList.Count Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
            Return
        ElseIf m_CurrentPage = m_PanelList.Count - 1 Then
            btnBack.Enabled = True
            btnNext.Text = My.Resources.COMMON_WIZARD_COMPLETE
            Me.ToolTip1.SetToolTip(Me.btnNext, My.Resources.EXPORTDEVICEWIZARD_TITLE2)
        Else
            btnBack.Enabled = False
            btnNext.Text = My.Resources.COMMON_WIZARD_NEXT
            Me.ToolTip1.SetToolTip(Me.btnNext, My.Resources.UI_DeviceRegist_Export_ExportDeviceWizard_Panel2_btnNext_ToolTip)
        End If
        ' Shows a one-based position, for example "1 / 2" on index 0.
        lblPage.Text = String.Format("{0} / {1}", m_CurrentPage + 1, m_PanelList.Count)
        lblTitle.Text = m_TitleList.Item(m_CurrentPage)

        Dim panel = m_PanelList.Item(m_CurrentPage)
        ' The same panel instances are reused, so every value is pushed in again each time a page
        ' is shown.
        DirectCast(panel, IWizardPanel).RegisteredDeviceList = m_RegisteredDeviceList
        DirectCast(panel, IWizardPanel).SelectedDeviceKeyList = m_SelectedDeviceList
        DirectCast(panel, IWizardPanel).Filename = m_Filename
        DirectCast(panel, IWizardPanel).Password = m_Password

        Me.HelpProvider1.SetHelpKeyword(Me, m_HelpLinkList(m_CurrentPage))
        WizardPanel.Controls.Add(panel)

    End Sub

    Private Sub ExportDeviceWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
        initPanel()
        ' A delta of 0 shows the first page. WizardPanel is empty at this point, so nothing is
        ' read back or validated.
        showPanel(0)

    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        showPanel(1)
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' This guard keeps the index from going below zero.
        If m_CurrentPage > 0 Then
            showPanel(-1)
        End If
    End Sub

    ''' <summary>
    ''' Sets both buttons directly. The next page change resets btnBack but leaves btnNext's enabled
    ''' state as set here.
    ''' </summary>
    Public Sub UpdateWizardButtonEnable(ByVal nextButton As Boolean, ByVal backButton As Boolean)
        btnNext.Enabled = nextButton
        btnBack.Enabled = backButton
    End Sub

End Class
End Namespace
