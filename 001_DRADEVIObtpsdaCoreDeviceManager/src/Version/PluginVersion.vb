' Dialog that lists each loaded plugin manifest with its name, version and path, and lets the user
' open a version-detail action for the selected plugin. On load, the action table is filled first.
' The grid is then filled, and each row is tagged with the action registered for its plugin id.
' Finally the Detail button state is set, and it is checked again after each key or mouse release
' in the grid. Clicking Detail collects the keys of devices the action accepts and runs the action
' the plugin's factory returns.
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin
Imports DRADEVIO.bt.psda.Core.DataContainer

Namespace Version
Public NotInheritable Class PluginVersion
    ''' <summary>
    ''' Maps a plugin id to that plugin's version-info action.
    ''' </summary>
    Private m_VersionActionList As New Hashtable

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub PluginVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Call UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)
        Call UIUtility.CCommonUI.InitLabel(New Control() {Me.lblVersionListHeader}, Nothing)

        ' Must run before updateVersion, which reads this table to tag rows.
        initVersionActionList()
        '空バージョン情報リストを生成
        Call updateVersion()
        updateEnableButton()

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()

    End Sub

    Private Sub updateVersion()
        Me.VersionDataGrid.Columns.Add("Name", My.Resources.COMMON_PLUGIN_NAME)
        Me.VersionDataGrid.Columns.Add("Version", My.Resources.COMMON_PLUGIN_VERSION)
        Me.VersionDataGrid.Columns.Add("Path", My.Resources.COMMON_PLUGIN_PATH)
        Me.VersionDataGrid.Columns(0).Width = 200
        Me.VersionDataGrid.Columns(1).Width = 200
        Me.VersionDataGrid.Columns(2).Width = 400

        Dim manifestList As List(Of loader.proxyclass.CPluginManifest)
        Dim objs(2) As Object
        Dim rowIndex As Integer
        manifestList = MyApp.ManifestList
        For Each man As loader.proxyclass.CPluginManifest In manifestList
            objs(0) = man.name
            objs(1) = man.version
            objs(2) = man.FullPath
            rowIndex = Me.VersionDataGrid.Rows.Add(objs)
            ' Plugins with no registered action keep a Nothing tag, which keeps the Detail button
            ' disabled for their row.
            If (m_VersionActionList.ContainsKey(man.id)) Then
                Me.VersionDataGrid.Rows(rowIndex).Tag = m_VersionActionList(man.id)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Enabled only when a row is selected and that row carries an action.
    ''' </summary>
    Private Sub updateEnableButton()
        Dim enable As Boolean = True
        If (VersionDataGrid.SelectedRows.Count = 0) Then
            enable = False
        ElseIf VersionDataGrid.SelectedRows(0).Tag Is Nothing Then
            enable = False
        End If

        Me.btnDetail.Enabled = enable

    End Sub

    Private Sub initVersionActionList()
        For Each ac As loader.proxyclass.CAction In MyApp.VersionInfoActionManifest
            ' Assigning through the indexer means a later action with the same plugin id replaces
            ' an earlier one.
            m_VersionActionList(ac.pluginid) = ac
        Next
    End Sub

    Private Sub VersionDataGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles VersionDataGrid.KeyUp
        updateEnableButton()

    End Sub

    Private Sub VersionDataGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VersionDataGrid.MouseUp
        updateEnableButton()

    End Sub

    Private Sub btnDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetail.Click
        If VersionDataGrid.SelectedRows.Count = 0 Then
            Return
        End If
        Dim act As loader.proxyclass.CAction
        act = VersionDataGrid.SelectedRows(0).Tag

        Dim factory As CPluginFactory
        Dim deviceList As List(Of BeanDefine.Bean)
        factory = MyApp.GetPluginFactory(act.pluginid)
        deviceList = MyApp.DeviceList
        Dim selectedKeys As New Specialized.StringCollection()


        Dim action As IAction
        Dim tmpDeviceList As List(Of BeanDefine.Bean)
        ' Each device is tested alone in a one-element list, so only devices the action accepts on
        ' their own are selected.
        For Each device As BeanDefine.Bean In deviceList
            tmpDeviceList = New List(Of BeanDefine.Bean)
            tmpDeviceList.Add(device)
            If (act.IsTarget(tmpDeviceList)) Then
                selectedKeys.Add(device.GetValueAsString("Key"))
            End If
        Next
        ' The factory receives the full device list together with the keys chosen above.
        action = factory.GetOptionSettingAction(act.extensionid, act.id, MyApp.DeviceList, selectedKeys)

        If action Is Nothing Then
            MessageBox.Show("Not found the target manifest or target class!")
            Return
        End If
        If action.Execute(Me) = False Then
            Return
        End If

    End Sub

End Class
End Namespace
