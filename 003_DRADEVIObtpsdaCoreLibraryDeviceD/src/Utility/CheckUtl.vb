Imports System.Net
Imports System.Net.Sockets

Namespace Utility
''' <summary>
''' Address format checks.
''' </summary>
Public Class CheckUtl
    Public Enum EChkErrorCode
        NoError
        Empty
        FormatError
    End Enum

    ''' <summary>
    ''' True for a dotted IPv4 address of four numbers 0-255.
    ''' </summary>
    Public Shared Function chkIPAddress(ByVal s As String, ByRef err As EChkErrorCode) As Boolean
        If String.IsNullOrEmpty(s) Then
            err = EChkErrorCode.Empty
            Return False
        End If
        Dim nParts As String() = s.Split("."c)
        Dim nValue As Byte
        err = EChkErrorCode.FormatError
        If nParts.Length <> 4 Then Return False
        For Each nPart As String In nParts
            If Not Byte.TryParse(nPart, Globalization.NumberStyles.None, Nothing, nValue) Then Return False
        Next
        err = EChkErrorCode.NoError
        Return True
    End Function

    ''' <summary>
    ''' True for an IPv6 address (a zone such as "%2" is allowed).
    ''' </summary>
    Public Shared Function chkIPV6Address(ByVal s As String, ByRef err As EChkErrorCode) As Boolean
        If String.IsNullOrEmpty(s) Then
            err = EChkErrorCode.Empty
            Return False
        End If
        Dim nAddress As IPAddress = Nothing
        If IPAddress.TryParse(s, nAddress) AndAlso nAddress.AddressFamily = AddressFamily.InterNetworkV6 Then
            err = EChkErrorCode.NoError
            Return True
        End If
        err = EChkErrorCode.FormatError
        Return False
    End Function
End Class
End Namespace
