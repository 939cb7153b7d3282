Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace Utility.ComControl

''' <summary>
''' デバイスの OpenAPI に接続して、対応する OpenAPI のバージョンを読む。
''' </summary>
Public Class CGetOpenApiVersion

    ''' <summary>
    ''' device の HostAddress と OpenAPI (ポート、保存したログイン名/パスワード) で接続し、
    ''' 対応バージョンを "メジャー.マイナー" の ";" 区切り (例 "1.0;3.0") で OpenAPI.OpenApiVersionList に入れる。
    ''' 通常のポートで答えなければ SSL のポートで試す。どちらも答えなければ何も変えず False。
    ''' </summary>
    Public Shared Function GetOpenApiVersion(ByVal device As Bean) As Boolean
        Dim openApi As Bean = device.GetValueAsBean("OpenAPI")
        Dim host As String = device.GetValueAsString("HostAddress")
        Dim user As String = openApi.GetValueAsString("OpenApiLoginName")
        Dim password As String = openApi.GetValueAsString("OpenApiPassword")
        Dim sdk As New OpenApiSDKv3.Outer.OpenApiSDKv3
        sdk.Initialize()
        If sdk.Connect(host, openApi.GetValueAsInteger("OpenApiPort"), False, user, password) <> OpenApiSDKv3.Outer.OpenApiSDKv3.RESULT_OK AndAlso _
           sdk.Connect(host, openApi.GetValueAsInteger("OpenApiSslPort"), True, user, password) <> OpenApiSDKv3.Outer.OpenApiSDKv3.RESULT_OK Then
            Return False
        End If
        Dim versions As New List(Of String)
        For Each ver In sdk.DeviceInfo.OpenAPIVersions
            versions.Add(ver.Major & "." & ver.Minor)
        Next
        sdk.Disconnect()
        openApi.SetValue("OpenApiVersionList", String.Join(";", versions.ToArray()))
        Return True
    End Function

End Class

End Namespace
