Namespace Utility.UIUtility

''' <summary>画面共通の設定</summary>
Public Class CCommonUI

    ''' <summary>
    ''' フォーム/ユーザーコントロール共通の設定: システムのフォントを使い、ツールチップを有効にする
    ''' </summary>
    Public Shared Sub InitFormCommonUi(ByVal target As Control, ByVal toolTip As ToolTip)
        ' MessageBoxFont follows the user's system font settings.
        target.Font = SystemFonts.MessageBoxFont
        ' toolTip may be Nothing for screens that have no tooltip.
        If toolTip IsNot Nothing Then
            toolTip.Active = True
        End If
    End Sub

    ''' <summary>
    ''' 項目名ラベルの設定。必須項目のラベル (requiredLabels, Nothing 可) は太字にする。
    ''' </summary>
    Public Shared Sub InitLabel(ByVal labels As Control(), ByVal requiredLabels As Control())
        ' Every label first gets the regular font. Required labels are then overwritten in bold,
        ' so a label listed in both arrays ends up bold. labels itself must not be Nothing,
        ' because For Each over Nothing throws.
        For Each label As Control In labels
            label.Font = SystemFonts.MessageBoxFont
        Next
        If requiredLabels Is Nothing Then
            Return
        End If
        For Each label As Control In requiredLabels
            ' Each required label gets its own bold Font built from the system font.
            label.Font = New Font(SystemFonts.MessageBoxFont, FontStyle.Bold)
        Next
    End Sub

    ''' <summary>
    ''' フォームのヘルプ (HelpProvider のヘルプファイルとキーワード) を表示する
    ''' </summary>
    Public Shared Sub DoShowHelp(ByVal form As Form, ByVal provider As HelpProvider)
        ' The check runs before Help.ShowHelp, so an unset or missing help file gives a warning
        ' box instead of a call with a bad path.
        If String.IsNullOrEmpty(provider.HelpNamespace) OrElse Not IO.File.Exists(provider.HelpNamespace) Then
            MessageBox.Show(form, My.Resources.MESSAGE_WARNING_CANTFIND_HELP, Application.ProductName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If
        ' The navigator and keyword are the ones set on the provider for this particular form.
        Help.ShowHelp(form, provider.HelpNamespace, provider.GetHelpNavigator(form), provider.GetHelpKeyword(form))
    End Sub

End Class

''' <summary>入力チェック</summary>
Public Class CCheckUtil

    ''' <summary>ASCII 文字 (0-127) だけか。空文字も True。</summary>
    Public Shared Function IsAscii(ByVal s As String) As Boolean
        ' Nothing is treated like the empty string, so it counts as ASCII.
        If s Is Nothing Then Return True
        For Each c As Char In s
            ' AscW returns the UTF-16 code unit, so any non-ASCII character, including each half
            ' of a surrogate pair, is above 127.
            If AscW(c) > 127 Then Return False
        Next
        Return True
    End Function

    ''' <summary>IPv4 アドレスの表記 (0-255 の数 4 つを . でつなぐ) か</summary>
    Public Shared Function IsIPV4(ByVal s As String) As Boolean
        If s Is Nothing Then Return False
        Dim parts As String() = s.Split("."c)
        ' "1.2.3" fails here because it has three parts.
        If parts.Length <> 4 Then Return False
        For Each part As String In parts
            If part.Length = 0 OrElse part.Length > 3 Then Return False
            For Each c As Char In part
                ' Only '0' to '9' are allowed, so signs and spaces, which Integer.Parse would
                ' accept, are rejected.
                If c < "0"c OrElse c > "9"c Then Return False
            Next
            If Integer.Parse(part) > 255 Then Return False
        Next
        Return True
    End Function

End Class

End Namespace
