Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher

Namespace ForDebug

''' <summary>
''' デバッグ用: デバイスの排他 (デバイスビジー) の表。登録デバイスごとにロック中かどうかを表示する。
''' MDI 子画面として MDIMainForm の排他マネージャーを読む。
''' </summary>
Public Class EditLockView
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnReload As New Button
    Friend LockListView As New ListView

    Public Sub New()
        Me.Name = "EditLockView"
        btnReload.Name = "btnReload"
        btnReload.Dock = DockStyle.Top
        LockListView.Name = "LockListView"
        LockListView.Dock = DockStyle.Fill
        LockListView.View = View.Details
        For Each col As String In New String() {"colKey", "colRegistrationName", "colHostAddress", "colLocked"}
            LockListView.Columns.Add(New ColumnHeader With {.Name = col, .Width = 150})
        Next
        ' As in DebugWindow, the Fill list view is added before the Top button so that docking
        ' leaves the button its own strip.
        Me.Controls.Add(LockListView)
        Me.Controls.Add(btnReload)
        CUIUtility.ApplyResources(Me)
    End Sub

    ''' <summary>
    ''' The caller sets MdiParent after construction, so the first reload waits for OnLoad, when the
    ''' parent is available.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        btnReload_Click(Nothing, Nothing)
    End Sub

    ''' <summary>どの JobID からも編集できないデバイスはロック中</summary>
    Private Sub btnReload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReload.Click
        ' This form must be an MDI child of MDIMainForm; without such a parent, this line throws.
        Dim lockManager As AppUtility.CDeviceLockManager = CType(Me.MdiParent, UI.MDIMain.MDIMainForm).DeviceLockManager
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(EditLockView))
        LockListView.Items.Clear()
        For Each device As Bean In MainModule.MyApp.DeviceList
            Dim key As String = device.GetValueAsString("Key")
            ' CanEdit with an empty JobID is False only when some JobID holds the key; the Locked
            ' and Unlocked labels come from this form's resources.
            LockListView.Items.Add(New ListViewItem(New String() {key, device.GetValueAsString("RegistrationName"), device.GetValueAsString("HostAddress"), _
                                                                 resources.GetString(If(lockManager.CanEdit(String.Empty, key), "Unlocked", "Locked"))}))
        Next
    End Sub

End Class

End Namespace
