Namespace UI.DeviceRegist.AccessControl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class AccessControlFileEdit
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents lnkHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents txtHostAddress As System.Windows.Forms.TextBox
    Friend WithEvents lblHostAddress As System.Windows.Forms.Label
    Friend WithEvents txtAdminPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblAdminPassword_Acs As System.Windows.Forms.Label
    Friend WithEvents txtAdminPassword_Confirm As System.Windows.Forms.TextBox
    Friend WithEvents lblAdminPasswordConfirm_Acs As System.Windows.Forms.Label
    Friend WithEvents cmbGroupName As System.Windows.Forms.ComboBox
    Friend WithEvents txtSysName_No As System.Windows.Forms.Label
    Friend WithEvents lbllblSysName As System.Windows.Forms.Label
    Friend WithEvents txtModelName_No As System.Windows.Forms.Label
    Friend WithEvents lblModelName As System.Windows.Forms.Label
    Friend WithEvents txtRegisterName As System.Windows.Forms.TextBox
    Friend WithEvents lblGroupName_Acs As System.Windows.Forms.Label
    Friend WithEvents lblRegistName_Acs As System.Windows.Forms.Label
    Public WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    '注意: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AccessControlFileEdit))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtHostAddress = New System.Windows.Forms.TextBox
        Me.cmbGroupName = New System.Windows.Forms.ComboBox
        Me.txtAdminPassword = New System.Windows.Forms.TextBox
        Me.txtAdminPassword_Confirm = New System.Windows.Forms.TextBox
        Me.txtRegisterName = New System.Windows.Forms.TextBox
        Me.lnkHelp = New System.Windows.Forms.LinkLabel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.lblHostAddress = New System.Windows.Forms.Label
        Me.lblAdminPassword_Acs = New System.Windows.Forms.Label
        Me.lblAdminPasswordConfirm_Acs = New System.Windows.Forms.Label
        Me.txtSysName_No = New System.Windows.Forms.Label
        Me.lbllblSysName = New System.Windows.Forms.Label
        Me.txtModelName_No = New System.Windows.Forms.Label
        Me.lblModelName = New System.Windows.Forms.Label
        Me.lblGroupName_Acs = New System.Windows.Forms.Label
        Me.lblRegistName_Acs = New System.Windows.Forms.Label
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.ToolTip1.SetToolTip(Me.btnOK, resources.GetString("btnOK.ToolTip"))
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.ToolTip1.SetToolTip(Me.btnCancel, resources.GetString("btnCancel.ToolTip"))
        '
        'txtHostAddress
        '
        resources.ApplyResources(Me.txtHostAddress, "txtHostAddress")
        Me.txtHostAddress.Name = "txtHostAddress"
        Me.ToolTip1.SetToolTip(Me.txtHostAddress, resources.GetString("txtHostAddress.ToolTip"))
        '
        'cmbGroupName
        '
        Me.cmbGroupName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbGroupName, "cmbGroupName")
        Me.cmbGroupName.Name = "cmbGroupName"
        Me.ToolTip1.SetToolTip(Me.cmbGroupName, resources.GetString("cmbGroupName.ToolTip"))
        '
        'txtAdminPassword
        '
        resources.ApplyResources(Me.txtAdminPassword, "txtAdminPassword")
        Me.txtAdminPassword.Name = "txtAdminPassword"
        Me.ToolTip1.SetToolTip(Me.txtAdminPassword, resources.GetString("txtAdminPassword.ToolTip"))
        '
        'txtAdminPassword_Confirm
        '
        resources.ApplyResources(Me.txtAdminPassword_Confirm, "txtAdminPassword_Confirm")
        Me.txtAdminPassword_Confirm.Name = "txtAdminPassword_Confirm"
        Me.ToolTip1.SetToolTip(Me.txtAdminPassword_Confirm, resources.GetString("txtAdminPassword_Confirm.ToolTip"))
        '
        'txtRegisterName
        '
        resources.ApplyResources(Me.txtRegisterName, "txtRegisterName")
        Me.txtRegisterName.Name = "txtRegisterName"
        Me.ToolTip1.SetToolTip(Me.txtRegisterName, resources.GetString("txtRegisterName.ToolTip"))
        '
        'lnkHelp
        '
        Me.lnkHelp.BackColor = System.Drawing.Color.Transparent
        Me.lnkHelp.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        resources.ApplyResources(Me.lnkHelp, "lnkHelp")
        Me.lnkHelp.Name = "lnkHelp"
        CType(Me.lnkHelp, System.Windows.Forms.Label).TabStop = True
        Me.lnkHelp.Tag = "02611"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnOK)
        Me.Panel2.Controls.Add(Me.btnCancel)
        Me.Panel2.Controls.Add(Me.lnkHelp)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'lblHostAddress
        '
        resources.ApplyResources(Me.lblHostAddress, "lblHostAddress")
        Me.lblHostAddress.Name = "lblHostAddress"
        Me.HelpProvider1.SetShowHelp(Me.lblHostAddress, CType(resources.GetObject("lblHostAddress.ShowHelp"), Boolean))
        Me.lblHostAddress.Tag = ""
        '
        'lblAdminPassword_Acs
        '
        resources.ApplyResources(Me.lblAdminPassword_Acs, "lblAdminPassword_Acs")
        Me.lblAdminPassword_Acs.Name = "lblAdminPassword_Acs"
        Me.lblAdminPassword_Acs.Tag = ""
        '
        'lblAdminPasswordConfirm_Acs
        '
        resources.ApplyResources(Me.lblAdminPasswordConfirm_Acs, "lblAdminPasswordConfirm_Acs")
        Me.lblAdminPasswordConfirm_Acs.Name = "lblAdminPasswordConfirm_Acs"
        Me.lblAdminPasswordConfirm_Acs.Tag = ""
        '
        'txtSysName_No
        '
        Me.txtSysName_No.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.txtSysName_No, "txtSysName_No")
        Me.txtSysName_No.Name = "txtSysName_No"
        Me.txtSysName_No.UseMnemonic = False
        '
        'lbllblSysName
        '
        resources.ApplyResources(Me.lbllblSysName, "lbllblSysName")
        Me.lbllblSysName.Name = "lbllblSysName"
        Me.lbllblSysName.Tag = ""
        '
        'txtModelName_No
        '
        Me.txtModelName_No.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.txtModelName_No, "txtModelName_No")
        Me.txtModelName_No.Name = "txtModelName_No"
        Me.txtModelName_No.UseMnemonic = False
        '
        'lblModelName
        '
        resources.ApplyResources(Me.lblModelName, "lblModelName")
        Me.lblModelName.Name = "lblModelName"
        Me.lblModelName.Tag = ""
        '
        'lblGroupName_Acs
        '
        resources.ApplyResources(Me.lblGroupName_Acs, "lblGroupName_Acs")
        Me.lblGroupName_Acs.Name = "lblGroupName_Acs"
        Me.lblGroupName_Acs.Tag = ""
        '
        'lblRegistName_Acs
        '
        resources.ApplyResources(Me.lblRegistName_Acs, "lblRegistName_Acs")
        Me.lblRegistName_Acs.Name = "lblRegistName_Acs"
        Me.lblRegistName_Acs.Tag = ""
        '
        'AccessControlFileEdit
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.txtAdminPassword)
        Me.Controls.Add(Me.lblAdminPassword_Acs)
        Me.Controls.Add(Me.txtAdminPassword_Confirm)
        Me.Controls.Add(Me.txtHostAddress)
        Me.Controls.Add(Me.lblAdminPasswordConfirm_Acs)
        Me.Controls.Add(Me.lblHostAddress)
        Me.Controls.Add(Me.cmbGroupName)
        Me.Controls.Add(Me.txtSysName_No)
        Me.Controls.Add(Me.lbllblSysName)
        Me.Controls.Add(Me.txtModelName_No)
        Me.Controls.Add(Me.lblModelName)
        Me.Controls.Add(Me.txtRegisterName)
        Me.Controls.Add(Me.lblGroupName_Acs)
        Me.Controls.Add(Me.lblRegistName_Acs)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpProvider1.SetHelpKeyword(Me, resources.GetString("$this.HelpKeyword"))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AccessControlFileEdit"
        Me.HelpProvider1.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.ShowInTaskbar = False
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
