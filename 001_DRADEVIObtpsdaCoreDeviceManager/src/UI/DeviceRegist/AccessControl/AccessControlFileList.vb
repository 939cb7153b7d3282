Imports System.ComponentModel
Imports System.Xml.Linq
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher

Namespace UI.DeviceRegist.AccessControl

''' <summary>
''' アクセス制限ファイルの一覧: 機器ごとのホストアドレス、登録名、グループ、管理者パスワード。
''' 新規作成では登録デバイスから始まり、SetAccessLimitFile で既存のファイルを開く。
''' 一件ずつ AccessControlFileEdit で編集し、保存する。
''' ファイル形式: &lt;AccessControlList&gt; の下に一件ごとの &lt;Bean&gt; (Bean.ToXml)。
''' </summary>
Public Class AccessControlFileList
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SetAccessLimitFile rejects any file whose root element has a different name.
    ''' </summary>
    Public Const ROOT_ELEMENT As String = "AccessControlList"
    ''' <summary>ファイルに書くデバイス情報の項目</summary>
    Private Shared ReadOnly ENTRY_KEYS As String() = {"HostAddress", "RegistrationName", "GroupName", "ModelName", "sysName", "AdministratorPassword"}

    Friend EntryListView As New ListView
    Friend WithEvents btnAdd As New Button
    Friend WithEvents btnEdit As New Button
    Friend WithEvents btnDelete As New Button
    Friend WithEvents btnSave As New Button
    Friend btnClose As New Button

    ''' <summary>
    ''' Holds new Beans built by toEntry or read from a file, not the DeviceList Beans themselves.
    ''' </summary>
    Private m_EntryList As New List(Of Bean)
    ''' <summary>
    ''' An empty string means the list has not been saved yet. btnSave_Click then asks for a path,
    ''' and showEntries leaves the title alone.
    ''' </summary>
    Private m_FileName As String = ""

    Public Sub New()
        Me.Name = "AccessControlFileList"
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        EntryListView.Name = "EntryListView"
        EntryListView.View = View.Details
        EntryListView.FullRowSelect = True
        ' Keeps the selection visible while focus is on the buttons, which act on the selected
        ' rows.
        EntryListView.HideSelection = False
        EntryListView.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' Only four columns are shown. sysName and AdministratorPassword stay in each entry
        ' without being displayed.
        For Each col As String In New String() {"colHostAddress", "colRegistrationName", "colGroupName", "colModelName"}
            EntryListView.Columns.Add(New ColumnHeader With {.Name = col, .Width = 140})
        Next
        Dim buttons As Button() = {btnAdd, btnEdit, btnDelete, btnSave, btnClose}
        For Each b As Button In buttons
            b.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Next
        btnAdd.Name = "btnAdd" : btnEdit.Name = "btnEdit" : btnDelete.Name = "btnDelete" : btnSave.Name = "btnSave" : btnClose.Name = "btnClose"
        ' Closing does not check for unsaved changes.
        btnClose.DialogResult = DialogResult.Cancel
        Me.CancelButton = btnClose
        Me.Controls.Add(EntryListView)
        Me.Controls.AddRange(buttons)
        CUIUtility.ApplyResources(Me)

        ' A new list starts as one entry per registered device. SetAccessLimitFile replaces it
        ' entirely.
        For Each device As Bean In MainModule.MyApp.DeviceList
            m_EntryList.Add(toEntry(device))
        Next
        showEntries()
    End Sub

    ''' <summary>一件分の項目だけを写す</summary>
    Private Shared Function toEntry(ByVal device As Bean) As Bean
        Dim entry As New Bean
        For Each key As String In ENTRY_KEYS
            ' Each of the six keys is set even when the device lacks it, taking whatever GetValue
            ' returns.
            entry.SetValue(key, device.GetValue(key))
        Next
        Return entry
    End Function

    ''' <summary>
    ''' アクセス制限ファイルを読み込む。読めなければ DialogResult.No、読めれば OK。
    ''' </summary>
    Public Function SetAccessLimitFile(ByVal fileName As String) As DialogResult
        ' Parsing goes into a local list, so a failure leaves the current entries and file name
        ' unchanged.
        Dim list As New List(Of Bean)
        Try
            Dim root As XElement = XElement.Load(fileName)
            If root.Name.LocalName <> ROOT_ELEMENT Then
                Return DialogResult.No
            End If
            ' Only direct children named Bean are read, and others are ignored. A root with no
            ' children loads as an empty list.
            For Each e As XElement In root.Elements("Bean")
                list.Add(Bean.FromXml(e))
            Next
        Catch ex As Exception
            ' Any failure, such as a missing file, bad XML or a Bean that FromXml cannot parse,
            ' gives DialogResult.No.
            Return DialogResult.No
        End Try
        m_EntryList = list
        m_FileName = fileName
        showEntries()
        Return DialogResult.OK
    End Function

    ''' <summary>開いている (保存した) ファイル。新規で未保存なら ""。</summary>
    Public ReadOnly Property FileName() As String
        Get
            Return m_FileName
        End Get
    End Property

    Private Sub showEntries()
        EntryListView.Items.Clear()
        For Each entry As Bean In m_EntryList
            ' The string order matches the column order set in the constructor.
            EntryListView.Items.Add(New ListViewItem(New String() {entry.GetValueAsString("HostAddress"), entry.GetValueAsString("RegistrationName"), _
                                                                  entry.GetValueAsString("GroupName"), entry.GetValueAsString("ModelName")}))
        Next
        If m_FileName.Length > 0 Then
            ' The title becomes the file name followed by the resource title, for example
            ' "list.xml - <title>".
            Me.Text = String.Format("{0} - {1}", IO.Path.GetFileName(m_FileName), New ComponentResourceManager(GetType(AccessControlFileList)).GetString("$this.Text"))
        End If
    End Sub

    ''' <summary>一件を編集画面で編集する。OK なら True。</summary>
    Private Function editEntry(ByVal entry As Bean) As Boolean
        Using dialog As New AccessControlFileEdit
            ' Only a Boolean comes back, so the edit dialog must write its changes into this same
            ' Bean.
            dialog.TargetData = entry
            Return dialog.ShowDialog(Me) = DialogResult.OK
        End Using
    End Function

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        ' The new Bean joins the list only if the dialog returns OK.
        Dim entry As New Bean
        If editEntry(entry) Then
            m_EntryList.Add(entry)
            showEntries()
        End If
    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
        If EntryListView.SelectedIndices.Count = 0 Then
            Return
        End If
        ' The list view is rebuilt in m_EntryList order and is not sorted, so a row index is also
        ' a list index.
        Dim index As Integer = EntryListView.SelectedIndices(0)
        ' Editing a copy lets Cancel leave the stored entry unchanged. The copy replaces it only
        ' on OK.
        Dim entry As Bean = m_EntryList(index).Copy()
        If editEntry(entry) Then
            m_EntryList(index) = entry
            showEntries()
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        If EntryListView.SelectedIndices.Count = 0 OrElse _
           CommonUI.CMessageBox.ShowYesNoWarning(My.Resources.MESSAGE_CONFIRM_DELETESELECTEDDATA) <> DialogResult.Yes Then
            Return
        End If
        ' Indices are removed from highest to lowest so earlier removals do not shift later ones.
        ' With rows 1 and 3 selected, 3 is removed first, then 1. The view is not rebuilt until
        ' showEntries.
        For i As Integer = EntryListView.SelectedIndices.Count - 1 To 0 Step -1
            m_EntryList.RemoveAt(EntryListView.SelectedIndices(i))
        Next
        showEntries()
    End Sub

    ''' <summary>開いたファイルへ (新規なら保存先を選んで) 保存する</summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        ' Only the first save of a new list asks for a path. Later saves overwrite the same file
        ' without asking.
        If m_FileName.Length = 0 Then
            Using dialog As New SaveFileDialog
                dialog.Filter = New ComponentResourceManager(GetType(AccessControlFileList)).GetString("SaveFileFilter")
                ' Cancelling the file dialog keeps m_FileName empty and writes nothing.
                If dialog.ShowDialog(Me) <> DialogResult.OK Then
                    Return
                End If
                m_FileName = dialog.FileName
            End Using
        End If
        Save(m_FileName)
        ' Refreshing updates the title with the file name just saved.
        showEntries()
    End Sub

    ''' <summary>一覧をファイルに書く</summary>
    Friend Sub Save(ByVal fileName As String)
        Dim root As New XElement(ROOT_ELEMENT)
        For Each entry As Bean In m_EntryList
            ' Each entry becomes one child element, which SetAccessLimitFile reads back through
            ' Bean.FromXml.
            root.Add(entry.ToXml())
        Next
        root.Save(fileName)
        ' Saving also makes this path the current file, so later btnSave clicks write here.
        m_FileName = fileName
    End Sub

End Class

End Namespace
