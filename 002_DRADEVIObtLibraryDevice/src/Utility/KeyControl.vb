Imports System.Management

Namespace Utility
    ''' <summary>
    ''' DLL Export用アクセスキー管理クラス
    ''' </summary>
    ''' <remarks>呼び出し側(フォントダウンロードユーティリティ)と同じく、IP有効なNICのうち
    ''' Indexが最小のもののMACアドレスからキーを作る.</remarks>
    Friend Class KeyControl

        ''' <summary>
        ''' アクセスキーを取得する.
        ''' </summary>
        ''' <returns>アクセスキー、NICが見つからなければ空文字.</returns>
        Public Shared Function GetDllExportAccessKey() As String
            ' With no adapter that has IP enabled and a MAC, the key is the empty string.
            Dim nic As CNicInfo = GetFirstIPEnabledNic()
            If nic Is Nothing Then
                Return ""
            End If
            ' The code splits on ':', so "00:1A:2B:3C:4D:5E" gives six parts. Anything that does
            ' not split into six gives "".
            Dim macSplit() As String = nic.MacAddress.Split(":"c)
            If macSplit.Length <> 6 Then
                Return ""
            End If
            '2byteごとに上位下位を入れ替え、2回繰り返して大文字にする
            Dim key As String = macSplit(1) & macSplit(0) & macSplit(3) & macSplit(2) & macSplit(5) & macSplit(4)
            ' For "00:1A:2B:3C:4D:5E", key is "1A003C2B5E4D" and the result is
            ' "1A003C2B5E4D1A003C2B5E4D".
            Return (key & key).ToUpper()
        End Function

        ''' <summary>
        ''' IP有効なNICのうちIndexが最小のものを取得する.
        ''' </summary>
        Private Shared Function GetFirstIPEnabledNic() As CNicInfo
            Dim first As CNicInfo = Nothing
            ' The WMI query already drops adapters that have no MAC address.
            Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE MACAddress is not null")
            For Each mo As ManagementObject In searcher.Get()
                Dim index As Integer = Convert.ToInt32(mo.GetPropertyValue("Index"))
                Dim mac As String = Convert.ToString(mo.GetPropertyValue("MacAddress"))
                ' Adapters without IP enabled, or with an empty MAC, are skipped.
                If Convert.ToBoolean(mo.GetPropertyValue("IPEnabled")) AndAlso mac <> "" Then
                    ' The strict < keeps the lowest Index found. The comparison is on Index, not
                    ' on the order WMI returns the adapters in.
                    If first Is Nothing OrElse index < first.Index Then
                        first = New CNicInfo(index, mac)
                    End If
                End If
            Next
            Return first
        End Function
    End Class
End Namespace
