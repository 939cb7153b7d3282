Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace AppUtility

''' <summary>
''' デバイスの排他 (デバイスビジー)。プラグインは GetLockObject で得たロック情報に "Key" (デバイスのキー) を入れて
''' LockDevice する。同じデバイスは別の JobID からはロックも編集もできない。
''' </summary>
Public Class CDeviceLockManager

    Private m_AppContext As Bean
    ''' <summary>デバイスのキー → ロックしている JobID</summary>
    Private m_Locks As New Dictionary(Of String, String)

    Public Sub New(ByVal appContext As Bean)
        m_AppContext = appContext
    End Sub

    ''' <summary>新しい JobID を持つロック情報</summary>
    Public Function GetLockObject() As Bean
        ' Only JobID is set here; the caller must add Key before calling LockDevice or
        ' UnlockDevice.
        Dim lockObject As New Bean
        lockObject.SetValue("JobID", Guid.NewGuid().ToString("N"))
        Return lockObject
    End Function

    ''' <summary>ロックする。別の JobID がロック中なら False。</summary>
    Public Function LockDevice(ByVal lockObject As Bean) As Boolean
        ' All three methods lock on m_Locks, so each check-and-update is atomic across threads;
        ' the nested SyncLock when UnlockDevice calls CanEdit is allowed because Monitor locks are
        ' reentrant.
        SyncLock m_Locks
            Dim key As String = lockObject.GetValueAsString("Key")
            Dim owner As String = Nothing
            ' Locking again with the same JobID succeeds and just rewrites the entry; for example,
            ' when key K is held by job A, B's request returns False while A's returns True.
            If m_Locks.TryGetValue(key, owner) AndAlso owner <> lockObject.GetValueAsString("JobID") Then
                Return False
            End If
            m_Locks(key) = lockObject.GetValueAsString("JobID")
            Return True
        End SyncLock
    End Function

    ''' <summary>ロックを外す。そのロックを持っていなければ False。</summary>
    Public Function UnlockDevice(ByVal lockObject As Bean) As Boolean
        SyncLock m_Locks
            Dim key As String = lockObject.GetValueAsString("Key")
            ' When the key is not locked at all, CanEdit passes, and Remove then returns False
            ' because there is no entry.
            If Not CanEdit(lockObject.GetValueAsString("JobID"), key) Then
                Return False
            End If
            Return m_Locks.Remove(key)
        End SyncLock
    End Function

    ''' <summary>デバイスが JobID に対して編集可能か (ロックされていないか、その JobID のロック)</summary>
    Public Function CanEdit(ByVal jobId As String, ByVal key As String) As Boolean
        SyncLock m_Locks
            Dim owner As String = Nothing
            ' With no entry for the key, any jobId, even an empty one, may edit; with an entry,
            ' only the owning JobID may.
            Return Not m_Locks.TryGetValue(key, owner) OrElse owner = jobId
        End SyncLock
    End Function

End Class

''' <summary>
''' 無操作の監視。キーボード/マウスのメッセージで計り直し、指定秒数操作が無ければ UI スレッドで callback を呼ぶ。
''' Application.AddMessageFilter で登録する。
''' </summary>
Public Class CTimeOutWatcher
    Implements IMessageFilter

    ''' <summary>
    ''' The checks below use ranges: 0x100 to 0x104 and 0x200 to 0x20A also cover key-up, character
    ''' and mouse-button messages that lie between these constants.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_SYSKEYDOWN As Integer = &H104
    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_MOUSEWHEEL As Integer = &H20A

    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread that runs the message loop, so the
    ''' callback runs on that thread.
    ''' </summary>
    Private WithEvents m_Timer As New Timer
    Private m_Callback As MethodInvoker

    Public Sub New(ByVal timeoutSeconds As Integer, ByVal callback As MethodInvoker)
        m_Callback = callback
        ' The constructor only sets the interval; the countdown does not begin until Start is
        ' called.
        ResetTimeout(timeoutSeconds)
    End Sub

    ''' <summary>監視を始める (計り直す)</summary>
    Public Sub Start()
        ' Stop followed by Start restarts the countdown from the full interval instead of
        ' continuing the current one.
        m_Timer.Stop()
        m_Timer.Start()
    End Sub

    Public Sub StopMonitor()
        m_Timer.Stop()
    End Sub

    Public Sub ResetTimeout(ByVal timeoutSeconds As Integer)
        ' Interval is in milliseconds, so 600 seconds becomes 600000; Timer.Interval rejects
        ' values below 1, so timeoutSeconds must be at least 1.
        m_Timer.Interval = timeoutSeconds * 1000
    End Sub

    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
        ' Activity resets the timer only while it is running, so after a timeout fires nothing
        ' restarts it until Start is called again.
        If m_Timer.Enabled AndAlso ((m.Msg >= WM_KEYDOWN AndAlso m.Msg <= WM_SYSKEYDOWN) OrElse _
                                    (m.Msg >= WM_MOUSEMOVE AndAlso m.Msg <= WM_MOUSEWHEEL)) Then
            Start()
        End If
        ' Returning False lets every message go on to its control; the filter only watches the
        ' messages.
        Return False
    End Function

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' The timer is stopped before the callback, so the callback runs once per idle period
        ' instead of repeating at every interval.
        m_Timer.Stop()
        m_Callback()
    End Sub

End Class

End Namespace
