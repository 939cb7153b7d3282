Namespace UI.DeviceRegist
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FEditInfoPanel4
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FEditInfoPanel4))
        Me.txtTcpSocketPort = New System.Windows.Forms.TextBox()
        Me.lblTcpSocketPort = New System.Windows.Forms.Label()
        Me.txtTcpSocketSslPort = New System.Windows.Forms.TextBox()
        Me.lblTcpSocketPortSSL = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'txtTcpSocketPort
        '
        resources.ApplyResources(Me.txtTcpSocketPort, "txtTcpSocketPort")
        Me.txtTcpSocketPort.Name = "txtTcpSocketPort"
        Me.ToolTip1.SetToolTip(Me.txtTcpSocketPort, resources.GetString("txtTcpSocketPort.ToolTip"))
        '
        'lblTcpSocketPort
        '
        resources.ApplyResources(Me.lblTcpSocketPort, "lblTcpSocketPort")
        Me.lblTcpSocketPort.Name = "lblTcpSocketPort"
        Me.lblTcpSocketPort.Tag = ""
        '
        'txtTcpSocketSslPort
        '
        resources.ApplyResources(Me.txtTcpSocketSslPort, "txtTcpSocketSslPort")
        Me.txtTcpSocketSslPort.Name = "txtTcpSocketSslPort"
        Me.ToolTip1.SetToolTip(Me.txtTcpSocketSslPort, resources.GetString("txtTcpSocketSslPort.ToolTip"))
        '
        'lblTcpSocketPortSSL
        '
        resources.ApplyResources(Me.lblTcpSocketPortSSL, "lblTcpSocketPortSSL")
        Me.lblTcpSocketPortSSL.Name = "lblTcpSocketPortSSL"
        Me.lblTcpSocketPortSSL.Tag = ""
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'FEditInfoPanel4
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtTcpSocketSslPort)
        Me.Controls.Add(Me.lblTcpSocketPortSSL)
        Me.Controls.Add(Me.txtTcpSocketPort)
        Me.Controls.Add(Me.lblTcpSocketPort)
        Me.Name = "FEditInfoPanel4"
        resources.ApplyResources(Me, "$this")
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTcpSocketPort As System.Windows.Forms.TextBox
    Friend WithEvents lblTcpSocketPort As System.Windows.Forms.Label
    Friend WithEvents txtTcpSocketSslPort As System.Windows.Forms.TextBox
    Friend WithEvents lblTcpSocketPortSSL As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
End Namespace
