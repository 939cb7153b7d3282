Namespace UI.DeviceRegist
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FEditInfoPanel3
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FEditInfoPanel3))
        Me.pnlAdminPasswordSetting = New System.Windows.Forms.Panel
        Me.pnlAdminPassword = New System.Windows.Forms.Panel
        Me.txtOpenApiLoginName = New System.Windows.Forms.TextBox
        Me.lblUsername = New System.Windows.Forms.Label
        Me.txtOpenApiPassword = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtOpenApiPassword_Confirm = New System.Windows.Forms.TextBox
        Me.lblPasswordConfirm = New System.Windows.Forms.Label
        Me.chkIsOpenApiPasswordSaved = New System.Windows.Forms.CheckBox
        Me.lblModelName = New System.Windows.Forms.Label
        Me.txtOpenApiPort = New System.Windows.Forms.TextBox
        Me.lblOpenApiPort = New System.Windows.Forms.Label
        Me.txtOpenApiSslPort = New System.Windows.Forms.TextBox
        Me.lblOpenApiPortSsl = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.pnlAdminPasswordSetting.SuspendLayout()
        Me.pnlAdminPassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAdminPasswordSetting
        '
        Me.pnlAdminPasswordSetting.Controls.Add(Me.pnlAdminPassword)
        Me.pnlAdminPasswordSetting.Controls.Add(Me.chkIsOpenApiPasswordSaved)
        resources.ApplyResources(Me.pnlAdminPasswordSetting, "pnlAdminPasswordSetting")
        Me.pnlAdminPasswordSetting.Name = "pnlAdminPasswordSetting"
        '
        'pnlAdminPassword
        '
        Me.pnlAdminPassword.Controls.Add(Me.txtOpenApiLoginName)
        Me.pnlAdminPassword.Controls.Add(Me.lblUsername)
        Me.pnlAdminPassword.Controls.Add(Me.txtOpenApiPassword)
        Me.pnlAdminPassword.Controls.Add(Me.lblPassword)
        Me.pnlAdminPassword.Controls.Add(Me.txtOpenApiPassword_Confirm)
        Me.pnlAdminPassword.Controls.Add(Me.lblPasswordConfirm)
        resources.ApplyResources(Me.pnlAdminPassword, "pnlAdminPassword")
        Me.pnlAdminPassword.Name = "pnlAdminPassword"
        '
        'txtOpenApiLoginName
        '
        resources.ApplyResources(Me.txtOpenApiLoginName, "txtOpenApiLoginName")
        Me.txtOpenApiLoginName.Name = "txtOpenApiLoginName"
        Me.ToolTip1.SetToolTip(Me.txtOpenApiLoginName, resources.GetString("txtOpenApiLoginName.ToolTip"))
        '
        'lblUsername
        '
        resources.ApplyResources(Me.lblUsername, "lblUsername")
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Tag = ""
        '
        'txtOpenApiPassword
        '
        resources.ApplyResources(Me.txtOpenApiPassword, "txtOpenApiPassword")
        Me.txtOpenApiPassword.Name = "txtOpenApiPassword"
        Me.ToolTip1.SetToolTip(Me.txtOpenApiPassword, resources.GetString("txtOpenApiPassword.ToolTip"))
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Tag = ""
        '
        'txtOpenApiPassword_Confirm
        '
        resources.ApplyResources(Me.txtOpenApiPassword_Confirm, "txtOpenApiPassword_Confirm")
        Me.txtOpenApiPassword_Confirm.Name = "txtOpenApiPassword_Confirm"
        Me.ToolTip1.SetToolTip(Me.txtOpenApiPassword_Confirm, resources.GetString("txtOpenApiPassword_Confirm.ToolTip"))
        '
        'lblPasswordConfirm
        '
        resources.ApplyResources(Me.lblPasswordConfirm, "lblPasswordConfirm")
        Me.lblPasswordConfirm.Name = "lblPasswordConfirm"
        Me.lblPasswordConfirm.Tag = ""
        '
        'chkIsOpenApiPasswordSaved
        '
        resources.ApplyResources(Me.chkIsOpenApiPasswordSaved, "chkIsOpenApiPasswordSaved")
        Me.chkIsOpenApiPasswordSaved.Name = "chkIsOpenApiPasswordSaved"
        Me.ToolTip1.SetToolTip(Me.chkIsOpenApiPasswordSaved, resources.GetString("chkIsOpenApiPasswordSaved.ToolTip"))
        '
        'lblModelName
        '
        resources.ApplyResources(Me.lblModelName, "lblModelName")
        Me.lblModelName.Name = "lblModelName"
        Me.lblModelName.Tag = ""
        '
        'txtOpenApiPort
        '
        resources.ApplyResources(Me.txtOpenApiPort, "txtOpenApiPort")
        Me.txtOpenApiPort.Name = "txtOpenApiPort"
        Me.ToolTip1.SetToolTip(Me.txtOpenApiPort, resources.GetString("txtOpenApiPort.ToolTip"))
        '
        'lblOpenApiPort
        '
        resources.ApplyResources(Me.lblOpenApiPort, "lblOpenApiPort")
        Me.lblOpenApiPort.Name = "lblOpenApiPort"
        Me.lblOpenApiPort.Tag = ""
        '
        'txtOpenApiSslPort
        '
        resources.ApplyResources(Me.txtOpenApiSslPort, "txtOpenApiSslPort")
        Me.txtOpenApiSslPort.Name = "txtOpenApiSslPort"
        Me.ToolTip1.SetToolTip(Me.txtOpenApiSslPort, resources.GetString("txtOpenApiSslPort.ToolTip"))
        '
        'lblOpenApiPortSsl
        '
        resources.ApplyResources(Me.lblOpenApiPortSsl, "lblOpenApiPortSsl")
        Me.lblOpenApiPortSsl.Name = "lblOpenApiPortSsl"
        Me.lblOpenApiPortSsl.Tag = ""
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'FEditInfoPanel3
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtOpenApiSslPort)
        Me.Controls.Add(Me.lblOpenApiPortSsl)
        Me.Controls.Add(Me.pnlAdminPasswordSetting)
        Me.Controls.Add(Me.lblModelName)
        Me.Controls.Add(Me.txtOpenApiPort)
        Me.Controls.Add(Me.lblOpenApiPort)
        Me.Name = "FEditInfoPanel3"
        resources.ApplyResources(Me, "$this")
        Me.pnlAdminPasswordSetting.ResumeLayout(False)
        Me.pnlAdminPassword.ResumeLayout(False)
        Me.pnlAdminPassword.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlAdminPasswordSetting As System.Windows.Forms.Panel
    Friend WithEvents pnlAdminPassword As System.Windows.Forms.Panel
    Friend WithEvents txtOpenApiPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents txtOpenApiPassword_Confirm As System.Windows.Forms.TextBox
    Friend WithEvents lblPasswordConfirm As System.Windows.Forms.Label
    Friend WithEvents chkIsOpenApiPasswordSaved As System.Windows.Forms.CheckBox
    Friend WithEvents lblModelName As System.Windows.Forms.Label
    Friend WithEvents txtOpenApiPort As System.Windows.Forms.TextBox
    Friend WithEvents lblOpenApiPort As System.Windows.Forms.Label
    Friend WithEvents txtOpenApiSslPort As System.Windows.Forms.TextBox
    Friend WithEvents lblOpenApiPortSsl As System.Windows.Forms.Label
    Friend WithEvents txtOpenApiLoginName As System.Windows.Forms.TextBox
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
End Namespace
