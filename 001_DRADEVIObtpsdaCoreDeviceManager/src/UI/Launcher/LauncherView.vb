Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace UI.Launcher

''' <summary>
''' 起動画面: 登録デバイスの一覧と、プラグインの処理 (point="launcher" のアクション) のボタン。
''' ボタンを押すと選択したデバイスのキーを付けて OnLaunchEventHandler を上げる (MDIMainForm.OnLaunch が実行する)。
''' </summary>
Public Class LauncherView
    Inherits System.Windows.Forms.Form

    Public Const POINT_LAUNCHER As String = "launcher"

    ''' <summary>処理の起動</summary>
    Public Event OnLaunchEventHandler(ByVal sender As Object, ByVal e As UIEvent.CLaunchEvent)

    Friend ActionToolStrip As New ToolStrip
    Friend WithEvents DeviceListView As New ListView

    Public Sub New()
        Me.Name = "LauncherView"
        ActionToolStrip.Name = "ActionToolStrip"
        ActionToolStrip.GripStyle = ToolStripGripStyle.Hidden
        DeviceListView.Name = "DeviceListView"
        DeviceListView.Dock = DockStyle.Fill
        DeviceListView.View = View.Details
        DeviceListView.FullRowSelect = True
        DeviceListView.HideSelection = False
        For Each col As String In New String() {"colRegistrationName", "colHostAddress", "colModelName", "colGroupName"}
            DeviceListView.Columns.Add(New ColumnHeader With {.Name = col, .Width = 160})
        Next
        Me.Controls.Add(DeviceListView)
        Me.Controls.Add(ActionToolStrip)
        CUIUtility.ApplyResources(Me)
        initActions()
        RefleshDeviceList()
    End Sub

    ''' <summary>point="launcher" の拡張のアクションごとにボタンを作る</summary>
    Private Sub initActions()
        Dim idx As Integer = 0
        For Each manifest As CPluginManifest In MainModule.MyApp.ManifestList
            For Each ext As CExtension In manifest.ExtensionList
                If Not POINT_LAUNCHER.Equals(ext.point) Then
                    Continue For
                End If
                For Each action As CAction In ext.ActionList
                    Dim item As ToolStripMenuItem = CUIUtility.CreateMenuItem(action, action.PluginFolder & action.icon, idx)
                    AddHandler item.Click, AddressOf actionItem_Click
                    ActionToolStrip.Items.Add(item)
                    idx += 1
                Next
            Next
        Next
    End Sub

    ''' <summary>登録デバイスを表示し直す (表示しない設定 Visible=False のデバイスは除く)</summary>
    Public Sub RefleshDeviceList()
        DeviceListView.BeginUpdate()
        DeviceListView.Items.Clear()
        For Each device As Bean In MainModule.MyApp.DeviceList
            If device.GetValue("Visible") IsNot Nothing AndAlso Not device.GetValueAsBoolean("Visible") Then
                Continue For
            End If
            Dim item As New ListViewItem(New String() {device.GetValueAsString("RegistrationName"), device.GetValueAsString("HostAddress"), _
                                                        device.GetValueAsString("ModelName"), device.GetValueAsString("GroupName")})
            item.Tag = device.GetValueAsString("Key")
            DeviceListView.Items.Add(item)
        Next
        DeviceListView.EndUpdate()
        updateMainLauncherButtonEnable()
    End Sub

    ''' <summary>オンライン確認を止める (デバイス一覧を変える画面を開く前)</summary>
    Public Sub AbortOnlineCheck()
    End Sub

    ''' <summary>選択したデバイスが対象になるアクションのボタンだけ有効にする</summary>
    Public Sub updateMainLauncherButtonEnable()
        Dim selected As List(Of Bean) = getSelectedDevices()
        For Each item As ToolStripItem In ActionToolStrip.Items
            item.Enabled = CType(item.Tag, CAction).IsTarget(selected)
        Next
    End Sub

    Private Function getSelectedDevices() As List(Of Bean)
        Dim ret As New List(Of Bean)
        For Each item As ListViewItem In DeviceListView.SelectedItems
            Dim device As Bean = MainModule.MyApp.DeviceList.Find(Function(d) CStr(item.Tag) = d.GetValueAsString("Key"))
            If device IsNot Nothing Then
                ret.Add(device)
            End If
        Next
        Return ret
    End Function

    Private Sub actionItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim keys As New Specialized.StringCollection
        For Each device As Bean In getSelectedDevices()
            keys.Add(device.GetValueAsString("Key"))
        Next
        RaiseEvent OnLaunchEventHandler(Me, New UIEvent.CLaunchEvent(CType(CType(sender, ToolStripItem).Tag, CAction), keys))
    End Sub

    Private Sub DeviceListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DeviceListView.SelectedIndexChanged
        updateMainLauncherButtonEnable()
    End Sub


End Class

End Namespace
