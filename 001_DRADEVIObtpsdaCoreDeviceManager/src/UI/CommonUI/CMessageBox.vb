Namespace UI.CommonUI

''' <summary>アプリケーション共通のメッセージボックス (タイトルは製品名)</summary>
Public Class CMessageBox

    ''' <summary>お知らせ (OK のみ)</summary>
    Public Shared Sub ShowConfirm(ByVal message As String)
        ' No owner window is passed, unlike the dialogs' own error boxes.
        MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>お知らせ二段 (二つ目は改行して続ける)</summary>
    Public Shared Sub ShowConfirm(ByVal message1 As String, ByVal message2 As String)
        ' The two parts are joined with Environment.NewLine, so "A" and "B" appear as two lines in
        ' one box.
        ShowConfirm(message1 & Environment.NewLine & message2)
    End Sub

    ''' <summary>はい/いいえの警告</summary>
    Public Shared Function ShowYesNoWarning(ByVal message As String) As DialogResult
        ' Returns Yes or No. Callers treat anything other than Yes as a refusal.
        Return MessageBox.Show(message, Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
    End Function

    ''' <summary>エラー</summary>
    Public Shared Sub ShowError(ByVal message As String)
        ' Shows the Error icon with an OK button only, and returns nothing.
        MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class

End Namespace
