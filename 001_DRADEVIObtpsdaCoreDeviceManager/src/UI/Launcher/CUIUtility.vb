Imports System.ComponentModel
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass

Namespace UI.Launcher

''' <summary>
''' プラグインのアクション、拡張、ヘルプからメニュー項目を作る。画面の .resx の適用。
''' </summary>
Public Class CUIUtility

    ''' <summary>アクションの項目 (Tag = アクション、アイコンがあれば画像)</summary>
    Public Shared Function CreateMenuItem(ByVal action As CAction, ByVal iconPath As String, ByVal accIndex As Integer) As ToolStripMenuItem
        ' Tag holds the action itself, so a click handler can get the CAction back from the item.
        Dim item As ToolStripMenuItem = newItem(action.name, accIndex, action)
        Try
            ' File.Exists is False for a missing or empty path, so such actions get a text-only
            ' item.
            If IO.File.Exists(iconPath) Then
                item.Image = New Icon(iconPath).ToBitmap()
            End If
        Catch ex As Exception
            'アイコンが読めなければ文字だけ
        End Try
        Return item
    End Function

    ''' <summary>拡張の項目 (Tag = 拡張)</summary>
    Public Shared Function CreateMenuItem(ByVal ext As CExtension, ByVal accIndex As Integer) As ToolStripMenuItem
        Return newItem(ext.name, accIndex, ext)
    End Function

    ''' <summary>ヘルプの項目 (Tag = ヘルプファイルのパス)</summary>
    Public Shared Function CreateMenuItem(ByVal help As CHelp, ByVal accIndex As Integer) As ToolStripMenuItem
        Return newItem(help.name, accIndex, help.FilePath)
    End Function

    ''' <summary>名前の後ろにアクセスキー (1-9, A-Z) を付ける</summary>
    Private Shared Function newItem(ByVal name As String, ByVal accIndex As Integer, ByVal tag As Object) As ToolStripMenuItem
        Dim item As New ToolStripMenuItem(name)
        ' The key string has 35 characters: index 0 gives "1", 8 gives "9", 9 gives "A" and 34
        ' gives "Z". For example, "Print" at index 10 becomes "Print(&B)", and from index 35 on
        ' the plain name is kept.
        If accIndex < 35 Then
            item.Text = String.Format("{0}(&{1})", name, "123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ".Chars(accIndex))
        End If
        item.Tag = tag
        Return item
    End Function

    ''' <summary>
    ''' 画面の .resx (Text, Location, Size...) を画面と、Name の付いた子コントロール、ツールバー項目、列に適用する
    ''' </summary>
    Public Shared Sub ApplyResources(ByVal target As Control)
        ' Resources are looked up by the target's own type, so each form reads its own .resx.
        Dim resources As New ComponentResourceManager(target.GetType())
        '画面の大きさを先に決めてから子コントロールを置く (Anchor の距離が正しくなる)
        resources.ApplyResources(target, "$this")
        ' Children are handled only after the form itself, as the existing note requires.
        applyTo(resources, target)
    End Sub

    Private Shared Sub applyTo(ByVal resources As ComponentResourceManager, ByVal parent As Control)
        For Each c As Control In parent.Controls
            ' Each control's entries are found by its Name; a control with no matching entries is
            ' left as it is.
            resources.ApplyResources(c, c.Name)
            ' ToolStrip items and ListView or DataGridView columns are not in Controls, so they
            ' are reached here through their own collections.
            If TypeOf c Is ToolStrip Then
                For Each item As ToolStripItem In CType(c, ToolStrip).Items
                    resources.ApplyResources(item, item.Name)
                Next
            ElseIf TypeOf c Is ListView Then
                For Each column As ColumnHeader In CType(c, ListView).Columns
                    resources.ApplyResources(column, column.Name)
                Next
            ElseIf TypeOf c Is DataGridView Then
                For Each column As DataGridViewColumn In CType(c, DataGridView).Columns
                    resources.ApplyResources(column, column.Name)
                Next
            End If
            ' The recursion reaches controls inside panels and other containers at any depth.
            applyTo(resources, c)
        Next
    End Sub

End Class

End Namespace
