' Lists the registered device groups in a grid and lets the user append, edit, delete and mark one
' group as the default, with a context menu mirroring the buttons. The group collection is read
' from MyApp at load into m_GroupList, and the grid is rebuilt from it by updateList, with each
' row's Tag holding its CRegistGroup so that handlers work on the data object behind the selected
' rows. After each action, updateButtonEnableDisable recomputes which buttons and menu items are
' enabled from the selection and the row count. The OK button assigns m_GroupList back to MyApp.
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppOption.RegistGroup

Namespace UI.DeviceRegist.DeviceGroup
Public Class RegistGroupListForm
    ''' <summary>
    ''' 設定データを保持するインスタンス
    ''' </summary>
    ''' <remarks></remarks>
    Private m_GroupList As CRegistGroupList

    ''' <summary>
    ''' カウンタのフォーマット
    ''' </summary>
    ''' <remarks></remarks>
    Private COUNT_LABEL As String = My.Resources.COMMON_COUNTLABEL

    ''' <summary>
    ''' 表示可能なグループの最大数
    ''' </summary>
    Private Const GROUP_MAX_COUNT As Integer = 100

    ''' <summary>
    ''' Column widths are set by index, so they depend on Number being added before GroupName.
    ''' </summary>
    Private Sub initListHeader()
        ' 行ヘッダー
        ' ※Rowsの後ろの[]はコードによって追加していく必要がある
        '   引数に列名を指定する時はコード中でユニークな値として任意(内部でしか使われない)しているが、カラムヘッダーに表示される文字列ではない点に注意

        '# グループ番号
        GroupList.Columns.Add("Number", My.Resources.DEVICE_ITEMNAME_NUMBER2)
        '　グループ名
        GroupList.Columns.Add("GroupName", My.Resources.DEVICE_ITEMNAME_GROUPNAME)

        ' 列幅
        GroupList.Columns(0).Width = 50
        GroupList.Columns(1).Width = 300

    End Sub

    ''' <summary>
    ''' The grid is cleared and refilled from the collection's enumeration order, so any selection
    ''' is lost and callers must reselect afterwards.
    ''' </summary>
    Private Sub updateList()
        ' 列数
        ' 1:グループ番号
        ' 2:グループ名
        Dim ary(1) As Object
        Dim rowIndex As Integer = 0

        GroupList.SuspendLayout()

        GroupList.Rows.Clear()
        ' Starts at the default 0 and is incremented before use, so rows are numbered from 1.
        Dim i As Integer

        'リストの更新
        For Each e As CRegistGroup In m_GroupList
            i = i + 1
            ary(0) = i

            ' デフォルト設定を示す*を追加
            If e.IsDefault = True Then
                ' For example, a default group named Lab is shown as "Lab (*)".
                ary(1) = String.Format("{0} (*)", e.GroupName)
            Else
                ary(1) = e.GroupName
            End If

            rowIndex = GroupList.Rows.Add(ary)
            ' The Tag links the row to its data object, which edit, delete, set default and
            ' isSelectedDefault read back.
            GroupList.Rows(rowIndex).Tag = e
            GroupList.Rows(rowIndex).Selected = False
        Next

        ' 件数表示を更新
        lblCount.Text = String.Format(COUNT_LABEL, m_GroupList.Count)

        GroupList.ResumeLayout()

    End Sub

    ''' <summary>
    ''' フォームロード処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RegistGroupListForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Utility.UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)

        Utility.UIUtility.CCommonUI.InitLabel(New Control() {lblGroupListHeader}, New Control() {})

        '各コンポーネントの文字列をセットする。
        AppendMenuItem.Text = btnAppend.Text
        EditMenuItem.Text = btnEdit.Text
        DeleteMenuItem.Text = btnDelete.Text


        ' 設定データをキャッシュしておく
        m_GroupList = MyApp.RegistGroupList

        ' 一覧のヘッダー設定
        initListHeader()

        ' List表示処理
        updateList()

        ' 最初のグループをデフォルト選択
        If GroupList.Rows.Count > 0 Then
            ' Selecting the first row before the button update lets Edit and Delete start enabled
            ' when any group exists.
            GroupList.Rows(0).Selected = True
        End If

        ' ボタン制御
        updateButtonEnableDisable()
    End Sub

    ''' <summary>
    ''' OKボタンがクリックされたときの処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnOK.Click
        ' 設定値を保存する
        MyApp.RegistGroupList = m_GroupList
    End Sub

#Region "Append"
    ''' <summary>
    ''' Appendボタンがクリックされたときの処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnAppend.Click

        Dim editForm As New FEditGroup
        ' The new group starts with the resource's default name and goes into the collection only
        ' if the dialog returns OK.
        Dim grp As New CRegistGroup
        grp.GroupName = My.Resources.COMMON_LABEL_DEFAULT_GROUPNAME
        editForm.RegistGroup = grp

        If editForm.ShowDialog(Me) = DialogResult.OK Then
            ' リストに追加する
            m_GroupList.Add(editForm.RegistGroup)
            m_GroupList.Save()

            ' 画面リストに反映
            updateList()

            ' 追加されたものを選択状態にする
            Dim index As Integer
            ' Picks the last grid row and makes it current so it scrolls into view.
            index = GroupList.Rows.Count - 1
            GroupList.Rows(index).Selected = True
            Me.GroupList.CurrentCell = GroupList.Rows(index).Cells(0)
        End If

        ' ボタンの活性化制御
        updateButtonEnableDisable()
    End Sub
#End Region

#Region "Edit"

    ''' <summary>
    ''' Editボタンがクリックされたときの処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnEdit.Click

        ' 選択されていない場合はなにもしない
        If GroupList.SelectedRows.Count = 0 Then
            Return
        End If

        ' 選択された行インデックスを取得
        Dim index As Integer
        index = GroupList.SelectedRows(0).Index

        ' Guards against a negative index, with the count check above covering an empty selection.
        If index < 0 Then
            Return
        End If

        Dim editForm As New FEditGroup
        ' 編集対象をコピーして渡す
        Dim g As CRegistGroup = CType(GroupList.SelectedRows(0).Tag, CRegistGroup)
        ' The dialog edits a copy, so Cancel leaves the listed group untouched.
        editForm.RegistGroup = g.Copy

        If editForm.ShowDialog(Me) = DialogResult.OK Then
            ' Only GroupName is copied back from the dialog result, so IsDefault and any other
            ' fields on the original are kept.
            CType(GroupList.SelectedRows(0).Tag, CRegistGroup).GroupName = editForm.RegistGroup.GroupName
            m_GroupList.Save()
            ' The cell is updated directly instead of rebuilding the grid, which keeps the current
            ' selection; the default marker is reapplied here.
            If g.IsDefault = True Then
                GroupList.SelectedRows(0).Cells(1).Value = String.Format("{0} (*)", editForm.RegistGroup.GroupName)
            Else
                GroupList.SelectedRows(0).Cells(1).Value = editForm.RegistGroup.GroupName
            End If
        End If

        ' ボタンの活性化制御
        updateButtonEnableDisable()
    End Sub

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deleteボタンがクリックされた時の処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnDelete.Click

        ' 選択されていない場合はなにもしない
        If GroupList.SelectedRows.Count = 0 Then
            Return
        End If

        ' 選択された行インデックスを取得
        Dim index As Integer
        index = GroupList.SelectedRows(0).Index

        If index < 0 Then
            Return
        End If

        ' 削除すべきか確認する
        If MessageBox.Show(My.Resources.MESSAGE_CONFIRM_DELETESELECTEDDATA, _
                           Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return
        End If

        Dim row As DataGridViewRow
        Dim g As CRegistGroup
        ' Each selected row is removed from both the grid and the collection, using the row's Tag
        ' to find the data object.
        For Each row In GroupList.SelectedRows
            ' 削除項目のデータオブジェクトを取得
            g = CType(row.Tag, CRegistGroup)
            ' 一覧から削除する
            GroupList.Rows.Remove(row)
            ' データ一覧から削除する
            m_GroupList.Remove(g)
        Next

        ' ボタンの活性化制御
        updateButtonEnableDisable()
    End Sub

#End Region

    ''' <summary>
    ''' The rules below combine: for example, two selected rows with one of them default disable
    ''' Edit, Delete and Set Default, while 100 rows disable Append whatever is selected.
    ''' </summary>
    Private Sub updateButtonEnableDisable()
        ' 選択状態と件数上限によって、各ボタンの有効化・無効化を行う
        Dim appendBtn As Boolean = True
        Dim editBtn As Boolean = True
        Dim deleteBtn As Boolean = True
        Dim defaultBtn As Boolean = True

        'リストが選択されていない
        If GroupList.SelectedRows.Count = 0 Then
            '「Edit」「Delete」「Set Default」は常に無効にする
            editBtn = False
            deleteBtn = False
            defaultBtn = False
        ElseIf isSelectedDefault() Then
            ' デフォルトが選択されている場合は、それの削除・デフォルト無効化は不許可
            deleteBtn = False
            defaultBtn = False
        End If

        '複数選択されている場合はEdit、Set Defaultを不許可
        If GroupList.SelectedRows.Count > 1 Then
            editBtn = False
            defaultBtn = False
        End If

        ' 件数上限に達している場合は、Append無効
        If GroupList.Rows.Count >= GROUP_MAX_COUNT Then
            ' これ以上追加できない
            appendBtn = False
        End If

        btnAppend.Enabled = appendBtn
        btnEdit.Enabled = editBtn
        btnDelete.Enabled = deleteBtn
        btnSetDefault.Enabled = defaultBtn

        '件数表示更新
        lblCount.Text = String.Format(COUNT_LABEL, m_GroupList.Count)

        ' メニュー項目のボタン連動
        menuItemEnable()
    End Sub

    ''' <summary>
    ''' Returns True if any selected row's group is the default, checking every row in a
    ''' multi-selection.
    ''' </summary>
    Private Function isSelectedDefault() As Boolean
        Dim row As DataGridViewRow
        Dim g As CRegistGroup
        For Each row In GroupList.SelectedRows
            ' 選択項目のデータオブジェクトを取得
            g = CType(row.Tag, CRegistGroup)
            If g.IsDefault = True Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub GroupList_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
        Handles GroupList.CellDoubleClick
        ' Editボタンと同じ動作をする
        If e.RowIndex >= 0 Then
            btnEdit.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Right-clicking inside an existing selection keeps it, so the context menu can act on all
    ''' selected rows; right-clicking elsewhere reduces the selection to the clicked cell.
    ''' </summary>
    Private Sub GroupList_CellMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GroupList.CellMouseDown
        'リスト上にあるメニューがすでに選択されているかを判定
        If e.Button = MouseButtons.Right Then
            If e.ColumnIndex >= 0 And e.RowIndex >= 0 Then

                Dim cell As DataGridViewCell = GroupList.Item(e.ColumnIndex, e.RowIndex)
                Dim row As DataGridViewRow = GroupList.Rows(e.RowIndex)

                GroupList.SuspendLayout()
                If GroupList.SelectedRows.Contains(row) Then
                    '選択状態であればなにもしない
                Else
                    'セルの選択を解除し、右クリックされたセルのみ選択する
                    GroupList.ClearSelection()
                    ' After ClearSelection the cell is unselected, so this always selects it.
                    cell.Selected = Not cell.Selected
                End If
                GroupList.ResumeLayout()

            End If
        End If
    End Sub

    Private Sub GroupList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupList.DoubleClick
    End Sub

    Private Sub GroupList_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupList.KeyUp
        ' 方向キー、TAB操作などの時にも状態を更新するため
        updateButtonEnableDisable()
    End Sub

    Private Sub GroupList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GroupList.MouseUp
        ' マウス操作で選択が変わった時にも状態を更新するため
        updateButtonEnableDisable()
    End Sub

    Private Sub btnSetDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnSetDefault.Click
        ' 1件だけ選択されている場合以外はなにもしない
        If GroupList.SelectedRows.Count <> 1 Then
            Return
        End If

        ' 選択された行インデックスを取得
        Dim index As Integer
        ' Saved before updateList clears the selection; the row count and order do not change
        ' here, so the index still points at the same group afterwards.
        index = GroupList.SelectedRows(0).Index

        ' グループの設定をすべてデフォルトからはずす
        Dim g As CRegistGroup
        ' Clearing every flag first keeps at most one group marked as default.
        For Each g In m_GroupList
            g.IsDefault = False
        Next

        ' 選択されたものをデフォルトにする
        g = CType(GroupList.SelectedRows(0).Tag, CRegistGroup)
        g.IsDefault = True

        'リストの更新
        updateList()

        ' 選択されていた行を再度選択
        GroupList.Rows(index).Selected = True
        Me.GroupList.CurrentCell = GroupList.Rows(index).Cells(0)

        ' ボタンの活性化制御を行う
        updateButtonEnableDisable()
    End Sub

    '#メニュー用の関数
#Region "Menu(Append,Edit,Delete)"

    ''' <summary>
    ''' The menu handlers go through PerformClick so they run the same checks as the buttons.
    ''' </summary>
    Private Sub AppendMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AppendMenuItem.Click
        btnAppend.PerformClick()
    End Sub

    Private Sub EditMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditMenuItem.Click
        btnEdit.PerformClick()
    End Sub

    Private Sub DeleteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMenuItem.Click
        btnDelete.PerformClick()
    End Sub

    Private Sub menuItemEnable()

        AppendMenuItem.Enabled = btnAppend.Enabled
        EditMenuItem.Enabled = btnEdit.Enabled
        DeleteMenuItem.Enabled = btnDelete.Enabled

    End Sub
#End Region

End Class
End Namespace
