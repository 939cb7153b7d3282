Imports DRADEVIO.bt.psda.Core.DeviceManager.Utility

Namespace Version
Public NotInheritable Class VersionInfomation

    Private Sub VersionInfomation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call UIUtility.CCommonUI.InitFormCommonUi(Me, ToolTip1)

        Dim title As String
        ' Falls back to the assembly name without its extension when no title is set.
        If MyApp.Info.Title <> "" Then
            title = MyApp.Info.Title
        Else
            title = System.IO.Path.GetFileNameWithoutExtension(MyApp.Info.AssemblyName)
        End If
        Me.Text = String.Format(My.Resources.COMMON_VERSION_TITLE, title)
        ' バージョン情報を表示
        LabelVersion.Text = String.Format("Version {0}.{1}.{2:00000}.{3:00000}", MyApp.Info.Version.Major, MyApp.Info.Version.Minor, MyApp.Info.Version.Build, MyApp.Info.Version.Revision)
        LabelCopyright.Text = MyApp.Info.Copyright
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnPluginVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPluginVersion.Click
        Dim versionInfoChild As New PluginVersion
        ' Places the child 15 pixels right of and below this dialog's corner, then disposes it
        ' once the modal call returns.
        versionInfoChild.StartPosition = FormStartPosition.Manual
        versionInfoChild.Location = New Point(Me.Left + 15, Me.Top + 15)
        Call versionInfoChild.ShowDialog(Me)
        versionInfoChild.Dispose()
    End Sub
End Class
End Namespace
