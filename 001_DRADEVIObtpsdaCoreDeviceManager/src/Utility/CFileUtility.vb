' Clears the read-only attribute of an existing file, returning False when the file is missing or
' the change throws.
Namespace Utility
Public Class CFileUtility
    Public Shared Function UnsetFileReadOnly(ByVal sFileName As String) As Boolean
        '///////////////////////////////////////////////////
        ' ファイルの読み取り専用解除
        ' 成功=True / 失敗=False
        '///////////////////////////////////////////////////
        If (IO.File.Exists(sFileName) = False) Then Return False
        Dim fi As New IO.FileInfo(sFileName)

        Try
            fi.IsReadOnly = False
        Catch ex As Exception
            Return (False)
        End Try
        Return (True)
    End Function

End Class
End Namespace
