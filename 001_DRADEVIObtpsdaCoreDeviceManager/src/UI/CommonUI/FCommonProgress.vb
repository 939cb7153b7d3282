Namespace UI.CommonUI

''' <summary>
''' 時間のかかる処理の間に出す進行表示。表示されたら setStartProc の処理を始め、TaskEnd で OK として閉じる。
''' キャンセルボタンは DialogResult.Cancel で閉じる (処理を止めるのは呼び出し側)。
''' </summary>
Public Class FCommonProgress
    Inherits Form

    Friend lblStatus As New Label With {.Name = "lblStatus", .AutoSize = True, .Location = New Point(12, 12)}
    Private m_Progress As New ProgressBar With {.Location = New Point(12, 40), .Size = New Size(300, 20)}
    Friend btnCancel As New Button With {.Name = "btnCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(237, 70)}
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread every 100 ms, so each tick is 0.1 s of the
    ''' estimate.
    ''' </summary>
    Private WithEvents m_Timer As New Timer With {.Interval = 100}
    Private m_StartProc As MethodInvoker

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(324, 104)
        Me.Text = Application.ProductName
        Me.CancelButton = btnCancel
        Me.Controls.AddRange(New Control() {lblStatus, m_Progress, btnCancel})
    End Sub

    ''' <summary>処理にかかる見込みの秒数 (進行表示がこの時間で一杯になる)</summary>
    Public Sub SetInitializeProcessingTime(ByVal seconds As Integer)
        ' Each second is ten ticks: 30 seconds gives Maximum 300, which fills in 30 s. A value of
        ' 0 or less gives 1, so Maximum never drops below 1.
        m_Progress.Maximum = Math.Max(1, seconds * 10)
    End Sub

    Public Sub SetStatusString(ByVal status As String)
        lblStatus.Text = status
    End Sub

    ''' <summary>表示されたときに (画面のスレッドで) 始める処理</summary>
    Public Sub setStartProc(ByVal proc As MethodInvoker)
        ' The procedure is only read in OnShown, so it must be set before the form is shown.
        m_StartProc = proc
    End Sub

    ''' <summary>処理が終わった: OK で閉じる</summary>
    Public Sub TaskEnd()
        ' A worker thread may call this. BeginInvoke reposts the call to the UI thread and returns
        ' without waiting.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New MethodInvoker(AddressOf TaskEnd))
            Return
        End If
        m_Timer.Stop()
        ' Setting DialogResult closes the modal form even when the bar is not yet full.
        Me.DialogResult = DialogResult.OK
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' The procedure runs synchronously on the UI thread, so no ticks arrive until it returns.
        ' Long work must be started elsewhere and ended through TaskEnd.
        m_Timer.Start()
        If m_StartProc IsNot Nothing Then
            m_StartProc()
        End If
    End Sub

    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' The bar stops at Maximum and stays full if the task runs longer than estimated.
        If m_Progress.Value < m_Progress.Maximum Then
            m_Progress.Value += 1
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The timer is not held in a components container, so it is disposed here.
            m_Timer.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>SNMP の書き込み community 名を入力させる。OK のとき WriteCommunityName に入る。</summary>
Public Class FWriteCommunitySetting
    Inherits FSimpleInputDialog

    Friend txtCommunityName As New TextBox With {.Name = "txtCommunityName"}

    Public Sub New()
        ' The caption is fixed English text, not read from resources.
        AddRow("Write community:", txtCommunityName)
    End Sub

    Public ReadOnly Property WriteCommunityName() As String
        Get
            ' ValidateInput is not overridden, so any text, including an empty string, is
            ' accepted.
            Return txtCommunityName.Text
        End Get
    End Property

End Class

End Namespace
