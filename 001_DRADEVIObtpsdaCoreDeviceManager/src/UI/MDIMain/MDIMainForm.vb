' Main MDI window of the device manager: it starts the application, restores and saves window
' bounds, hosts the single launcher view and opens the registration, import/export, network,
' option and help dialogs. Launch requests from the launcher arrive in OnLaunch, which asks a
' plugin factory for operators, adds them to MyApp.RunningOperationList, and initialises and
' executes each one. Operators that must block power-down are tracked in m_ShutdownControlList;
' while it is non-empty WndProc refuses suspend and session-end queries. An idle watcher is
' started after the first Shown and shows a protect dialog on timeout. Closing asks running
' operators and the user before disposing plugins, and may instead hide the window to the
' notification area.
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace UI.MDIMain
Partial Public Class MDIMainForm

    ''' <summary>
    ''' Set True when a close starts and put back to False on every path that cancels it, so it
    ''' stays True only once a close actually goes through.
    ''' </summary>
    Private m_OnMainFormClosing As Boolean = False

    ''' <summary>プログラムのヘルプファイル</summary>
    Public Const HELP_FILE As String = "DeviceManager.chm"

    ''' <summary>
    ''' メインフォームが現在クローズ処理中か否かを取得する
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OnMainFormClosing() As Boolean
        Get
            Return m_OnMainFormClosing
        End Get
        Set(ByVal value As Boolean)
            m_OnMainFormClosing = value
        End Set
    End Property

    '--デバイスビジー処理--'
    ''' <summary>起動デバイス排他処理実装クラス</summary>
    Private m_DeviceLockManager As CDeviceLockManager

    ''' <summary>
    ''' シャットダウン制御が必要なプラグインオペレーター一覧
    ''' </summary>
    ''' <remarks></remarks>
    Private m_ShutdownControlList As New List(Of plugin.CPluginOperator)

    ''' <summary>
    ''' Keeps at most one launcher open through this method: an existing LauncherView is only
    ''' activated, otherwise a new one is created and its launch event is wired to OnLaunch.
    ''' </summary>
    Private Sub showLauncher()
        '作成済のLauncherがあればアクティブにしてそこで終了する。
        '無ければ作成
        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is UI.Launcher.LauncherView Then
                f.Activate()
                Return
            End If
        Next

        Dim view As New UI.Launcher.LauncherView

        view.MdiParent = Me
        '処理メニューを呼び出して処理に行けるようにするイベントにフックする
        AddHandler view.OnLaunchEventHandler, AddressOf OnLaunch

        ' Show comes before maximizing, so the maximized state is applied to a child that is
        ' already attached to this MDI parent.
        view.Show()
        view.WindowState = FormWindowState.Maximized
    End Sub

    ''' <summary>
    ''' 閉じるボタンを押されたときにクローズ/アプリ終了するか確認する
    ''' 必要なばあいはクローズ中のプラグインを閉じる
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub MDIMainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'このForm上で違う画面に行ってはいけないのと同様に、他のForm上でこのForm本体を閉じてはいけない。
        'Closeされたら二度と開かない。
        OnMainFormClosing = True

        '処理中のプラグインが一つでもいたら確認を出してメインフォームを閉じない
        For Each pluginOP As plugin.CPluginOperator In MyApp.RunningOperationList
            ' Any single operator that refuses to quit cancels the whole close before the user is
            ' asked anything else, and no plugin is disposed in that case.
            If pluginOP.ConfirmQuit() = False Then
                '警告を出してキャンセル
                MessageBox.Show(My.Resources.MESSAGE_WARNING_CANTQUIT_INPROCESSINGAPP, _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                e.Cancel = True
                OnMainFormClosing = False
                Return
            End If
        Next

        '実行中プラグインのクローズ
        Dim DisposedPlugins As New List(Of plugin.CPluginOperator)

        ' Reached only when every running operator accepted ConfirmQuit; Yes disposes each one and
        ' ignores its errors, No cancels the close and leaves them running.
        If MyApp.RunningOperationList.Count > 0 Then
            If MessageBox.Show(My.Resources.MESSAGE_CONFIRM_QUIT_PROCESSINGAPP, _
                               Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                '実行中の場合もチェックボックスがONの場合はアプリを閉じる
                'バックグラウンドで実行中のプラグインは無視して終わる。
                For Each PluginOp As plugin.CPluginOperator In MyApp.RunningOperationList.ToArray()
                    ' The operator is recorded before DisposePlugin, so it is still removed below
                    ' even when disposing throws.
                    Try
                        DisposedPlugins.Add(PluginOp)
                        PluginOp.DisposePlugin()
                    Catch ex As Exception
                        'プラグインの削除でおきた例外は、表示せずに無視
                    End Try
                Next
            Else
                OnMainFormClosing = False
                e.Cancel = True
            End If
            'DisposePlugin()した項目をリストから削除する
            'アンロードが済んでいないのでリストから削除していない場合に
            '削除しようとするとエラーになるので、アンロード処理前に削除する。
        End If
        ' The loop above runs over a copy: an operator that DisposePlugin ends leaves
        ' RunningOperationList through its exit event while the loop runs.
        Try
            ' Exceptions while removing are dropped; the steps below run whether or not Cancel was
            ' set above, so the window bounds are saved on every close attempt.
            For Each PluginOp As plugin.CPluginOperator In DisposedPlugins
                MyApp.RunningOperationList.Remove(PluginOp)
            Next
        Catch ex As Exception
        End Try

        'クローズ指定且つ常駐が有効な場合
        If MyApp.IsResident = True AndAlso _
            MessageBox.Show(My.Resources.MESSAGE_CONFIRM_QUIT_REGIDENTALAPP, _
                            Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
            '通知領域に表示する
            NotifyIcon1.Visible = True
            ' With residency on, answering No turns the close into hiding to the notification
            ' area; answering Yes lets the close go ahead.
            Me.Visible = False
            OnMainFormClosing = False
            e.Cancel = True
        End If

        '起動時の画面サイズを記録する
        MyApp.AppContext.SetValue("StartupTop", Me.Top)
        ' Together with StartupTop just above, these keys are read back by MDIMainForm_Load;
        ' WindowState is stored as its enum name, so the saved text is "Normal", "Maximized" or
        ' "Minimized".
        MyApp.AppContext.SetValue("StartupLeft", Me.Left)
        MyApp.AppContext.SetValue("StartupWidth", Me.Width)
        MyApp.AppContext.SetValue("StartupHeight", Me.Height)
        MyApp.AppContext.SetValue("FormWindowState", Me.WindowState.ToString())

    End Sub

    ''' <summary>
    ''' Order matters here: the application is initialised before any menu is built from its
    ''' manifests, and the lock manager is created last, so the public lock methods below must not
    ''' be called before Load has run.
    ''' </summary>
    Private Sub MDIMainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '据え置いていた対策の実行
        AddHandler Application.ThreadException, AddressOf Application_ThreadException


        'アプリケーションの初期化
        MyApp.InitMyApplication()

        '共通設定の適用
        UIUtility.CCommonUI.InitFormCommonUi(Me, Me.ToolTip1)
        'ヘルプファイル (プログラムと同じフォルダ)
        Me.HelpProvider1.HelpNamespace = IO.Path.Combine(Application.StartupPath, HELP_FILE)

        '閉じる、を設定
        Me.ExitNotifyMenuItem.Text = Me.FileExitMenu.Text

        '通知領域アイコンに常駐復帰用
        Me.GotoNormalWindowMenuItem.Text = My.Resources.ResourceManager.GetString("UI_MDIMain_MDIMainForm_GotoNormalWindowMenuItem")

        '起動時の画面サイズ及び画面状態が保存されていればそれを復元する
        '保存されたStartupTopは、前回起動時に、通知領域がメイン画面だった場合、0かマイナスになっている。
        '前回起動時に、メイン画面が表示されていた場合、保存されているStartupTopには正の値が入っているはず。
        '[Startup*]が保存されていない（Valueの値が０以下）の時も何もしない。
        Dim fwSt As String = MyApp.AppContext.GetValueAsString("FormWindowState")
        ' Example: state "Normal" with StartupTop 120 restores location and size; with StartupTop
        ' 0 the state is set to Normal but the designer size and position are kept.
        Dim startupTop As Integer = MyApp.AppContext.GetValueAsInteger("StartupTop")
        Dim startupLeft As Integer = MyApp.AppContext.GetValueAsInteger("StartupLeft")
        Dim startupWidth As Integer = MyApp.AppContext.GetValueAsInteger("StartupWidth")
        Dim startupHeight As Integer = MyApp.AppContext.GetValueAsInteger("StartupHeight")

        ' A stored "Minimized" or any other text matches neither branch, so StartupWindowStyle
        ' keeps whatever value InitMyApplication left in it.
        If "Normal".Equals(fwSt) Then
            Me.WindowState = FormWindowState.Normal
            If startupTop > 0 Then
                Me.Location = New Point(startupLeft, startupTop)
                Me.Width = startupWidth
                Me.Height = startupHeight
            End If
            MyApp.StartupWindowStyle = CMyApp.StartupWindowStyleEnum.Normal
        ElseIf "Maximized".Equals(fwSt) Then
            MyApp.StartupWindowStyle = CMyApp.StartupWindowStyleEnum.Maximized
            Me.WindowState = FormWindowState.Maximized
        End If

        'タイトル
        NotifyIcon1.Text = String.Format("{0} Ver.{1}", Application.ProductName, Application.ProductVersion)
        Me.Text = String.Format("{0}", Application.ProductName)

        '処理メニューの追加
        initOptionSettingActionMenu()

        ' help menu
        initHelp()

        ' Hook Menu
        updateImportHookPanel()

        ' launcher
        showLauncher()

        ' With no plugin manifests loaded, the access-limit and access-log menus are disabled.
        If MyApp.ManifestList.Count = 0 Then
            Me.AccessLimitMenu.Enabled = False
            Me.ShowAccessLogMenu.Enabled = False
        End If

        'デバイスビジーのためのマネージャーオブジェクトの生成
        Me.m_DeviceLockManager = New CDeviceLockManager(MyApp.AppContext)

        ' Runs after the menus are built, so the "(F1)" hint is added to the final help menu text.
        updateHelpMenuAccKey()
    End Sub

    ''' <summary>
    ''' Examples: "Help..." becomes "Help(F1)...", "Help" becomes "Help(F1)", and any text that
    ''' already contains "F1" is left unchanged; Replace removes every "..." in the text, not only
    ''' the trailing one.
    ''' </summary>
    Private Sub updateHelpMenuAccKey()
        Dim hs As String = Me.HelpDeviceManagerMenu.Text

        If hs.IndexOf("F1") >= 0 Then
            Return
        End If

        If hs.EndsWith("...") Then
            hs = String.Format("{0}(F1)...", hs.Replace("...", ""))
        Else
            hs = String.Format("{0}(F1)", hs)
        End If

        Me.HelpDeviceManagerMenu.Text = hs
    End Sub


    Private Sub RegistDeviceToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RegistDeviceToolStripButton.Click
        showRegistDevice()
    End Sub

    ''' <summary>
    ''' Stops the launcher's online check before the modal device list opens and refreshes the
    ''' launcher afterwards; because Exit Sub inside Try still runs Finally, the refresh also
    ''' happens on Cancel and after an error.
    ''' </summary>
    Private Sub showRegistDevice()


        '登録デバイスリストを表示
        '排他処理開始
        Dim lsh As UI.Launcher.LauncherView = Nothing
        '起動デバイス一覧表示ビューアがでていたら一度止めて排他に入る
        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is UI.Launcher.LauncherView Then
                lsh = CType(f, UI.Launcher.LauncherView)
                lsh.AbortOnlineCheck()
            End If
        Next

        '本体を表示
        Dim dialog As DeviceRegist.DeviceList = Nothing
        Try
            dialog = New DeviceRegist.DeviceList
            If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                'Canceled
                Exit Sub
            End If
        Catch ex As Exception
            ' Errors from the dialog are shown as raw exception text and are not rethrown.
            MessageBox.Show(ex.ToString())
        Finally
            Try
                'ここまで来て、ダイアログを開いていたら一度閉じる
                If dialog IsNot Nothing Then
                    dialog.Dispose()
                End If

                'ダイアログのコントロールエラーでもlauncherの更新は行う
                updateMainPanel()
            Catch ex As Exception
                MessageBox.Show(ex.ToString())
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' 通知領域に表示するボタンを押されたら通知領域に移動する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub GotoTaskBarButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Moves the window to the notification area; NotifyIcon1_MouseClick and
        ' GotoNormalWindowMenuItem_Click reverse it.
        NotifyIcon1.Visible = True
        Me.Visible = False
    End Sub

    Private Sub ExitNotifyMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExitNotifyMenuItem.Click
        Me.Close()
    End Sub

    Private Sub MDIMainForm_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MdiChildActivate
        ' The show-device-list button is disabled while the launcher is the active child;
        ' ViewMenu_DropDownOpening copies this state to ShowMainPanelMenu.
        If TypeOf (ActiveMdiChild) Is UI.Launcher.LauncherView Then
            ShowDeviceListToolStripButton.Enabled = False
        Else
            ShowDeviceListToolStripButton.Enabled = True
        End If
    End Sub

    Private Sub MDIMainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' On first launch the initial setting dialog's result is ignored and the protect setting
        ' is always reloaded; otherwise, with protection on, the protect dialog is shown once at
        ' startup.
        If MyApp.IsFirstLaunch = True Then
            Dim dialog As New UI.AppOptionUI.AutoProtect.FInitialSetting
            If dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            End If
            '一度読み込みを走らせる
            MyApp.ReloadAutoProtectSetting()
        ElseIf MyApp.AutoProtectSetting.UseProtect = True Then
            'その他保護ON起動
            Dim dialog As New UI.CommonUI.FProtect
            dialog.ShowDialog(Me)
        End If

        '監視を開始する
        initAutoProtectSetting()

        ' The registration prompt only informs the user; startup continues whatever the answer.
        If MyApp.DeviceList.Count = 0 Then
            CommonUI.CMessageBox.ShowConfirm(My.Resources.MESSAGE_CONFIRM_REGISTDEVICE)
            'ダイアログを消すために継続
        End If

        '起動時オプションで起動
        Select Case MyApp.StartupWindowStyle
            ' Applies the style chosen in Load: Maximized, Minimized and Normal show the window
            ' and hide the tray icon, while Tray does the opposite.
            Case CMyApp.StartupWindowStyleEnum.Maximized
                NotifyIcon1.Visible = False
                Me.Visible = True
                Me.WindowState = FormWindowState.Maximized
            Case CMyApp.StartupWindowStyleEnum.Minimized
                NotifyIcon1.Visible = False
                Me.Visible = True
                Me.WindowState = FormWindowState.Minimized
            Case CMyApp.StartupWindowStyleEnum.Normal
                NotifyIcon1.Visible = False
                Me.Visible = True
                Me.WindowState = FormWindowState.Normal
            Case CMyApp.StartupWindowStyleEnum.Tray
                NotifyIcon1.Visible = True
                Me.Visible = False
        End Select

    End Sub

#Region " 画面保護監視 "

    ''' <summary>
    ''' Created once in initAutoProtectSetting; until the form has been shown it is Nothing, which
    ''' OnChangeProtectSetting checks for.
    ''' </summary>
    Private myTimeOutWatcher As CTimeOutWatcher

    ''' <summary>
    ''' The timeout is given in seconds, so 5 minutes becomes 300; the watcher is registered as an
    ''' application message filter so mouse and keyboard messages reach it, and it runs only when
    ''' protection is on.
    ''' </summary>
    Private Sub initAutoProtectSetting()
        'デリゲートの生成
        Me.myTimeOutWatcher = New CTimeOutWatcher(60 * MyApp.AutoProtectSetting.TimeoutMinutes, _
                                                  AddressOf OnProtect)
        'アプリケーションにマウスキーボードのメッセージフィルタに登録
        Application.AddMessageFilter(myTimeOutWatcher)

        '自動保護を始めるかどうか
        '監視を開始する
        If MyApp.AutoProtectSetting.UseProtect = True Then
            myTimeOutWatcher.Start()
        Else
            myTimeOutWatcher.StopMonitor()
        End If
    End Sub

    ''' <summary>自動保護設定が変更された時に起動</summary>
    ''' <remarks>
    ''' Protect設定画面を開いてProtect設定のDialogResultがOKだったときに起動する処理
    ''' </remarks>
    Private Sub OnChangeProtectSetting()

        ' Option changes made before Shown has created the watcher are skipped here;
        ' initAutoProtectSetting reads the current setting when it runs.
        If Me.myTimeOutWatcher Is Nothing Then
            Return
        End If

        ' Same minutes-to-seconds conversion as at creation, e.g. 10 minutes gives 600.
        myTimeOutWatcher.ResetTimeout(MyApp.AutoProtectSetting.TimeoutMinutes * 60)

        '自動保護が有効化どうかにあわせて監視を開始/停止
        If MyApp.AutoProtectSetting.UseProtect = True Then
            myTimeOutWatcher.Start()
        Else
            myTimeOutWatcher.StopMonitor()
        End If
    End Sub

    ''' <summary>
    ''' Called by the watcher on timeout: shows the modal protect dialog over the currently active
    ''' form, or over this form when no form of the application is active, and then restarts
    ''' watching.
    ''' </summary>
    Public Sub OnProtect()
        ' FProtectを呼ぶ
        Dim dlgProtect As New UI.CommonUI.FProtect()
        ' ユーザーアクティブウィンドウを取得
        Dim activeForm As Form = Form.ActiveForm
        ' With no active form this form is activated before and after the dialog so it comes to
        ' the front; otherwise focus is returned to the form the user was working in.
        If activeForm Is Nothing Then ' 全てインアクティブなら自身を最前面に
            ' ユーザーアクションでなく他プロセスから呼ばれる場合も
            ' ありえるので、特別にここでActivateすることにする。
            Me.Activate()
            dlgProtect.ShowDialog(Me)
            Me.Activate()
        Else
            activeForm.Activate()
            dlgProtect.ShowDialog(activeForm)
            ' Lets pending messages be processed before focus is given back to the previously
            ' active form.
            Application.DoEvents()
            activeForm.Activate()
        End If
        ' The watcher is restarted after the dialog closes, so the next timeout starts counting
        ' from this point.
        dlgProtect.Dispose()
        dlgProtect = Nothing

        ' Watch再開
        myTimeOutWatcher.Start()
    End Sub

#End Region

    Private Sub NotifyIcon1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        ' Only a left click restores the window; other buttons are left to the icon's own menu
        ' handling.
        If e.Button = MouseButtons.Left Then
            Me.Visible = True
            NotifyIcon1.Visible = False
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    Private Sub GotoNormalWindowMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GotoNormalWindowMenuItem.Click
        Me.Visible = True
        NotifyIcon1.Visible = False
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TileVerticalToolStripMenuItem.Click

        Me.LayoutMdi(MdiLayout.TileVertical)

    End Sub

    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TileHorizontalToolStripMenuItem.Click

        Me.LayoutMdi(MdiLayout.TileHorizontal)

    End Sub

    Private Sub TileCascadeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TileCascadeToolStripMenuItem.Click

        Me.LayoutMdi(MdiLayout.Cascade)

    End Sub

    Private Sub ShowDeviceListToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShowDeviceListToolStripButton.Click
        showLauncher()
    End Sub

    ''' <summary>
    ''' Like showLauncher, but a DebugWindow that already exists is neither activated nor
    ''' duplicated.
    ''' </summary>
    Private Sub ShowDebugButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is ForDebug.DebugWindow Then
                Exit Sub
            End If
        Next

        Dim view As New ForDebug.DebugWindow

        view.MdiParent = Me
        view.WindowState = FormWindowState.Maximized
        view.Show()
    End Sub

#Region " レガシーインポータープラグイン対応"

    ''' <summary>
    ''' Adds one menu item per plugin extension whose point is "devicelistimporthook"; idx counts
    ''' only matching extensions, so with two such extensions spread over several manifests the
    ''' items get 0 and 1.
    ''' </summary>
    Private Sub updateImportHookPanel()

        Dim idx As Integer = 0

        ' iterate all extension
        For Each manifest As proxyclass.CPluginManifest In MyApp.ManifestList
            For Each ext As proxyclass.CExtension In manifest.ExtensionList

                ' the extesion is legacy Importer
                If "devicelistimporthook".Equals(ext.point) Then

                    Dim MenuItem As ToolStripMenuItem = UI.Launcher.CUIUtility.CreateMenuItem(ext, idx)
                    idx = idx + 1

                    AddHandler MenuItem.Click, AddressOf ImportHook_Click

                    ' hang on launcher panel
                    Me.FileDeviceImportOldVersion.DropDownItems.Add(MenuItem)
                End If
            Next
        Next

        ' The legacy import menu stays disabled when no manifest contributes a hook.
        If Me.FileDeviceImportOldVersion.DropDownItems.Count = 0 Then
            Me.FileDeviceImportOldVersion.Enabled = False
        Else
            Me.FileDeviceImportOldVersion.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Expects the clicked item's Tag to hold the CExtension; import errors are dropped, and
    ''' Finally refreshes the launcher whatever the outcome.
    ''' </summary>
    Private Sub ImportHook_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ext As proxyclass.CExtension = CType(CType(sender, ToolStripMenuItem).Tag, proxyclass.CExtension)

        Dim importer As New DeviceRegist.ImportFromPlugin.CImportWizard

        Try
            ' 起動デバイス一覧表示ビューアがでていたら一度止めて排他に入る
            Dim lsh As UI.Launcher.LauncherView = Nothing
            For Each f As Form In Me.MdiChildren
                If TypeOf (f) Is UI.Launcher.LauncherView Then
                    lsh = CType(f, UI.Launcher.LauncherView)
                    lsh.AbortOnlineCheck()
                End If
            Next

            importer.Execute(Me, ext)

        Catch ex As Exception
        Finally
            updateMainPanel()
        End Try
    End Sub

#End Region

#Region " ActionMenu "

    ''' <summary>
    ''' accIndex counts the position in OptionSettingActionList and is passed to CreateMenuItem for
    ''' each item.
    ''' </summary>
    Private Sub initOptionSettingActionMenu()

        Dim actionList As List(Of proxyclass.CAction) = MyApp.OptionSettingActionList

        ' init Action Menu
        Dim accIndex As Integer = 0
        For Each FA As proxyclass.CAction In actionList
            addToOptionSettingMenu(FA, accIndex)
            accIndex += 1
        Next
    End Sub

    Private Sub addToOptionSettingMenu(ByVal action As proxyclass.CAction, ByVal accIndex As Integer)

        If action Is Nothing Then
            Return
        End If

        ' The icon path is plain string concatenation, so PluginFolder must already end with a
        ' path separator for the file name to be joined correctly.
        Dim iconpath As String = action.PluginFolder & action.icon
        Dim actionkey As String = String.Format("{0}.{1}.{2}", action.pluginid, action.extensionid, action.id)

        'MenuにActionを追加する
        Dim actionItem As ToolStripMenuItem = UI.Launcher.CUIUtility.CreateMenuItem(action, iconpath, accIndex)

        ' OptionSettingAction_Click reads the action back from this Tag.
        actionItem.Tag = action

        'MenuItemのClcikイベントを追加
        AddHandler actionItem.Click, AddressOf OptionSettingAction_Click

        Me.OptionsToolStripMenuItem.DropDownItems.Add(actionItem)
    End Sub

    ''' <summary>
    ''' Runs an option-setting action once without registering an operator, so it is never in
    ''' RunningOperationList or the shutdown list.
    ''' </summary>
    Private Sub OptionSettingAction_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim action As proxyclass.CAction = CType(CType(sender, ToolStripItem).Tag, proxyclass.CAction)
        Dim pluginFactory As CPluginFactory = MyApp.GetPluginFactory(action.pluginid)

        '全デバイス一覧を取得
        Dim devicelist As List(Of Bean) = MyApp.DeviceList

        ' copied from launcher
        '選択されたデバイスリストからObjectIDのリストを作成
        Dim selectedDevices As New Specialized.StringCollection
        ' Each device is tested on its own with IsTarget; example: with three devices of which two
        ' pass, selectedDevices holds those two "Key" values, while the full list is passed
        ' alongside them.
        For Each b1 As Bean In devicelist
            Dim onelist As New List(Of Bean)
            onelist.Add(b1)

            If True = action.IsTarget(onelist) Then
                selectedDevices.Add(b1.GetValueAsString("Key"))
            End If
        Next

        'Action開始
        Dim pa As PluginAppInterface.pluginInterface.IAction = pluginFactory.GetOptionSettingAction(action.extensionid, action.id, devicelist, selectedDevices)
        '無ければ処理終わり
        If pa Is Nothing Then
            ' A factory that returns no action for this extension and id ends the click without
            ' any message.
            Exit Sub
        End If
        '取得できればそれを開始

        If pa.Execute(Me) = False Then
            'ダメならそれを表示するのみでおわしまし
            Exit Sub
        End If

        'オペレーターではないのでOperatorリストに入れず終了する
    End Sub

#End Region

#Region " メニュー "

    ''' <summary>
    ''' Adds one help menu item per help entry; ExtensionHelp_Click reads the help file path from
    ''' the item's Tag.
    ''' </summary>
    Private Sub initHelp()

        Dim idx As Integer = 0

        ' iterate all extension help
        For Each help As proxyclass.CHelp In MyApp.HelpManifestList
            Dim MenuItem As ToolStripMenuItem = UI.Launcher.CUIUtility.CreateMenuItem(help, idx)
            AddHandler MenuItem.Click, AddressOf ExtensionHelp_Click
            Me.HelpHelpMenu.DropDownItems.Add(MenuItem)
            idx = idx + 1
        Next
    End Sub

    Private Sub ExtensionHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A missing or unconvertible Tag gives a path that fails the File.Exists check, which
        ' shows the warning instead of opening help.
        Dim helpFilePath As String = System.Convert.ToString(CType(sender, ToolStripMenuItem).Tag)

        If Not IO.File.Exists(helpFilePath) Then
            MessageBox.Show(My.Resources.MESSAGE_WARNING_CANTFIND_HELP, _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Help.ShowHelp(Me, helpFilePath)
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Try
            Dim formAbout As New Version.VersionInfomation
            formAbout.ShowDialog(Me)
        Catch ex As Exception
        End Try
    End Sub

#End Region

    Private Sub RegistGroupMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegistGroupMenu.Click
        Dim listForm As New UI.DeviceRegist.DeviceGroup.RegistGroupListForm
        If listForm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        End If
    End Sub

    Private Sub NetworkSetupToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetworkSetupToolStripButton.Click
        showNetworkSetup()
    End Sub

    Private Sub showNetworkSetup()
        ' Holds the last LauncherView found, which is refreshed in Finally after the dialog
        ' closes; the cursor is reset there as well, even after an error.
        Dim launcher As UI.Launcher.LauncherView = Nothing
        Dim setup As UI.NetworkSetup.NetworkSetupDialog = Nothing
        Try

            '表示時はカーソルを砂時計に
            Me.Cursor = Cursors.WaitCursor

            '起動デバイス一覧表示ビューアがでていたら一度止めて排他に入る
            For Each f As Form In Me.MdiChildren
                If TypeOf (f) Is UI.Launcher.LauncherView Then
                    launcher = CType(f, UI.Launcher.LauncherView)
                    launcher.AbortOnlineCheck()
                End If
            Next

            setup = New UI.NetworkSetup.NetworkSetupDialog
            ' The dialog receives the live device list from MyApp, not a copy made here.
            setup.RegisteredDeviceList = MyApp.DeviceList
            setup.ShowDialog(Me)
        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Arrow
            If setup IsNot Nothing Then
                setup.Dispose()
                setup = Nothing
            End If

            If launcher IsNot Nothing Then
                launcher.RefleshDeviceList()
            End If
        End Try
    End Sub

    Private Sub FileDeviceExportMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileDeviceExportMenu.Click
        Dim ExportWizard As New DeviceRegist.Export.CExportWizard
        ' The launcher is refreshed after the export wizard finishes, with no check of the
        ' wizard's result.
        ExportWizard.Execute()

        updateMainPanel()
    End Sub

    Private Sub FileDeviceImportMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileDeviceImportMenu.Click
        Dim ImportWizard As New DeviceRegist.Import.CImportWizard
        Try
            '起動デバイス一覧表示ビューアがでていたら一度止めて排他に入る
            Dim lsh As UI.Launcher.LauncherView = Nothing
            For Each f As Form In Me.MdiChildren
                If TypeOf (f) Is UI.Launcher.LauncherView Then
                    lsh = CType(f, UI.Launcher.LauncherView)
                    lsh.AbortOnlineCheck()
                End If
            Next
            ' Import errors are dropped; Finally refreshes the launcher so imported devices
            ' appear.
            ImportWizard.Execute(Me)
        Catch ex As Exception
        Finally
            updateMainPanel()
        End Try
    End Sub

    ''' <summary>
    ''' Stops the online check on every LauncherView child and then refreshes the last one found;
    ''' with no launcher open nothing is refreshed.
    ''' </summary>
    Private Sub updateMainPanel()
        Dim launcher As UI.Launcher.LauncherView = Nothing

        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is UI.Launcher.LauncherView Then
                launcher = CType(f, UI.Launcher.LauncherView)
                launcher.AbortOnlineCheck()
            End If
        Next

        If launcher IsNot Nothing Then
            launcher.RefleshDeviceList()
        End If
    End Sub

    Private Sub AccessLimitCreateMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccessLimitCreateMenu.Click
        Dim filelist As New DeviceRegist.AccessControl.AccessControlFileList

        If filelist.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
        End If

    End Sub

    Private Sub AccessLimitOpenMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AccessLimitOpenMenu.Click
        ' An empty path ends the command without opening anything.
        Dim filepath As String = CMessage.GetAccessLimitFileNameForOpen()
        If "".Equals(filepath) Then
            Exit Sub
        End If

        Dim filelist As New DeviceRegist.AccessControl.AccessControlFileList
        ' No means the file could not be read and shows a warning; Cancel ends quietly; any other
        ' result opens the editor on the loaded file.
        Dim openResult As System.Windows.Forms.DialogResult = filelist.SetAccessLimitFile(filepath)
        If openResult = Windows.Forms.DialogResult.No Then
            'ファイル読込失敗
            MessageBox.Show(My.Resources.MESSAGE_WARNING_READFILEFAILS, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        ElseIf openResult = Windows.Forms.DialogResult.Cancel Then
            'キャンセル
            Exit Sub
        End If

        If filelist.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
        End If
    End Sub

    ''' <summary>
    ''' The online check is stopped before the modal dialog; Exit Sub on Cancel still runs Finally,
    ''' so the launcher is refreshed and the dialog disposed on every path.
    ''' </summary>
    Private Sub GeneralOptionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GeneralOptionMenu.Click
        '起動デバイス一覧表示ビューアがでていたら一度止めて排他に入る
        Dim lsh As UI.Launcher.LauncherView = Nothing

        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is UI.Launcher.LauncherView Then
                lsh = CType(f, UI.Launcher.LauncherView)
                lsh.AbortOnlineCheck()
            End If
        Next

        Dim optionDialog As UI.AppOptionUI.GeneralOptionDialog = Nothing
        Try
            optionDialog = New UI.AppOptionUI.GeneralOptionDialog
            ' The protect timer and plugin notifications are updated only when the dialog was not
            ' cancelled.
            If optionDialog.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If

            '保護条件が変更されている可能性があるので変更する
            OnChangeProtectSetting()

            '各プラグインにコンテキストの中身を通知する
            MyApp.NotifyChangeAppContext()

        Catch ex As Exception
        Finally
            If optionDialog IsNot Nothing Then
                optionDialog.Dispose()
            End If
            If lsh IsNot Nothing Then
                lsh.RefleshDeviceList()
            End If
        End Try
    End Sub

#Region " LDAPサーバー設定 "
    Private Sub LdapServerSettingMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LdapServerSettingMenu.Click

        Dim ldap As New Core.Library.LdapSettingV4.UI.ServerListDialog
        If ldap.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Minimizing hides the window to the notification area only when the MinimizeToTaskTray
    ''' context value is True; otherwise it stays minimized on the taskbar.
    ''' </summary>
    Private Sub MDIMainForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged

        '通知領域格納が有効のとき、ウィンドウが最小化になったら格納する

        If Me.WindowState = FormWindowState.Minimized Then
            Dim minimizeTaskTray As Boolean = MyApp.AppContext.GetValueAsBoolean("MinimizeToTaskTray")

            If minimizeTaskTray = True Then
                NotifyIcon1.Visible = True
                Me.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Show Access History Windows
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub showAccessHistory()
        ' Single-instance like showLauncher: an open history window is activated rather than
        ' duplicated.
        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is UI.AccessHistory.AccessHistoryWindow Then
                f.Activate()
                Return
            End If
        Next

        Dim view As New UI.AccessHistory.AccessHistoryWindow

        view.MdiParent = Me
        view.WindowState = FormWindowState.Normal
        view.Show()
    End Sub

#Region " Plugin Proxy Window Manager "

    ''' <summary>
    ''' ランチャー画面を通じて行われる処理を呼び出す
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnLaunch(ByVal sender As Object, ByVal e As UI.UIEvent.CLaunchEvent)
        ' Any exception while creating, initialising or running operators is shown as text and
        ' ends the loop, so operators later in the list are not started.
        Try

            '処理Action取得
            Dim Action As proxyclass.CAction = e.Action

            Dim NowDeviceList As List(Of Bean) = MyApp.DeviceList

            Dim SelectedDevices As Specialized.StringCollection = e.SelectedDeviceList

            Dim pluginFactory As CPluginFactory = MyApp.GetPluginFactory(Action.pluginid)

            ' A Nothing result means the factory produced no operators and nothing is launched;
            ' more than one operator cascades the MDI children so each window stays visible.
            Dim FPLs As List(Of CPluginOperator) = pluginFactory.GetActionOperator(Me, Action, NowDeviceList, SelectedDevices)

            '無ければ無視
            If FPLs Is Nothing Then
                Exit Sub
            End If

            If FPLs.Count > 1 Then
                'Show More window
                LayoutMdi(MdiLayout.Cascade)
            End If

            Dim appContext As Bean = MyApp.AppContext
            Dim accessInfo As Bean 'プラグインへ渡すためのデータ

            For Each FPL As CPluginOperator In FPLs
                ' The exit handler keeps the shutdown list current, and the access handler records
                ' every device access of this action in the access history.
                AddHandler FPL.OnExitOperator, AddressOf onPluginOperatorExit
                '機器アクセスをアクセス履歴に記録する
                AddHandler FPL.OnAccessEvent, Sub(s, ev) UI.AccessHistory.AccessHistoryWindow.AddHistory(Action, ev)
                'リストに入れて実行中であることを伝える
                MyApp.RunningOperationList.Add(FPL)
                ' The operator is added to the running list before InitAction and a fresh
                ' access-info bean is fetched for each operator; the operator is removed again if
                ' Init or Execute fails.
                accessInfo = MyApp.GetAccessInfoBean()
                '処理初期化してから実行中に入れる
                If FPL.InitAction(appContext, accessInfo) = True Then
                    ' IsShutdownControlExecute blocks shutdown for the whole run, while
                    ' IsShutdownControlOnAccess lets OnAccess add and remove the operator only
                    ' around each device access.
                    If Action.IsShutdownControlExecute = True Then
                        Me.m_ShutdownControlList.Add(FPL)
                    End If
                    ' Both flags can be set, in which case the operator is listed once here and
                    ' again at each access start.
                    If Action.IsShutdownControlOnAccess = True Then
                        AddHandler FPL.OnAccessEvent, AddressOf OnAccess
                    End If

                    '操作開始、終了はなくプラグイン側の責任で開始と終了を通知する
                    If Not FPL.ExecuteAction(Me) Then
                        '失敗したオペレーターは削除
                        If MyApp.RunningOperationList.Contains(FPL) Then
                            ' A failed ExecuteAction leaves the operator in neither list, so it no
                            ' longer blocks closing or shutdown.
                            MyApp.RunningOperationList.Remove(FPL)
                        End If
                        If Me.m_ShutdownControlList.Contains(FPL) Then
                            Me.m_ShutdownControlList.Remove(FPL)
                        End If
                    End If
                Else
                    ' A failed InitAction is reported and the loop goes on to the next operator;
                    ' handlers already attached stay attached.
                    If MyApp.RunningOperationList.Contains(FPL) Then
                        MyApp.RunningOperationList.Remove(FPL)
                    End If
                    MessageBox.Show("IAction.Init() returns false!")
                    '次のデバイスの処理に進む
                End If
            Next

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Accessイベントを受け取り
    ''' シャットダウン抑止有りのPluginOperatorリストの更新を行う
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnAccess(ByVal sender As Object, ByVal e As PluginAppInterface.pluginEvent.DeviceAccessEventArgs)
        ' Each access start adds one entry and each access end removes one; Add does not check for
        ' an existing entry, so repeated starts count separately.
        If e.IsEnd Then
            If m_ShutdownControlList.Contains(CType(sender, plugin.CPluginOperator)) Then
                Me.m_ShutdownControlList.Remove(CType(sender, plugin.CPluginOperator))
            End If
        Else
            Me.m_ShutdownControlList.Add(CType(sender, plugin.CPluginOperator))
        End If

    End Sub

    ''' <summary>
    ''' 実行中のオペレーター終了のイベントを受け取る
    ''' 実行中のオペレーターリストからは CPluginOperator が除外する。ここではシャットダウン抑止のリストだけ更新する
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub onPluginOperatorExit(ByVal sender As Object, ByVal e As PluginAppInterface.pluginEvent.DeviceAccessEventArgs)
        ' Removes only one entry for the operator; the launcher button update is posted with
        ' BeginInvoke so it runs on the form's own thread, whichever thread raised the exit event.
        If Me.m_ShutdownControlList.Contains(CType(sender, plugin.CPluginOperator)) Then
            Me.m_ShutdownControlList.Remove(CType(sender, plugin.CPluginOperator))
        End If
        'アプリケーションの処理中に特別な方法で起動される（夢中バックグラウンドの直接印刷など）があるので
        '特別にこういう処理を書く。
        Me.BeginInvoke(New simpleDelegate(AddressOf callLauncherUpdateEnableButton))
    End Sub

    Private Delegate Sub simpleDelegate()

    ''' <summary>
    ''' Only the first LauncherView found is updated.
    ''' </summary>
    Private Sub callLauncherUpdateEnableButton()
        For Each f As Form In Me.MdiChildren
            If TypeOf (f) Is UI.Launcher.LauncherView Then
                CType(f, UI.Launcher.LauncherView).updateMainLauncherButtonEnable()
                Return
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Friend handler that other windows can attach to; it refreshes the launcher in the same way
    ''' as after registration.
    ''' </summary>
    Friend Sub OnChangeDeviceInfo(ByVal sender As Object, ByVal e As System.EventArgs)
        updateMainPanel()
    End Sub

    Private Sub ShowMainPanelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowMainPanelMenu.Click
        showLauncher()
    End Sub

    Private Sub RegistDeviceMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegistDeviceMenu.Click
        showRegistDevice()
    End Sub

    Private Sub NetworkSetupMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetworkSetupMenu.Click
        showNetworkSetup()
    End Sub

    Private Sub ShowAccessLogMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowAccessLogMenu.Click
        showAccessHistory()
    End Sub

    Private Sub FileExitMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileExitMenu.Click
        Me.Close()
    End Sub

    Private Sub ShowLockTableMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowLockTableMenu.Click
        ' Unlike the launcher and history windows, a new lock view is opened on every click.
        Dim View As New ForDebug.EditLockView

        View.MdiParent = Me
        View.WindowState = FormWindowState.Normal
        View.Show()
    End Sub

    Private Sub HelpDeviceManagerMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpDeviceManagerMenu.Click
        'HelpProviderのままならshowHelp
        UIUtility.CCommonUI.DoShowHelp(Me, Me.HelpProvider1)
    End Sub

    ''' <summary>
    ''' Export is enabled when at least one device has IsLocalFileManagement False; e.g. four
    ''' devices of which all are local-file managed leave it disabled.
    ''' </summary>
    Private Sub FileDeviceMenu_DropDownOpened(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileDeviceMenu.DropDownOpened
        'ローカルファイル管理でないデバイスが１件以上あればエクスポートできる
        Dim FileCount As Integer = 0
        For Each item As Bean In MyApp.DeviceList
            If item.GetValueAsBoolean("IsLocalFileManagement") = False Then
                FileCount += 1
            End If
        Next

        If FileCount = 0 Then
            Me.FileDeviceExportMenu.Enabled = False
        Else
            Me.FileDeviceExportMenu.Enabled = True
        End If
    End Sub

#Region " デバイスビジー "


    ''' <summary>
    ''' ロック情報を取得する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetLockObject() As Bean
        ' Delegates to the lock manager created at the end of MDIMainForm_Load; the same holds for
        ' the lock methods that follow.
        Return Me.m_DeviceLockManager.GetLockObject()
    End Function

    ''' <summary>
    ''' 機器にロック用の情報を設定する
    ''' </summary>
    ''' <param name="lockObject">ロック情報</param>
    ''' <returns>ロックに成功した場合、True</returns>
    ''' <remarks>
    ''' GetLockObjectで取ってきた値を指定する。
    ''' </remarks>
    Public Function LockDevice(ByVal lockObject As Bean) As Boolean
        ' The lock object passed in is expected to come from GetLockObject.
        Return Me.m_DeviceLockManager.LockDevice(lockObject)
    End Function

    ''' <summary>
    ''' 機器にロックを解除する
    ''' </summary>
    ''' <param name="lockObject">ロックオブジェクト</param>
    ''' <remarks></remarks>
    Public Function UnlockDevice(ByVal lockObject As Bean) As Boolean
        Return Me.m_DeviceLockManager.UnlockDevice(lockObject)
    End Function

    ''' <summary>
    ''' 機器がJobIDに対し編集可能かを判定する
    ''' </summary>
    ''' <param name="JobID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeviceCanEdit(ByVal JobID As String, ByVal Key As String) As Boolean
        ' The answer for this JobID and device Key comes from the lock manager's CanEdit.
        Return Me.m_DeviceLockManager.CanEdit(JobID, Key)
    End Function

    Friend ReadOnly Property DeviceLockManager() As CDeviceLockManager
        Get
            Return Me.m_DeviceLockManager
        End Get
    End Property

#End Region

    '実行中のオペレーターがある場合は電源状態問い合わせとシャットダウンを拒否する
    Public Const WM_POWERBROADCAST As Integer = &H218 'Requests for power supply change
    ''' <summary>
    ''' Win32 power-broadcast event code carried in WParam of WM_POWERBROADCAST.
    ''' </summary>
    Public Const PBT_APMQUERYSUSPEND As Integer = &H0 'Requests permission to suspend the computer.
    ''' <summary>
    ''' Win32 WM_QUERYENDSESSION message number, sent before logoff or shutdown.
    ''' </summary>
    Public Const WM_QUERYENDSESSION As Integer = 17
    ''' <summary>
    ''' Win32 BROADCAST_QUERY_DENY value, returned to refuse a query broadcast.
    ''' </summary>
    Public Const BROADCAST_QUERY_DENY As Int32 = &H424D5144

    ''' <summary>
    ''' Only while m_ShutdownControlList holds an operator are power and session-end queries
    ''' answered here; all other messages still go to the base handler, and every exception is
    ''' swallowed.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            ' An empty list gives normal message handling, so suspend and shutdown proceed as
            ' usual.
            If Me.m_ShutdownControlList.Count = 0 Then
                MyBase.WndProc(m)
                Return
            End If

            ' PBT_APMQUERYSUSPEND asks whether the system may suspend. Setting the result to
            ' BROADCAST_QUERY_DENY refuses it. WParam is read only for WM_POWERBROADCAST.
            If m.Msg = WM_POWERBROADCAST AndAlso m.WParam.ToInt64() = PBT_APMQUERYSUSPEND Then
                m.Result = New IntPtr(BROADCAST_QUERY_DENY)
                Return
            End If

            ' Returning 0 for WM_QUERYENDSESSION tells Windows the session may not end yet.
            If m.Msg = WM_QUERYENDSESSION Then
                m.Result = New IntPtr(0)
                Return
            End If

            ' Exceptions from base message handling are dropped so they do not leave WndProc.
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
                Return
            End Try

        Catch ex As Exception
        End Try
    End Sub

    '
    ' Application_ThreadExceptionが前提とする判定
    ' _ignoreStackTrace配列に示すクラスのメソッドから
    ' System.ArgumentExceptionが発生するスタックトレースである場合のみ
    ' 例外をスルーする
    '
    Private _ignoreStackTrace As New ArrayList
    ''' <summary>
    ''' Rethrows every exception whose type is not exactly ArgumentException, derived types
    ''' included; an ArgumentException is dropped only when the top of its stack trace matches
    ''' _ignoreStackTrace entry by entry, in order.
    ''' </summary>
    Private Sub Application_ThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        If e.Exception.GetType IsNot GetType(ArgumentException) Then
            Throw e.Exception
        End If

        '実行されたコードはArgumentExceptionを発生させる
        '特定のメソッドの一部であるかをチェックし
        'スルーできる例外か判断する
        Dim stacktrace As String = e.Exception.StackTrace.Trim ' トレースを整形
        ' started is the search position in the trace; each pass cuts the text up to the next "(",
        ' which ends one frame's method name.
        Dim started As Integer = 0
        Dim nextEndPos As Integer = 0
        Dim nextStartPos As Integer = 0

        Dim buf As String

        ' スタックトレースを行単位でチェック
        ' "("に前行読込終了位置が含まれていない場合
        ' チェック失敗とする
        For i As Integer = 0 To Me._ignoreStackTrace.Count - 1
            ' Running out of "(" before the list is exhausted means the trace is shorter than the
            ' list, which rethrows.
            nextEndPos = stacktrace.IndexOf("(", started)
            If nextEndPos < 0 Then
                ' 例外
                Throw e.Exception
            Else
                nextStartPos = started
                buf = stacktrace.Substring(nextStartPos, nextEndPos - nextStartPos)
                ' Keeps the text after the last space, dropping the "at " prefix; e.g. "   at
                ' System.Drawing.Icon.ToBitmap" gives "System.Drawing.Icon.ToBitmap".
                buf = buf.Substring(buf.LastIndexOf(" ") + 1)
                started = nextEndPos + 1
            End If
            ' The first frame that differs from its list entry rethrows; if all six entries match,
            ' the handler returns and the exception is ignored.
            If Not Me._ignoreStackTrace(i).Equals(buf) Then
                ' 例外
                Throw e.Exception
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the ignore list in frame order; because frames are compared in sequence, entries must
    ''' stay in this order and the repeated FromHbitmap entry requires two consecutive FromHbitmap
    ''' frames.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ' 対象(Winform/Presenter)
        ' メソッドフィルタリストだが本質的にはnsofwareWorksのClient.dllにてArgumentExceptionに
        ' 至るスタックトレース情報のほうがデファクト
        Me._ignoreStackTrace.Add("System.Drawing.Image.FromHbitmap") ' .Net 1.1 System.Drawing.Dll
        Me._ignoreStackTrace.Add("System.Drawing.Image.FromHbitmap") ' .Net 2.0 System.Drawing.Dll
        Me._ignoreStackTrace.Add("System.Drawing.Icon.ToBitmap") ' .Net 2.0 System.Drawing.Dll
        Me._ignoreStackTrace.Add("System.Windows.Forms.MdiControlStrip.GetTargetWindowIcon") ' .Net 2.0 System.Windows.Forms.Dll
        Me._ignoreStackTrace.Add("System.Windows.Forms.MdiControlStrip..ctor") ' .Net 2.0 System.Windows.Forms.Dll
        Me._ignoreStackTrace.Add("System.Windows.Forms.Form.UpdateMdiControlStrip") ' .Net 2.0 System.Windows.Forms.Dll

    End Sub

#Region " Event Handler "

    Private Sub ViewMenu_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewMenu.DropDownOpening
        ' Keeps the "show main panel" menu item in step with the toolbar button that
        ' MdiChildActivate enables or disables.
        Me.ShowMainPanelMenu.Enabled = Me.ShowDeviceListToolStripButton.Enabled
    End Sub

#End Region


End Class
End Namespace
