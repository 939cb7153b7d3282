Imports System.ComponentModel
Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI

Namespace UI.AppOptionUI.AutoProtect

''' <summary>
''' 初回起動の設定: パスワードロック (画面保護) を使うか、そのパスワード (確認付き) と待ち時間。
''' OK でコンテキストの AutoprotectEnable, AutoprotectPassword, AutoprotectTimeout に書く
''' (呼び出し側が MyApp.ReloadAutoProtectSetting で読み直す)。
''' </summary>
Public Class FInitialSetting
    Inherits FSimpleInputDialog

    ''' <summary>
    ''' Toggling this box enables or disables the password, confirmation and timeout inputs through
    ''' chkUseProtect_CheckedChanged.
    ''' </summary>
    Friend WithEvents chkUseProtect As New CheckBox With {.Name = "chkUseProtect", .AutoSize = True}
    Friend txtPassword As TextBox = NewPasswordBox("txtPassword")
    Friend txtPasswordConfirm As TextBox = NewPasswordBox("txtPasswordConfirm")
    ''' <summary>
    ''' The allowed range is 1 to 999, so assigning a TimeoutMinutes value outside that range throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Friend numTimeout As New NumericUpDown With {.Name = "numTimeout", .Minimum = 1, .Maximum = 999}

    Public Sub New()
        Dim resources As New ComponentResourceManager(GetType(FInitialSetting))
        Me.Text = resources.GetString("$this.Text")
        chkUseProtect.Text = resources.GetString("chkUseProtect.Text")
        AddRow(resources.GetString("lblUseProtect.Text"), chkUseProtect)
        AddRow(resources.GetString("lblPassword.Text"), txtPassword)
        AddRow(resources.GetString("lblPasswordConfirm.Text"), txtPasswordConfirm)
        AddRow(resources.GetString("lblTimeout.Text"), numTimeout)
        ' The timeout shows the current setting, but the password boxes start empty, so turning
        ' protection on always requires the password to be typed again.
        numTimeout.Value = MainModule.MyApp.AutoProtectSetting.TimeoutMinutes
        ' CheckedChanged fires only when the state changes, so the handler is called once by hand.
        ' This makes the three inputs start disabled while the box is unchecked.
        chkUseProtect_CheckedChanged(Nothing, Nothing)
    End Sub

    Private Sub chkUseProtect_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseProtect.CheckedChanged
        txtPassword.Enabled = chkUseProtect.Checked
        txtPasswordConfirm.Enabled = chkUseProtect.Checked
        numTimeout.Enabled = chkUseProtect.Checked
    End Sub

    ''' <summary>
    ''' Nothing is written until validation passes. With protection off, only AutoprotectEnable is
    ''' set to False, and the stored password and timeout keep their previous values.
    ''' </summary>
    Protected Overrides Function ValidateInput() As Boolean
        Dim context As DataContainer.BeanDefine.Bean = MainModule.MyApp.AppContext
        If chkUseProtect.Checked Then
            ' A rejected password returns False, so the dialog stays open and the context is not
            ' touched.
            If Not ValidateNewPassword(txtPassword, txtPasswordConfirm) Then Return False
            context.SetValue("AutoprotectPassword", txtPassword.Text)
            ' CInt converts the decimal value, for example 15D becomes 15.
            context.SetValue("AutoprotectTimeout", CInt(numTimeout.Value))
        End If
        context.SetValue("AutoprotectEnable", chkUseProtect.Checked)
        Return True
    End Function

End Class

End Namespace
