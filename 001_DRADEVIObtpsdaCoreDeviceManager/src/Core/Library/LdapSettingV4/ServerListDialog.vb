Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher

Namespace Global.DRADEVIO.bt.psda.Core.Library.LdapSettingV4.UI

''' <summary>
''' LDAP サーバーの一覧 (サーバー名、ポート、検索ベース)。行を追加・編集・削除して OK で
''' アプリケーションコンテキストの "LdapServerList" (Count と Server0, Server1, ... の Bean) に書き、保存してプラグインに知らせる。
''' </summary>
Public Class ServerListDialog
    Inherits System.Windows.Forms.Form

    Public Const CONTEXT_KEY As String = "LdapServerList"
    ''' <summary>
    ''' This array sets the grid column order and the cell index used in btnOK_Click; reordering it
    ''' changes which cell is stored under which key.
    ''' </summary>
    Private Shared ReadOnly SERVER_KEYS As String() = {"HostName", "Port", "BaseDN"}

    Friend ServerGridView As New DataGridView
    Friend WithEvents btnOK As New Button
    Friend btnCancel As New Button

    Public Sub New()
        Me.Name = "ServerListDialog"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        ServerGridView.Name = "ServerGridView"
        For Each key As String In SERVER_KEYS
            ServerGridView.Columns.Add(New DataGridViewTextBoxColumn With {.Name = key, .Width = 160})
        Next
        btnOK.Name = "btnOK"
        btnCancel.Name = "btnCancel"
        ' Cancel closes the dialog through its DialogResult without touching the context, while
        ' btnOK has none, so its Click handler sets the result after saving.
        btnCancel.DialogResult = DialogResult.Cancel
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {ServerGridView, btnOK, btnCancel})
        CUIUtility.ApplyResources(Me)

        ' The list is read once while the dialog is built, so the grid shows the context as it was
        ' at that moment.
        Dim list As Bean = DeviceManager.MainModule.MyApp.AppContext.GetValueAsBean(CONTEXT_KEY)
        If list IsNot Nothing Then
            ' Servers are read as Server0 to Server(Count-1), the same layout that btnOK_Click
            ' writes.
            For i As Integer = 0 To list.GetValueAsInteger("Count") - 1
                Dim server As Bean = list.GetValueAsBean("Server" & i)
                ServerGridView.Rows.Add(server.GetValueAsString("HostName"), server.GetValueAsString("Port"), server.GetValueAsString("BaseDN"))
            Next
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim list As New Bean
        Dim count As Integer = 0
        For Each row As DataGridViewRow In ServerGridView.Rows
            ' The uncommitted new row and rows with an empty host name are dropped, and count
            ' advances only for kept rows, so the indices stay continuous: rows A, blank, B become
            ' Server0=A, Server1=B, Count=2.
            If row.IsNewRow OrElse String.IsNullOrEmpty(CStr(row.Cells(0).Value)) Then
                Continue For
            End If
            Dim server As New Bean
            For i As Integer = 0 To SERVER_KEYS.Length - 1
                ' Empty cells are stored as empty strings, and the port is kept as text.
                server.SetValue(SERVER_KEYS(i), If(CStr(row.Cells(i).Value), ""))
            Next
            list.SetValue("Server" & count, server)
            count += 1
        Next
        list.SetValue("Count", count)
        ' The whole list Bean is replaced, so servers deleted in the grid are removed from the
        ' context.
        DeviceManager.MainModule.MyApp.AppContext.SetValue(CONTEXT_KEY, list)
        ' The context is saved and the loaded plugins are re-initialized before the dialog closes.
        DeviceManager.MainModule.MyApp.NotifyChangeAppContext()
        Me.DialogResult = DialogResult.OK
    End Sub

End Class

End Namespace
