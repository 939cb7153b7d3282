Namespace UI.DeviceRegist.ImportFromPlugin
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportDeviceWizardPanel1
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportDeviceWizardPanel1))
        Me.lblDeviceList = New System.Windows.Forms.Label
        Me.lstDevice = New System.Windows.Forms.CheckedListBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblDeviceList
        '
        resources.ApplyResources(Me.lblDeviceList, "lblDeviceList")
        Me.lblDeviceList.Name = "lblDeviceList"
        '
        'lstDevice
        '
        Me.lstDevice.CheckOnClick = True
        resources.ApplyResources(Me.lstDevice, "lstDevice")
        Me.lstDevice.Name = "lstDevice"
        Me.ToolTip1.SetToolTip(Me.lstDevice, resources.GetString("lstDevice.ToolTip"))
        '
        'ImportDeviceWizardPanel1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lstDevice)
        Me.Controls.Add(Me.lblDeviceList)
        Me.Name = "ImportDeviceWizardPanel1"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDeviceList As System.Windows.Forms.Label
    Friend WithEvents lstDevice As System.Windows.Forms.CheckedListBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
