Namespace UI.MDIMain
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDIMainForm
    Inherits System.Windows.Forms.Form

    'フォームが Dispose をオーバーライドしてコンポーネントの一覧をクリーンアップします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDIMainForm))
        Me.MainToolStrip = New System.Windows.Forms.ToolStrip()
        Me.ShowDeviceListToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.RegistDeviceToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.NetworkSetupToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileDeviceMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileDeviceImportMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileDeviceImportOldVersion = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileDeviceExportMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.FileExitMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeneralOptionMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeviceMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegistDeviceMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegistGroupMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.NetworkSetupMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.LdapServerSettingMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AccessLimitMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AccessLimitCreateMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.AccessLimitOpenMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.WindowsMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowMainPanelMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowAccessLogMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowLockTableMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileCascadeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileVerticalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TileHorizontalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpHelpMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpDeviceManagerMenu = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ExitNotifyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GotoNormalWindowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.MainToolStrip.SuspendLayout()
        Me.MenuStrip.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainToolStrip
        '
        Me.MainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowDeviceListToolStripButton, Me.ToolStripSeparator2, Me.RegistDeviceToolStripButton, Me.NetworkSetupToolStripButton})
        resources.ApplyResources(Me.MainToolStrip, "MainToolStrip")
        Me.MainToolStrip.Name = "MainToolStrip"
        '
        'ShowDeviceListToolStripButton
        '
        Me.ShowDeviceListToolStripButton.AutoToolTip = False
        resources.ApplyResources(Me.ShowDeviceListToolStripButton, "ShowDeviceListToolStripButton")
        Me.ShowDeviceListToolStripButton.Name = "ShowDeviceListToolStripButton"
        Me.ShowDeviceListToolStripButton.Tag = "DeviceList"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'RegistDeviceToolStripButton
        '
        Me.RegistDeviceToolStripButton.AutoToolTip = False
        resources.ApplyResources(Me.RegistDeviceToolStripButton, "RegistDeviceToolStripButton")
        Me.RegistDeviceToolStripButton.Name = "RegistDeviceToolStripButton"
        Me.RegistDeviceToolStripButton.Tag = "RegistDevice"
        '
        'NetworkSetupToolStripButton
        '
        Me.NetworkSetupToolStripButton.AutoToolTip = False
        resources.ApplyResources(Me.NetworkSetupToolStripButton, "NetworkSetupToolStripButton")
        Me.NetworkSetupToolStripButton.Name = "NetworkSetupToolStripButton"
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.ToolsMenu, Me.WindowsMenu, Me.HelpMenu})
        resources.ApplyResources(Me.MenuStrip, "MenuStrip")
        Me.MenuStrip.MdiWindowListItem = Me.WindowsMenu
        Me.MenuStrip.Name = "MenuStrip"
        Me.HelpProvider1.SetShowHelp(Me.MenuStrip, CType(resources.GetObject("MenuStrip.ShowHelp"), Boolean))
        Me.MenuStrip.ShowItemToolTips = True
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileDeviceMenu, Me.FileExitMenu})
        resources.ApplyResources(Me.FileMenu, "FileMenu")
        Me.FileMenu.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.FileMenu.MergeIndex = 0
        Me.FileMenu.Name = "FileMenu"
        '
        'FileDeviceMenu
        '
        Me.FileDeviceMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileDeviceImportMenu, Me.FileDeviceImportOldVersion, Me.FileDeviceExportMenu})
        Me.FileDeviceMenu.Name = "FileDeviceMenu"
        resources.ApplyResources(Me.FileDeviceMenu, "FileDeviceMenu")
        '
        'FileDeviceImportMenu
        '
        Me.FileDeviceImportMenu.Name = "FileDeviceImportMenu"
        resources.ApplyResources(Me.FileDeviceImportMenu, "FileDeviceImportMenu")
        '
        'FileDeviceImportOldVersion
        '
        Me.FileDeviceImportOldVersion.Name = "FileDeviceImportOldVersion"
        resources.ApplyResources(Me.FileDeviceImportOldVersion, "FileDeviceImportOldVersion")
        '
        'FileDeviceExportMenu
        '
        Me.FileDeviceExportMenu.Name = "FileDeviceExportMenu"
        resources.ApplyResources(Me.FileDeviceExportMenu, "FileDeviceExportMenu")
        '
        'FileExitMenu
        '
        Me.FileExitMenu.MergeIndex = 9999
        Me.FileExitMenu.Name = "FileExitMenu"
        resources.ApplyResources(Me.FileExitMenu, "FileExitMenu")
        '
        'ToolsMenu
        '
        Me.ToolsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem, Me.DeviceMenu, Me.LdapServerSettingMenu, Me.AccessLimitMenu})
        Me.ToolsMenu.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.ToolsMenu.MergeIndex = 30
        Me.ToolsMenu.Name = "ToolsMenu"
        resources.ApplyResources(Me.ToolsMenu, "ToolsMenu")
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GeneralOptionMenu})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        resources.ApplyResources(Me.OptionsToolStripMenuItem, "OptionsToolStripMenuItem")
        '
        'GeneralOptionMenu
        '
        Me.GeneralOptionMenu.Name = "GeneralOptionMenu"
        resources.ApplyResources(Me.GeneralOptionMenu, "GeneralOptionMenu")
        '
        'DeviceMenu
        '
        Me.DeviceMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RegistDeviceMenu, Me.RegistGroupMenu, Me.NetworkSetupMenu})
        Me.DeviceMenu.Name = "DeviceMenu"
        resources.ApplyResources(Me.DeviceMenu, "DeviceMenu")
        '
        'RegistDeviceMenu
        '
        Me.RegistDeviceMenu.Name = "RegistDeviceMenu"
        resources.ApplyResources(Me.RegistDeviceMenu, "RegistDeviceMenu")
        '
        'RegistGroupMenu
        '
        Me.RegistGroupMenu.Name = "RegistGroupMenu"
        resources.ApplyResources(Me.RegistGroupMenu, "RegistGroupMenu")
        '
        'NetworkSetupMenu
        '
        Me.NetworkSetupMenu.Name = "NetworkSetupMenu"
        resources.ApplyResources(Me.NetworkSetupMenu, "NetworkSetupMenu")
        '
        'LdapServerSettingMenu
        '
        Me.LdapServerSettingMenu.Name = "LdapServerSettingMenu"
        resources.ApplyResources(Me.LdapServerSettingMenu, "LdapServerSettingMenu")
        '
        'AccessLimitMenu
        '
        Me.AccessLimitMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AccessLimitCreateMenu, Me.AccessLimitOpenMenu})
        Me.AccessLimitMenu.Name = "AccessLimitMenu"
        resources.ApplyResources(Me.AccessLimitMenu, "AccessLimitMenu")
        '
        'AccessLimitCreateMenu
        '
        Me.AccessLimitCreateMenu.Name = "AccessLimitCreateMenu"
        resources.ApplyResources(Me.AccessLimitCreateMenu, "AccessLimitCreateMenu")
        '
        'AccessLimitOpenMenu
        '
        Me.AccessLimitOpenMenu.Name = "AccessLimitOpenMenu"
        resources.ApplyResources(Me.AccessLimitOpenMenu, "AccessLimitOpenMenu")
        '
        'WindowsMenu
        '
        Me.WindowsMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewMenu, Me.TileCascadeToolStripMenuItem, Me.TileVerticalToolStripMenuItem, Me.TileHorizontalToolStripMenuItem})
        Me.WindowsMenu.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.WindowsMenu.MergeIndex = 101
        Me.WindowsMenu.Name = "WindowsMenu"
        resources.ApplyResources(Me.WindowsMenu, "WindowsMenu")
        '
        'ViewMenu
        '
        Me.ViewMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowMainPanelMenu, Me.ShowAccessLogMenu, Me.ShowLockTableMenu})
        Me.ViewMenu.Name = "ViewMenu"
        resources.ApplyResources(Me.ViewMenu, "ViewMenu")
        '
        'ShowMainPanelMenu
        '
        Me.ShowMainPanelMenu.Name = "ShowMainPanelMenu"
        resources.ApplyResources(Me.ShowMainPanelMenu, "ShowMainPanelMenu")
        '
        'ShowAccessLogMenu
        '
        Me.ShowAccessLogMenu.Name = "ShowAccessLogMenu"
        resources.ApplyResources(Me.ShowAccessLogMenu, "ShowAccessLogMenu")
        '
        'ShowLockTableMenu
        '
        Me.ShowLockTableMenu.Name = "ShowLockTableMenu"
        resources.ApplyResources(Me.ShowLockTableMenu, "ShowLockTableMenu")
        '
        'TileCascadeToolStripMenuItem
        '
        Me.TileCascadeToolStripMenuItem.Name = "TileCascadeToolStripMenuItem"
        resources.ApplyResources(Me.TileCascadeToolStripMenuItem, "TileCascadeToolStripMenuItem")
        '
        'TileVerticalToolStripMenuItem
        '
        Me.TileVerticalToolStripMenuItem.Name = "TileVerticalToolStripMenuItem"
        resources.ApplyResources(Me.TileVerticalToolStripMenuItem, "TileVerticalToolStripMenuItem")
        '
        'TileHorizontalToolStripMenuItem
        '
        Me.TileHorizontalToolStripMenuItem.Name = "TileHorizontalToolStripMenuItem"
        resources.ApplyResources(Me.TileHorizontalToolStripMenuItem, "TileHorizontalToolStripMenuItem")
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpHelpMenu, Me.ToolStripSeparator8, Me.AboutToolStripMenuItem})
        Me.HelpMenu.MergeAction = System.Windows.Forms.MergeAction.Insert
        Me.HelpMenu.MergeIndex = 102
        Me.HelpMenu.Name = "HelpMenu"
        resources.ApplyResources(Me.HelpMenu, "HelpMenu")
        '
        'HelpHelpMenu
        '
        Me.HelpHelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpDeviceManagerMenu})
        Me.HelpHelpMenu.Name = "HelpHelpMenu"
        resources.ApplyResources(Me.HelpHelpMenu, "HelpHelpMenu")
        '
        'HelpDeviceManagerMenu
        '
        Me.HelpDeviceManagerMenu.Name = "HelpDeviceManagerMenu"
        resources.ApplyResources(Me.HelpDeviceManagerMenu, "HelpDeviceManagerMenu")
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        resources.ApplyResources(Me.AboutToolStripMenuItem, "AboutToolStripMenuItem")
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.NotifyIcon1, "NotifyIcon1")
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExitNotifyMenuItem, Me.GotoNormalWindowMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'ExitNotifyMenuItem
        '
        Me.ExitNotifyMenuItem.Name = "ExitNotifyMenuItem"
        resources.ApplyResources(Me.ExitNotifyMenuItem, "ExitNotifyMenuItem")
        '
        'GotoNormalWindowMenuItem
        '
        Me.GotoNormalWindowMenuItem.Name = "GotoNormalWindowMenuItem"
        resources.ApplyResources(Me.GotoNormalWindowMenuItem, "GotoNormalWindowMenuItem")
        '
        'MDIMainForm
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.MainToolStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.HelpProvider1.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.HelpProvider1.SetHelpNavigator(Me, CType(resources.GetObject("$this.HelpNavigator"), System.Windows.Forms.HelpNavigator))
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "MDIMainForm"
        Me.HelpProvider1.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.MainToolStrip.ResumeLayout(False)
        Me.MainToolStrip.PerformLayout()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents NetworkSetupToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowDeviceListToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RegistDeviceToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FileExitMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LdapServerSettingMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WindowsMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileVerticalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileHorizontalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpHelpMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ExitNotifyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GotoNormalWindowMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TileCascadeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents FileDeviceImportMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileDeviceExportMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileDeviceImportOldVersion As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpDeviceManagerMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccessLimitMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccessLimitCreateMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AccessLimitOpenMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeneralOptionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowMainPanelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowAccessLogMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeviceMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegistDeviceMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RegistGroupMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NetworkSetupMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowLockTableMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Public WithEvents FileMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Public WithEvents FileDeviceMenu As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
