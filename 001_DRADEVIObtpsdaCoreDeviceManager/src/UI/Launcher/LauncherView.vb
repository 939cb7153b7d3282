Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass
Imports DRADEVIO.bt.psda.Core.Library.SnmpLib
Imports DRADEVIO.bt.psa.v3.Library.Sdk2Snmp

Namespace UI.Launcher

''' <summary>
''' 起動画面: 登録デバイスの一覧と、プラグインの処理 (point="launcher" のアクション) のボタン。
''' ボタンを押すと選択したデバイスのキーを付けて OnLaunchEventHandler を上げる (MDIMainForm.OnLaunch が実行する)。
''' オプションの「デバイス一覧を更新する」(レジストリ onlinecheck の docheck, interval 秒) が有効なら、
''' その間隔で各デバイスに SNMP で問い合わせて状態 (オンライン/オフライン) を表示する。
''' </summary>
Public Class LauncherView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Compared with each plugin extension's point in initActions; only actions of extensions whose
    ''' point equals this string become buttons.
    ''' </summary>
    Public Const POINT_LAUNCHER As String = "launcher"

    ''' <summary>処理の起動</summary>
    Public Event OnLaunchEventHandler(ByVal sender As Object, ByVal e As UIEvent.CLaunchEvent)

    Friend ActionToolStrip As New ToolStrip
    Friend WithEvents DeviceListView As New ListView
    ''' <summary>
    ''' Ticks at the interval from the onlinecheck setting; a tick starts a new check only when none
    ''' is running.
    ''' </summary>
    Private WithEvents m_CheckTimer As New Timer
    ''' <summary>
    ''' The worker of the running check, or Nothing when none runs.
    ''' </summary>
    Private WithEvents m_CheckWorker As ComponentModel.BackgroundWorker

    Public Sub New()
        Me.Name = "LauncherView"
        ActionToolStrip.Name = "ActionToolStrip"
        ActionToolStrip.GripStyle = ToolStripGripStyle.Hidden
        DeviceListView.Name = "DeviceListView"
        DeviceListView.Dock = DockStyle.Fill
        DeviceListView.View = View.Details
        DeviceListView.FullRowSelect = True
        DeviceListView.HideSelection = False
        ' ApplyResources uses these names to set the headers from the resx. The fifth column,
        ' index 4, is the status cell that the progress handler writes.
        For Each col As String In New String() {"colRegistrationName", "colHostAddress", "colModelName", "colGroupName", "colStatus"}
            DeviceListView.Columns.Add(New ColumnHeader With {.Name = col, .Width = 160})
        Next
        ' The Fill list is added before the ToolStrip, so the strip docks first and the list takes
        ' the space left below it.
        Me.Controls.Add(DeviceListView)
        Me.Controls.Add(ActionToolStrip)
        ' Resources are applied after all controls and columns exist, because ApplyResources walks
        ' the current control tree by Name.
        CUIUtility.ApplyResources(Me)
        initActions()
        RefleshDeviceList()
    End Sub

    ''' <summary>point="launcher" の拡張のアクションごとにボタンを作る</summary>
    Private Sub initActions()
        ' idx keeps counting across every plugin, so access keys number the toolbar as a whole;
        ' the third action overall gets "3".
        Dim idx As Integer = 0
        For Each manifest As CPluginManifest In MainModule.MyApp.ManifestList
            For Each ext As CExtension In manifest.ExtensionList
                If Not POINT_LAUNCHER.Equals(ext.point) Then
                    Continue For
                End If
                For Each action As CAction In ext.ActionList
                    ' The plugin folder and icon name are joined directly, with no separator
                    ' added.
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
        ' The timer and worker are stopped before the rows are rebuilt. The check then restarts on
        ' the new rows, or stays stopped if the option is now off.
        AbortOnlineCheck()
        DeviceListView.BeginUpdate()
        DeviceListView.Items.Clear()
        For Each device As Bean In MainModule.MyApp.DeviceList
            ' A device with no Visible value is shown; only an explicit False hides it.
            If device.GetValue("Visible") IsNot Nothing AndAlso Not device.GetValueAsBoolean("Visible") Then
                Continue For
            End If
            Dim item As New ListViewItem(New String() {device.GetValueAsString("RegistrationName"), device.GetValueAsString("HostAddress"), _
                                                        device.GetValueAsString("ModelName"), device.GetValueAsString("GroupName")})
            ' The Key in Tag is how selection, check reports and launches find the device again.
            item.Tag = device.GetValueAsString("Key")
            ' The status cell stays blank until the first report for this device.
            item.SubItems.Add("")
            DeviceListView.Items.Add(item)
        Next
        DeviceListView.EndUpdate()
        updateMainLauncherButtonEnable()

        Dim reg As New Utility.CRegistry("onlinecheck")
        Dim interval As Integer = 0
        ' Checks run only when docheck reads exactly "True" and interval parses to a positive
        ' integer. For example, "30" gives a 30000 ms timer, and a first check starts right away
        ' rather than after 30 seconds.
        If "True".Equals(Convert.ToString(reg.GetValue("docheck"))) AndAlso Integer.TryParse(Convert.ToString(reg.GetValue("interval")), interval) AndAlso interval > 0 Then
            m_CheckTimer.Interval = interval * 1000
            m_CheckTimer.Start()
            startOnlineCheck()
        End If
    End Sub

    ''' <summary>オンライン確認を止める (デバイス一覧を変える画面を開く前)</summary>
    Public Sub AbortOnlineCheck()
        m_CheckTimer.Stop()
        If m_CheckWorker IsNot Nothing Then
            m_CheckWorker.CancelAsync()
            ' The reference is dropped at once, so the next tick or refresh can start a new
            ' worker. Cancellation is only noticed between devices in DoWork.
            m_CheckWorker = Nothing
        End If
    End Sub

    Private Sub m_CheckTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_CheckTimer.Tick
        If m_CheckWorker Is Nothing Then
            startOnlineCheck()
        End If
    End Sub

    ''' <summary>表示中のデバイスに裏で問い合わせる</summary>
    Private Sub startOnlineCheck()
        Dim devices As New List(Of Bean)
        For Each item As ListViewItem In DeviceListView.Items
            ' The worker gets its own list built from Copy() of each shown device, looked up by
            ' the row's Key, rather than the application's DeviceList.
            devices.Add(MainModule.MyApp.DeviceList.Find(Function(d) CStr(item.Tag) = d.GetValueAsString("Key")).Copy())
        Next
        m_CheckWorker = New ComponentModel.BackgroundWorker With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
        m_CheckWorker.RunWorkerAsync(devices)
    End Sub

    Private Sub m_CheckWorker_DoWork(ByVal sender As Object, ByVal e As ComponentModel.DoWorkEventArgs) Handles m_CheckWorker.DoWork
        Dim worker As ComponentModel.BackgroundWorker = CType(sender, ComponentModel.BackgroundWorker)
        For Each device As Bean In CType(e.Argument, List(Of Bean))
            If worker.CancellationPending Then
                Return
            End If
            ' A device without an SNMP bean gets an empty Bean, so the community falls back to
            ' "public" and the context to "".
            Dim snmp As Bean = If(device.GetValueAsBean("SNMP"), New Bean)
            Dim setting As New CSnmpSetting
            setting.CommunityName = If(snmp.GetValueAsString("SnmpReadCommunityName"), "public")
            setting.UserName = snmp.GetValueAsString("SnmpV3DiscoveryUserName")
            setting.ContextName = If(snmp.GetValueAsString("SnmpV3ContextName"), "")
            setting.Port = snmp.GetValueAsInteger("SnmpUdpPort")
            Dim mib As New CGetDeviceMibValue2
            mib.SnmpSettingList = New CSnmpSettingCollection
            mib.SnmpSettingList.Add(setting)
            ' A device counts as online when GetSnmpDevice returns an object for its host address,
            ' using only this device's setting.
            Dim online As Boolean = mib.GetSnmpDevice(device.GetValueAsString("HostAddress")) IsNot Nothing
            ' The key is reported rather than a row index, so the result still finds its row if
            ' rows were reordered.
            worker.ReportProgress(0, New Object() {device.GetValueAsString("Key"), online})
        Next
    End Sub

    Private Sub m_CheckWorker_ProgressChanged(ByVal sender As Object, ByVal e As ComponentModel.ProgressChangedEventArgs) Handles m_CheckWorker.ProgressChanged
        Dim result As Object() = CType(e.UserState, Object())
        ' Status texts come from LauncherView's own resx entries StatusOnline and StatusOffline.
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(LauncherView))
        For Each item As ListViewItem In DeviceListView.Items
            ' A report whose key no longer has a row changes nothing.
            If CStr(item.Tag) = CStr(result(0)) Then
                item.SubItems(4).Text = resources.GetString(If(CBool(result(1)), "StatusOnline", "StatusOffline"))
            End If
        Next
    End Sub

    Private Sub m_CheckWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As ComponentModel.RunWorkerCompletedEventArgs) Handles m_CheckWorker.RunWorkerCompleted
        ' A worker dropped by AbortOnlineCheck can finish after a newer one has started, so only
        ' the current worker clears the field.
        If sender Is m_CheckWorker Then
            m_CheckWorker = Nothing
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The timer and any worker are stopped before the form's controls are released.
            AbortOnlineCheck()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>選択したデバイスが対象になるアクションのボタンだけ有効にする</summary>
    Public Sub updateMainLauncherButtonEnable()
        Dim selected As List(Of Bean) = getSelectedDevices()
        For Each item As ToolStripItem In ActionToolStrip.Items
            ' Every strip item comes from initActions, so its Tag is a CAction. IsTarget decides
            ' from the selected devices, which may be an empty list.
            item.Enabled = CType(item.Tag, CAction).IsTarget(selected)
        Next
    End Sub

    Private Function getSelectedDevices() As List(Of Bean)
        Dim ret As New List(Of Bean)
        For Each item As ListViewItem In DeviceListView.SelectedItems
            ' Rows whose key is no longer in DeviceList are left out.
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
        ' The clicked button's Tag gives the action; the keys are those of the selected devices
        ' that still exist.
        RaiseEvent OnLaunchEventHandler(Me, New UIEvent.CLaunchEvent(CType(CType(sender, ToolStripItem).Tag, CAction), keys))
    End Sub

    Private Sub DeviceListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DeviceListView.SelectedIndexChanged
        ' Button states follow every change of selection.
        updateMainLauncherButtonEnable()
    End Sub


End Class

End Namespace
