Namespace UI.AppOptionUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GeneralOptionDialogPanel1
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GeneralOptionDialogPanel1))
        Me.ShowOnlyTaskTrayCheckBox = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.UpdateDeviceListCheckBox = New System.Windows.Forms.CheckBox
        Me.UpdateDeviceListPanel = New System.Windows.Forms.Panel
        Me.UpdateIntervalComboBox = New System.Windows.Forms.ComboBox
        Me.UpdateIntervalLabel = New System.Windows.Forms.Label
        Me.UpdateDeviceListPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ShowOnlyTaskTrayCheckBox
        '
        resources.ApplyResources(Me.ShowOnlyTaskTrayCheckBox, "ShowOnlyTaskTrayCheckBox")
        Me.ShowOnlyTaskTrayCheckBox.Name = "ShowOnlyTaskTrayCheckBox"
        Me.ToolTip1.SetToolTip(Me.ShowOnlyTaskTrayCheckBox, resources.GetString("ShowOnlyTaskTrayCheckBox.ToolTip"))
        Me.ShowOnlyTaskTrayCheckBox.UseVisualStyleBackColor = True
        '
        'UpdateDeviceListCheckBox
        '
        resources.ApplyResources(Me.UpdateDeviceListCheckBox, "UpdateDeviceListCheckBox")
        Me.UpdateDeviceListCheckBox.Name = "UpdateDeviceListCheckBox"
        Me.ToolTip1.SetToolTip(Me.UpdateDeviceListCheckBox, resources.GetString("UpdateDeviceListCheckBox.ToolTip"))
        Me.UpdateDeviceListCheckBox.UseVisualStyleBackColor = True
        '
        'UpdateDeviceListPanel
        '
        Me.UpdateDeviceListPanel.Controls.Add(Me.UpdateIntervalComboBox)
        Me.UpdateDeviceListPanel.Controls.Add(Me.UpdateIntervalLabel)
        Me.UpdateDeviceListPanel.Controls.Add(Me.UpdateDeviceListCheckBox)
        resources.ApplyResources(Me.UpdateDeviceListPanel, "UpdateDeviceListPanel")
        Me.UpdateDeviceListPanel.Name = "UpdateDeviceListPanel"
        '
        'UpdateIntervalComboBox
        '
        resources.ApplyResources(Me.UpdateIntervalComboBox, "UpdateIntervalComboBox")
        Me.UpdateIntervalComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.UpdateIntervalComboBox.FormattingEnabled = True
        Me.UpdateIntervalComboBox.Items.AddRange(New Object() {resources.GetString("UpdateIntervalComboBox.Items"), resources.GetString("UpdateIntervalComboBox.Items1"), resources.GetString("UpdateIntervalComboBox.Items2"), resources.GetString("UpdateIntervalComboBox.Items3")})
        Me.UpdateIntervalComboBox.Name = "UpdateIntervalComboBox"
        '
        'UpdateIntervalLabel
        '
        resources.ApplyResources(Me.UpdateIntervalLabel, "UpdateIntervalLabel")
        Me.UpdateIntervalLabel.Name = "UpdateIntervalLabel"
        '
        'GeneralOptionDialogPanel1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.UpdateDeviceListPanel)
        Me.Controls.Add(Me.ShowOnlyTaskTrayCheckBox)
        Me.Name = "GeneralOptionDialogPanel1"
        resources.ApplyResources(Me, "$this")
        Me.UpdateDeviceListPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ShowOnlyTaskTrayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents UpdateDeviceListPanel As System.Windows.Forms.Panel
    Friend WithEvents UpdateIntervalComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents UpdateIntervalLabel As System.Windows.Forms.Label
    Friend WithEvents UpdateDeviceListCheckBox As System.Windows.Forms.CheckBox

End Class
End Namespace
