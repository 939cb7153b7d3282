Imports Microsoft.Win32

Namespace Utility

''' <summary>
''' プログラムのレジストリキー HKEY_CURRENT_USER\Software\DRADEVIO\DeviceManager\&lt;subKey&gt;。
''' 値は文字列で書くので、Boolean は "True"/"False" として読み戻せる。
''' </summary>
Public Class CRegistry

    ''' <summary>
    ''' Root under HKEY_CURRENT_USER; each instance appends its own sub key to it.
    ''' </summary>
    Public Const ROOT_KEY As String = "Software\DRADEVIO\DeviceManager"

    Private m_KeyName As String

    Public Sub New(ByVal subKey As String)
        ' For example, subKey "Options" gives "Software\DRADEVIO\DeviceManager\Options".
        m_KeyName = ROOT_KEY & "\" & subKey
    End Sub

    ''' <summary>値を読む。無ければ Nothing。</summary>
    Public Function GetValue(ByVal name As String) As Object
        ' OpenSubKey opens the key read-only and returns Nothing when the key does not exist, so
        ' reading never creates the key.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(m_KeyName)
            If key Is Nothing Then Return Nothing
            ' RegistryKey.GetValue returns Nothing when the value name is missing. Using still
            ' closes the key after the Return.
            Return key.GetValue(name)
        End Using
    End Function

    ''' <summary>値を文字列で書く</summary>
    Public Sub SetValue(ByVal name As String, ByVal value As Object)
        ' CreateSubKey opens the key for writing, creating it and any missing parent keys first.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(m_KeyName)
            ' The invariant culture keeps numbers and Booleans in one format whatever the user's
            ' locale, so 1.5 is stored as "1.5", not "1,5". Nothing is stored as an empty string.
            key.SetValue(name, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
        End Using
    End Sub

End Class

''' <summary>ファイル選択などの共通の問い合わせ</summary>
Public Class CMessage

    ''' <summary>開くアクセス制限ファイルを選ばせる。キャンセルなら ""。</summary>
    Public Shared Function GetAccessLimitFileNameForOpen() As String
        Using dialog As New OpenFileDialog
            dialog.Filter = "All files (*.*)|*.*"
            ' With CheckFileExists set, the dialog refuses names of files that do not exist, so
            ' any name returned existed when it was chosen.
            dialog.CheckFileExists = True
            ' Any result other than OK, such as Cancel or closing the dialog, gives the empty
            ' string.
            If dialog.ShowDialog() <> DialogResult.OK Then
                Return ""
            End If
            Return dialog.FileName
        End Using
    End Function

End Class

End Namespace
