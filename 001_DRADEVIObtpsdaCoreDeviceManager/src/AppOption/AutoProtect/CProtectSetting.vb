Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace AppOption.AutoProtect

''' <summary>
''' 画面保護 (パスワードロック) の設定。コンテキストの AutoprotectEnable, AutoprotectTimeout, AutoprotectPassword から読む。
''' 変更はオプション画面 (GeneralOptionDialogPanel2.UpdateData) がコンテキストへ書き戻す。
''' </summary>
Public Class CProtectSetting

    ''' <summary>保存された値が無いときの待ち時間 (分)</summary>
    Public Const DEFAULT_TIMEOUT_MINUTES As Integer = 10

    Private m_UseProtect As Boolean
    Private m_TimeoutMinutes As Integer
    Private m_Password As String

    Public Sub New(ByVal appContext As Bean)
        m_UseProtect = appContext.GetValueAsBoolean("AutoprotectEnable")
        m_TimeoutMinutes = appContext.GetValueAsInteger("AutoprotectTimeout")
        ' A stored timeout of zero or less falls back to DEFAULT_TIMEOUT_MINUTES, so a stored -5
        ' or 0 gives 10 minutes.
        If m_TimeoutMinutes <= 0 Then
            m_TimeoutMinutes = DEFAULT_TIMEOUT_MINUTES
        End If
        ' A Nothing password becomes an empty string, so later comparisons, such as the
        ' current-password check in FChangePassword, compare against empty text.
        m_Password = If(appContext.GetValueAsString("AutoprotectPassword"), "")
    End Sub

    ''' <summary>
    ''' The setters change only this object and not the context; CMyApp.ReloadAutoProtectSetting
    ''' builds a new instance from the context, so changes not yet written back are lost on reload.
    ''' </summary>
    Public Property UseProtect() As Boolean
        Get
            Return m_UseProtect
        End Get
        Set(ByVal value As Boolean)
            m_UseProtect = value
        End Set
    End Property

    Public Property TimeoutMinutes() As Integer
        Get
            Return m_TimeoutMinutes
        End Get
        Set(ByVal value As Integer)
            ' The lower bound applied in the constructor is not applied here, so a value set
            ' through this property stays as given until the setting is read again from the
            ' context.
            m_TimeoutMinutes = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return m_Password
        End Get
        Set(ByVal value As String)
            m_Password = value
        End Set
    End Property

End Class

End Namespace
