Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher

Namespace UI.AppOptionUI

''' <summary>
''' オプション画面: 各ページ (IOptionPanel) をタブに載せる。
''' 表示されたページはコンテキストの値を表示し、OK で各ページの入力をコンテキストへ書く。
''' キャンセルでは何も書かず、ページが直接変えた画面保護設定もコンテキストから読み直して元に戻す。
''' </summary>
Public Class GeneralOptionDialog
    Inherits System.Windows.Forms.Form

    Friend OptionTabControl As New TabControl
    Friend WithEvents btnOK As New Button
    Friend btnCancel As New Button
    ''' <summary>
    ''' btnOK_Click walks the pages in the order addPage registered them.
    ''' </summary>
    Private m_Panels As New List(Of IOptionPanel)

    Public Sub New()
        Me.Name = "GeneralOptionDialog"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        OptionTabControl.Name = "OptionTabControl"
        btnOK.Name = "btnOK"
        btnCancel.Name = "btnCancel"
        ' Only Cancel carries a DialogResult. The OK button closes the form only when btnOK_Click
        ' sets DialogResult after every page succeeds.
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {OptionTabControl, btnOK, btnCancel})
        addPage("PageGeneral", New GeneralOptionDialogPanel1)
        addPage("PagePasswordLock", New GeneralOptionDialogPanel2)
        CUIUtility.ApplyResources(Me)
    End Sub

    ''' <summary>ページを追加する。ページは表示されたとき (Load の後) にコンテキストの値を表示する。</summary>
    Private Sub addPage(ByVal name As String, ByVal panel As UserControl)
        Dim page As New TabPage With {.Name = name}
        panel.Dock = DockStyle.Fill
        page.Controls.Add(panel)
        OptionTabControl.TabPages.Add(page)
        ' The cast throws InvalidCastException if the panel does not implement IOptionPanel, so
        ' every page passed here must implement it.
        Dim optionPanel As IOptionPanel = CType(panel, IOptionPanel)
        m_Panels.Add(optionPanel)
        ' UserControl raises Load just before the panel first becomes visible, so a page reads the
        ' context when it is first shown, not when the dialog is built.
        AddHandler panel.Load, Sub() optionPanel.UpdateUI(MainModule.MyApp.AppContext)
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' The loop stops at the first page that fails. Pages earlier in the list have already
        ' written to the context by then.
        For Each panel As IOptionPanel In m_Panels
            If Not panel.UpdateData(MainModule.MyApp.AppContext) Then
                MessageBox.Show(Me, panel.GetErrorMessage(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If panel.GetErrorControl() IsNot Nothing Then
                    panel.GetErrorControl().Focus()
                End If
                Return
            End If
        Next
        ' Setting DialogResult closes the modal dialog.
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Any close other than OK (Cancel, Esc or the close box) reloads the auto-protect setting
        ' from the context. This undoes changes a page applied directly.
        If Me.DialogResult <> DialogResult.OK Then
            MainModule.MyApp.ReloadAutoProtectSetting()
        End If
        MyBase.OnFormClosed(e)
    End Sub

End Class

End Namespace
