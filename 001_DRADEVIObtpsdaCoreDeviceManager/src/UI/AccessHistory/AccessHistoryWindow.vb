Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.plugin.loader.proxyclass
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher
Imports DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent

Namespace UI.AccessHistory

''' <summary>
''' アクセス履歴: プラグインの処理が機器アクセスを始めた/終えた記録 (日時、プラグイン、処理、開始/終了)。
''' 記録は CoreDocumentFolder の AccessHistory.log (一行一件、タブ区切り) に追記する。
''' </summary>
Public Class AccessHistoryWindow
    Inherits System.Windows.Forms.Form

    Public Const HISTORY_FILE As String = "AccessHistory.log"

    ''' <summary>記録が追加された (開いている画面に一行足す)</summary>
    Private Shared Event HistoryAdded(ByVal fields As String())

    Friend HistoryListView As New ListView

    Public Sub New()
        Me.Name = "AccessHistoryWindow"
        HistoryListView.Name = "HistoryListView"
        HistoryListView.Dock = DockStyle.Fill
        HistoryListView.View = View.Details
        HistoryListView.FullRowSelect = True
        For Each col As String In New String() {"colDateTime", "colPlugin", "colAction", "colAccess"}
            HistoryListView.Columns.Add(New ColumnHeader With {.Name = col, .Width = 150})
        Next
        Me.Controls.Add(HistoryListView)
        CUIUtility.ApplyResources(Me)

        ' The existing lines are loaded once; later records arrive through HistoryAdded, so the
        ' file is not read again.
        Dim file As String = getHistoryFile()
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                ' Each line splits on tabs into the four fields; a plugin or action name that
                ' contains a tab would shift the columns.
                addRow(line.Split(ControlChars.Tab))
            Next
        End If
        ' The handler is added after the file is read, so a record written meanwhile may appear in
        ' the file but not yet in the list.
        AddHandler HistoryAdded, AddressOf addRow
    End Sub

    Private Shared Function getHistoryFile() As String
        Return IO.Path.Combine(CMyApp.GetCoreDocumentFolder(), HISTORY_FILE)
    End Function

    ''' <summary>プラグインの機器アクセスの開始 (e.IsEnd = False) と終了を記録する</summary>
    Public Shared Sub AddHistory(ByVal action As CAction, ByVal e As DeviceAccessEventArgs)
        ' The start or end label is looked up in this form's resources, so the log keeps the text
        ' of the language in use when it was written.
        Dim resources As New ComponentModel.ComponentResourceManager(GetType(AccessHistoryWindow))
        Dim fields As String() = {DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"), action.pluginid, action.name, _
                                  resources.GetString(If(e.IsEnd, "AccessEnd", "AccessStart"))}
        ' AppendAllText creates the file if it is missing and adds one tab-joined line; since the
        ' method is Shared, records are written even when no window is open.
        IO.File.AppendAllText(getHistoryFile(), String.Join(ControlChars.Tab, fields) & Environment.NewLine)
        ' addRow changes the ListView directly, so AddHistory must run on the UI thread while any
        ' history window is open.
        RaiseEvent HistoryAdded(fields)
    End Sub

    Private Sub addRow(ByVal fields As String())
        HistoryListView.Items.Add(New ListViewItem(fields))
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler HistoryAdded, AddressOf addRow
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

End Namespace
