Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility
Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility

''' <summary>
''' テスト用のアプリケーション: 設定の保存先 (ApplicationData = XDG_CONFIG_HOME) を一時フォルダに向けて MyApp を作る。
''' </summary>
Public Module TestApp

    ''' <summary>
    ''' Points the application's settings folder at a temporary folder made once per process, so
    ''' each test can start a CMyApp either from empty or from what an earlier test saved. Restart
    ''' and FreshStart replace the global MyApp, so code sees only the newest instance. OnDialog and
    ''' AnswerMessageBox answer modal forms from a timer that fires inside the dialog's own message
    ''' loop. OnlineCheckRegistryBackup snapshots registry values when it is constructed and puts
    ''' them back on Dispose.
    ''' </summary>
    Private ReadOnly m_Root As String = makeRoot()

    Private Function makeRoot() As String
        Dim root = Path.Combine(Path.GetTempPath(), "dm001tests-" & Guid.NewGuid().ToString("N"))
        Dim cleanUp As EventHandler = Sub() If Directory.Exists(root) Then Directory.Delete(root, True)
        AddHandler AppDomain.CurrentDomain.DomainUnload, cleanUp
        AddHandler AppDomain.CurrentDomain.ProcessExit, cleanUp
        Return root
    End Function

    ''' <summary>新しい MyApp を InitMyApplication して返す (前のテストの保存内容は残る)</summary>
    Public Function Restart() As CMyApp
        ' The variable is set before InitMyApplication, which reads its settings from this folder;
        ' a new CMyApp over the same folder reloads what the previous instance saved.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", m_Root)
        MyApp = New CMyApp
        MyApp.InitMyApplication()
        Return MyApp
    End Function

    ''' <summary>保存先を空にしてから始める</summary>
    Public Function FreshStart() As CMyApp
        If Directory.Exists(m_Root) Then Directory.Delete(m_Root, True)
        Return Restart()
    End Function

    ''' <summary>
    ''' 次に開くモーダル画面 T に action を行う (ShowDialog の中でタイマーが動く)。
    ''' </summary>
    Public Sub OnDialog(Of T As Form)(ByVal action As Action(Of T))
        ' Must be armed before the call that opens the modal form, because ShowDialog blocks; the
        ' Windows Forms timer ticks on the UI thread inside the dialog's loop, polling every 50
        ' ms.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           ' The timer is stopped and disposed before the action
                                           ' so the action runs once, even if it pumps messages or
                                           ' opens another dialog itself.
                                           timer.Stop()
                                           timer.Dispose()
                                           action(CType(f, T))
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>続いて出るメッセージボックスに results で順に答える。答えたボックスが返す一覧に入る。</summary>
    Public Function AnswerMessageBox(ByVal ParamArray results As DialogResult()) As List(Of Form)
        Dim answered As New List(Of Form)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible AndAlso Not answered.Contains(f) Then
                                           answered.Add(f)
                                           ' The count is taken after adding, so with (Yes, No)
                                           ' the first box gets results(0) = Yes, the second gets
                                           ' results(1) = No, and the timer stops there.
                                           If answered.Count = results.Length Then timer.Stop()
                                           f.DialogResult = results(answered.Count - 1)
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return answered
    End Function

    ''' <summary>コントロールを載せたフォームを表示する (Load を走らせる)</summary>
    Public Function Host(ByVal c As Control) As Form
        ' Showing the form and pumping messages runs the Load handlers; the caller disposes the
        ' returned form, which also disposes the hosted control.
        Dim f As New Form
        f.Controls.Add(c)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

End Module

''' <summary>Mono のレジストリは起動時の HOME の下にある: テストが書く onlinecheck の値を後で元に戻す</summary>
Public Class OnlineCheckRegistryBackup
    Implements IDisposable

    Private ReadOnly m_Existed As Boolean = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\DRADEVIO") IsNot Nothing
    Private ReadOnly m_Reg As New CRegistry("onlinecheck")
    Private ReadOnly m_Check As Object = m_Reg.GetValue("docheck")
    Private ReadOnly m_Interval As Object = m_Reg.GetValue("interval")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' There are three cases: the top key did not exist before, so the whole tree goes; only
        ' the onlinecheck values were absent, so that subkey goes; or the values are written back.
        ' The False argument tolerates keys that are already missing.
        If Not m_Existed Then
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\DRADEVIO", False)
        ElseIf m_Check Is Nothing Then
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(CRegistry.ROOT_KEY & "\onlinecheck", False)
        Else
            m_Reg.SetValue("docheck", m_Check)
            m_Reg.SetValue("interval", m_Interval)
        End If
    End Sub

End Class
