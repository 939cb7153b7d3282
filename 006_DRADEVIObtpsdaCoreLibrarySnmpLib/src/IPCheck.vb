' Checks an address string in two ways: CheckFormat tests whether IPAddress.Parse accepts it, and
' CheckExist pings it with the IPWorks Ping component. The ping result travels through
' m_PingReply. CheckPing clears it, the OnResponse and OnError handlers set it while PingHost
' runs, and CheckPing returns it afterwards.
Imports System.Net
Imports nsoftware.IPWorks

''' <summary>
''' IPアドレスを調べる
''' </summary>
''' <remarks></remarks>
Public Class IPCheck
    ''' <summary>調べるIPアドレス</summary>
    Private m_IP As String
    ''' <summary>PING応答結果</summary>
    Private m_PingReply As Boolean = False

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="IP">調べるIPアドレス</param>
    Public Sub New(ByVal IP As String)
        'パラメータを保持
        m_IP = IP
    End Sub

    ''' <summary>
    ''' フォーマットをチェック
    ''' </summary>
    ''' <returns>True:合っている /    False:合っていない</returns>
    Public Function CheckFormat() As Boolean
        Try
            ' Accepts both IPv4 and IPv6 text, and any parse exception gives False.
            IPAddress.Parse(m_IP)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' 存在をチェック
    ''' </summary>
    ''' <returns>True:存在 / False:存在しない</returns>
    Public Function CheckExist() As Boolean
        Return CheckPing()
    End Function

    Private Function CheckPing() As Boolean
        ' Cleared first so a result from an earlier call cannot carry into this one.
        m_PingReply = False
        Dim ping As New Ping()
        Try
            AddHandler ping.OnError, AddressOf OnPingError
            AddHandler ping.OnResponse, AddressOf OnPingResponse
            ping.Timeout = 3
            ping.PingHost(m_IP)

        Catch ex As Exception
            ' An exception from PingHost gives False, after the Finally block has run.
            Return False
        Finally
            RemoveHandler ping.OnError, AddressOf OnPingError
            RemoveHandler ping.OnResponse, AddressOf OnPingResponse
            If ping IsNot Nothing Then
                Try
                    ping.Dispose()
                Catch ex As Exception
                    'インスタンスのUnmanaged部分解放時に起こる例外を無視
                End Try
            End If
            ping = Nothing
        End Try
        Return m_PingReply
    End Function

    Private Sub OnPingError(ByVal sender As Object, ByVal args As PingErrorEventArgs)
        m_PingReply = False
    End Sub

    Private Sub OnPingResponse(ByVal sender As Object, ByVal args As PingResponseEventArgs)
        ' Only a status of exactly "OK" counts as reachable, and other statuses leave the flag as
        ' it was.
        If (args.ResponseStatus.Equals("OK")) Then
            m_PingReply = True
        End If
    End Sub


End Class
