' Static helpers for address arithmetic and conversion: a dotted IPv4 broadcast address computed
' octet by octet, and conversion between 16-byte IPv6 arrays and text. GetBroadCastAddress passes
' each octet pair to ApplyMask, which sets every bit the mask leaves clear. BitArrayToInteger then
' turns the low eight bits back into an octet value.
Imports System.Net
Imports System.Collections
Imports System.Net.Sockets

''' <summary>
''' IPユーティリティクラス
''' </summary>
''' <remarks></remarks>
Public Class IPUtility
    ''' <summary>IPアドレスの区切り文字</summary>
    Private Const IP_SEP As Char = "."c

    ''' <summary>
    ''' ブロードキャストアドレス取得
    ''' </summary>
    ''' <param name="IP">IPアドレス</param>
    ''' <param name="Subnetmask">サブネットマスク</param>
    ''' <returns>ブロードキャストアドレス、エラーなら空文字</returns>
    ''' <remarks></remarks>
    Public Shared Function GetBroadCastAddress(ByVal IP As String, ByVal Subnetmask As String) As String

        '文字列分割
        Dim ipBytes() As String = IP.Split(IP_SEP)
        Dim maskBytes() As String = Subnetmask.Split(IP_SEP)

        'フォーマットチェック
        If ipBytes.Length <> 4 Then Return ""
        ' Both strings need exactly four dot-separated parts, and each part must also parse as an
        ' integer for Convert.ToInt32.
        If maskBytes.Length <> 4 Then Return ""

        'アドレス計算
        Dim retBytes(3) As String
        For i As Integer = 0 To 3
            retBytes(i) = ApplyMask(Convert.ToInt32(ipBytes(i)), Convert.ToInt32(maskBytes(i))).ToString()
        Next

        '文字列に変換
        Return String.Join(IP_SEP, retBytes)

    End Function

    ''' <summary>
    ''' マスク適用
    ''' </summary>
    ''' <param name="target">対象データ</param>
    ''' <param name="mask">マスク</param>
    ''' <returns>計算結果</returns>
    ''' <remarks></remarks>
    Private Shared Function ApplyMask(ByVal target As Integer, ByVal mask As Integer) As Integer
        Dim targetBit As New BitArray(New Integer() {target}) '対象データをBit列化
        Dim maskBit As New BitArray(New Integer() {mask})     'マスクデータをBit列化
        ' Inverting the 32-bit mask also sets bits 8 to 31; BitArrayToInteger later drops them.
        maskBit = maskBit.Not()                               'bit反転(0→1,1→0)

        'OR計算
        Dim resultBit As BitArray
        resultBit = targetBit.Or(maskBit)

        '計算結果を返す
        Return BitArrayToInteger(resultBit)
    End Function

    ''' <summary>
    ''' BitArray→整数値変換
    ''' </summary>
    ''' <param name="myList">BitArray</param>
    ''' <returns>int値</returns>
    ''' <remarks></remarks>
    Private Shared Function BitArrayToInteger(ByVal myList As BitArray) As Integer
        Dim myRet As Integer = 0 '戻り値
        ' Only bits 0 to 7 are read, so the result is 0 to 255. For a mask octet of 0 the inverted
        ' value has all 32 bits set but yields 255.
        For i As Integer = 0 To 7
            If myList.Get(i) = True Then
                myRet += Convert.ToInt32(Math.Pow(2, i))
            End If
        Next
        Return myRet
    End Function
    ''' <summary>
    ''' IpV6の16個のbyte配列をコロン区切りの文字列に変換する
    ''' </summary>
    ''' <param name="source">IpV6をbyte型の16個の配列</param>
    ''' <returns>
    ''' byte型の16個の配列からIpV6文字列
    ''' </returns>
    ''' <remarks></remarks>

    Public Shared Function ByteArrayToIpV6String(ByVal source() As Byte) As String
        Try
            ' Any other length gives an empty string; a null array throws inside the Try and also
            ' gives an empty string.
            If (source.Length <> 16) Then
                Return String.Empty
            End If
            'Byte配列をIp6Stringに変換
            'Ip6は8個の文字列をコロンで連結したもの
            '各フィールドは16ビット幅であり、0でパディングされている
            'たとえば、0x0000
            Dim fileds(7) As String
            For index As Integer = 0 To 7
                ' Each byte pair becomes four uppercase hex digits with no zero compression. For
                ' example, 0xFE,0x80 gives FE80, and two zero bytes give 0000.
                fileds(index) = source(index * 2).ToString("X2") + source(index * 2 + 1).ToString("X2")
            Next

            Return String.Join(":", fileds)
        Catch ex As Exception
            'フォーマット错误
            Return String.Empty
        Finally

        End Try

    End Function

    Public Shared Function IpV6StringToByteArray(ByVal source As String) As Byte()
        Try
            Dim ipaddress As IPAddress = IPAddress.Parse(source)
            ' Gives 16 bytes for IPv6 text but 4 for IPv4 text; unparseable input gives Nothing.
            Return ipaddress.GetAddressBytes()
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
End Class
