Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace Utility.ComControl

''' <summary>
''' デバイスの OpenAPI から、対応する OpenAPI のバージョンを読む。
''' </summary>
Public Class CGetOpenApiVersion

    ''' <summary>
    ''' device の HostAddress と OpenAPI のポートで (OpenAPI のユーザーは要らない) 対応バージョンを読み、
    ''' "メジャー.マイナー" の ";" 区切り (例 "1.0;3.0") で OpenAPI.OpenApiVersionList に入れる。
    ''' 通常のポートで答えなければ SSL のポートで試す。どちらも答えなければ何も変えず False。
    ''' </summary>
    Public Shared Function GetOpenApiVersion(ByVal device As Bean) As Boolean
        Dim openApi As Bean = device.GetValueAsBean("OpenAPI")
        Dim host As String = device.GetValueAsString("HostAddress")
        Dim sdk As New OpenApiSDKv3.Outer.OpenApiSDKv3
        sdk.Initialize()
        Dim found = sdk.GetOpenAPIVersions(host, openApi.GetValueAsInteger("OpenApiPort"), False)
        If found Is Nothing Then found = sdk.GetOpenAPIVersions(host, openApi.GetValueAsInteger("OpenApiSslPort"), True)
        If found Is Nothing Then Return False
        Dim versions As New List(Of String)
        For Each ver In found
            versions.Add(ver.Major & "." & ver.Minor)
        Next
        openApi.SetValue("OpenApiVersionList", String.Join(";", versions.ToArray()))
        Return True
    End Function

End Class

End Namespace
