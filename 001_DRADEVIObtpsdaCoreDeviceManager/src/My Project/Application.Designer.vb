'------------------------------------------------------------------------------
' アプリケーションフレームワーク (MyType WindowsForms) の設定: スタートアップフォームは MDIMainForm。
' アプリケーションオブジェクト MyApp はフォームより先に作って初期化する。
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My

    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()> _
        Protected Overrides Sub OnCreateMainForm()
            Global.DRADEVIO.bt.psda.Core.DeviceManager.MainModule.MyApp = New Global.DRADEVIO.bt.psda.Core.DeviceManager.AppUtility.CMyApp
            Global.DRADEVIO.bt.psda.Core.DeviceManager.MainModule.MyApp.InitMyApplication()
            Me.MainForm = New Global.DRADEVIO.bt.psda.Core.DeviceManager.UI.MDIMain.MDIMainForm
        End Sub

    End Class

End Namespace
