Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.Launcher

Namespace ForDebug

''' <summary>
''' デバッグ用: アプリケーションコンテキスト、登録デバイス、実行中のオペレーター数を表示する。
''' </summary>
Public Class DebugWindow
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnReload As New Button
    Friend DebugTextBox As New TextBox

    Public Sub New()
        Me.Name = "DebugWindow"
        btnReload.Name = "btnReload"
        btnReload.Dock = DockStyle.Top
        DebugTextBox.Name = "DebugTextBox"
        DebugTextBox.Multiline = True
        DebugTextBox.ReadOnly = True
        DebugTextBox.ScrollBars = ScrollBars.Both
        DebugTextBox.WordWrap = False
        DebugTextBox.Dock = DockStyle.Fill
        ' The Fill control is added before the Top-docked button, so the button takes its strip
        ' first and the text box fills the rest; in the other order the text box would lie under
        ' the button.
        Me.Controls.Add(DebugTextBox)
        Me.Controls.Add(btnReload)
        CUIUtility.ApplyResources(Me)
        ' The text is filled once at construction; later changes appear only after Reload is
        ' pressed.
        btnReload_Click(Nothing, Nothing)
    End Sub

    Private Sub btnReload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReload.Click
        Dim text As New Text.StringBuilder
        ' Each Bean is shown in its XML form, the same form in which it is written to the files.
        text.AppendLine("AppContext:").AppendLine(MainModule.MyApp.AppContext.ToXml().ToString())
        text.AppendLine("DeviceList:")
        For Each device As Bean In MainModule.MyApp.DeviceList
            text.AppendLine(device.ToXml().ToString())
        Next
        ' Only the count of running operators is shown, not their details.
        text.AppendLine("RunningOperationList: " & MainModule.MyApp.RunningOperationList.Count)
        DebugTextBox.Text = text.ToString()
    End Sub

End Class

End Namespace
