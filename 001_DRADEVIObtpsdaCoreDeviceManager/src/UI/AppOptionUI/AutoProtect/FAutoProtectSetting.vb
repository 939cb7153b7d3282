Imports DRADEVIO.bt.psda.Core.DeviceManager.UI.CommonUI

Namespace UI.AppOptionUI.AutoProtect

''' <summary>画面保護を有効にする: パスワード (確認付き) と待ち時間を MyApp.AutoProtectSetting に設定する</summary>
Public Class FAutoProtectSetting
    Inherits FSimpleInputDialog

    Friend txtPassword As TextBox = NewPasswordBox("txtPassword")
    Friend txtPasswordConfirm As TextBox = NewPasswordBox("txtPasswordConfirm")
    ''' <summary>
    ''' The 1 to 999 range keeps the timeout positive, matching CProtectSetting's rule that values
    ''' of zero or less fall back to the default.
    ''' </summary>
    Friend numTimeout As New NumericUpDown With {.Name = "numTimeout", .Minimum = 1, .Maximum = 999}

    Public Sub New()
        AddRow("Password:", txtPassword)
        AddRow("Confirm password:", txtPasswordConfirm)
        AddRow("Lock after (minutes):", numTimeout)
        ' NumericUpDown throws when Value is set outside 1 to 999, so a stored timeout above 999
        ' fails here.
        numTimeout.Value = MainModule.MyApp.AutoProtectSetting.TimeoutMinutes
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        ' Nothing is changed unless the new password and its confirmation pass
        ' ValidateNewPassword.
        If Not ValidateNewPassword(txtPassword, txtPasswordConfirm) Then Return False
        Dim setting As AppOption.AutoProtect.CProtectSetting = MainModule.MyApp.AutoProtectSetting
        ' These changes go only to the CProtectSetting held in memory; a call to
        ' ReloadAutoProtectSetting before they reach the context would discard them.
        setting.Password = txtPassword.Text
        setting.TimeoutMinutes = CInt(numTimeout.Value)
        ' Protection is turned on only after the password and timeout have been set.
        setting.UseProtect = True
        Return True
    End Function

End Class

''' <summary>画面保護の待ち時間 (分) を変える</summary>
Public Class FChangeTimeout
    Inherits FSimpleInputDialog

    Friend numTimeout As New NumericUpDown With {.Name = "numTimeout", .Minimum = 1, .Maximum = 999}

    Public Sub New()
        AddRow("Lock after (minutes):", numTimeout)
        numTimeout.Value = MainModule.MyApp.AutoProtectSetting.TimeoutMinutes
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        ' Only the timeout changes; the password and the on/off state stay as they were.
        MainModule.MyApp.AutoProtectSetting.TimeoutMinutes = CInt(numTimeout.Value)
        Return True
    End Function

End Class

''' <summary>画面保護のパスワードを変える (今のパスワードが必要)</summary>
Public Class FChangePassword
    Inherits FSimpleInputDialog

    Friend txtCurrentPassword As TextBox = NewPasswordBox("txtCurrentPassword")
    Friend txtPassword As TextBox = NewPasswordBox("txtPassword")
    Friend txtPasswordConfirm As TextBox = NewPasswordBox("txtPasswordConfirm")

    Public Sub New()
        AddRow("Current password:", txtCurrentPassword)
        AddRow("New password:", txtPassword)
        AddRow("Confirm password:", txtPasswordConfirm)
    End Sub

    Protected Overrides Function ValidateInput() As Boolean
        Dim setting As AppOption.AutoProtect.CProtectSetting = MainModule.MyApp.AutoProtectSetting
        ' When no password was stored, CProtectSetting holds an empty string, so an empty entry
        ' passes this check.
        If txtCurrentPassword.Text <> setting.Password Then
            Return ShowInputError("The password is incorrect.", txtCurrentPassword)
        End If
        ' The current password is checked before the new ones, so a wrong current password is
        ' reported on its own box first.
        If Not ValidateNewPassword(txtPassword, txtPasswordConfirm) Then Return False
        setting.Password = txtPassword.Text
        Return True
    End Function

End Class

End Namespace
