Imports System.IO
Imports DRADEVIO.bt.psda.Core.DeviceManager.AppUtility

''' <summary>
''' テスト用のアプリケーション: 設定の保存先 (ApplicationData = XDG_CONFIG_HOME) を一時フォルダに向けて MyApp を作る。
''' </summary>
Public Module TestApp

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
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           timer.Stop()
                                           timer.Dispose()
                                           action(CType(f, T))
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>次に出るメッセージボックスに result で答える</summary>
    Public Sub AnswerMessageBox(ByVal result As DialogResult)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                                           timer.Stop()
                                           timer.Dispose()
                                           f.DialogResult = result
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>コントロールを載せたフォームを表示する (Load を走らせる)</summary>
    Public Function Host(ByVal c As Control) As Form
        Dim f As New Form
        f.Controls.Add(c)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

End Module
