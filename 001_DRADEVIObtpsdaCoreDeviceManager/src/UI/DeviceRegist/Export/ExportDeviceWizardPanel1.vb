Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.DeviceRegist.Export

''' <summary>
''' エクスポートウィザード 1 ページ目: 書き出すデバイスを選ぶ。
''' 一覧はローカルファイル管理でないデバイス (メニューがエクスポートを許す条件と同じ)。
''' </summary>
Public Class ExportDeviceWizardPanel1
    Implements IWizardPanel

    ''' <summary>
    ''' Holds the last list given, including devices that are managed by local file and so are not
    ''' shown; the getter returns it as is.
    ''' </summary>
    Private m_RegisteredDeviceList As List(Of Bean)
    ''' <summary>一覧の行ごとのデバイスの Key</summary>
    Private m_KeyList As New List(Of String)
    ''' <summary>
    ''' Filename and Password are not shown on this page. They are only held here so the wizard can
    ''' read them back unchanged.
    ''' </summary>
    Private m_Filename As String
    Private m_Password As String

    Private Sub ExportDeviceWizardPanel1_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
    End Sub

    Public Shadows Function Validate() As Boolean Implements IWizardPanel.Validate
        ' Moving on needs at least one checked row.
        If lstDevice.CheckedIndices.Count = 0 Then
            MessageBox.Show(Me, My.Resources.COMMON_INPUTERROR_REQUIRED, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            lstDevice.Focus()
            Return False
        End If
        Return True
    End Function

    Public Property RegisteredDeviceList() As List(Of Bean) Implements IWizardPanel.RegisteredDeviceList
        Get
            Return m_RegisteredDeviceList
        End Get
        Set(ByVal value As List(Of Bean))
            m_RegisteredDeviceList = value
            ' The rows and m_KeyList are cleared and filled together, so row i of lstDevice always
            ' has its key at m_KeyList(i).
            lstDevice.Items.Clear()
            m_KeyList.Clear()
            For Each device As Bean In value
                ' Skipped devices leave no row. With devices A (local file), B and C, row 0 is B
                ' and row 1 is C, so a row index is not an index into RegisteredDeviceList.
                If Not device.GetValueAsBoolean("IsLocalFileManagement") Then
                    lstDevice.Items.Add(String.Format("{0} ({1})", device.GetValueAsString("RegistrationName"), device.GetValueAsString("HostAddress")))
                    m_KeyList.Add(device.GetValueAsString("Key"))
                End If
            Next
        End Set
    End Property

    ''' <summary>チェックした行のデバイスの Key</summary>
    Public Property SelectedDeviceKeyList() As Specialized.StringCollection Implements IWizardPanel.SelectedDeviceKeyList
        Get
            Dim keys As New Specialized.StringCollection
            For Each index As Integer In lstDevice.CheckedIndices
                ' CheckedIndices runs in ascending row order, so the keys come back in row order.
                keys.Add(m_KeyList(index))
            Next
            Return keys
        End Get
        Set(ByVal value As Specialized.StringCollection)
            ' This needs RegisteredDeviceList to be set first, because that setter rebuilds the
            ' rows and m_KeyList and drops every check. Nothing unchecks every row, and keys that
            ' have no row are ignored.
            For index As Integer = 0 To m_KeyList.Count - 1
                lstDevice.SetItemChecked(index, value IsNot Nothing AndAlso value.Contains(m_KeyList(index)))
            Next
        End Set
    End Property

    Public Property Filename() As String Implements IWizardPanel.Filename
        Get
            Return m_Filename
        End Get
        Set(ByVal value As String)
            m_Filename = value
        End Set
    End Property

    Public Property Password() As String Implements IWizardPanel.Password
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

End Class

End Namespace
