' Exports the stored device list as a collection of per-device hashtables, but only to a caller
' holding the right access key. GetList first checks the key against KeyControl and throws
' IllegalAccessException on a mismatch. It then builds the device collection from the data list
' file and turns each entry into a flat hashtable with fixed string keys. Nothing is kept between
' calls, so each call reads the file again. IllegalAccessException only passes its three
' constructors through to Exception.
Imports DRADEVIO.bt.Library.Device.Utility
Imports DRADEVIO.bt.Library.Device.DeviceManagement

''' <summary>
''' Public用Exporter.
''' </summary>
Public Class DeviceListExporter
    ''' <summary>
    ''' List.
    ''' </summary>
    Private m_List As Hashtable

    ''' <summary>
    ''' 機器リスト設定ファイルデータを出力する.
    ''' </summary>
    ''' <param name="key">アクセスキー.</param>
    ''' <returns>機器リスト出力データ.</returns>
    ''' <exception cref="IllegalAccessException">Keyが不正である場合にExceptionを発行する.</exception>
    Public Function GetList(ByVal key As String) As HashtableCollection
        ' A missing or wrong key is rejected before any file path is resolved or any file is read.
        If checkKey(key) = False Then
            Throw New IllegalAccessException("key is not correct.")
        End If

        ' Each call builds a new collection from the file, so two calls return independent
        ' results.
        Dim collection As CDeviceManagementInfoCollection = GetDeviceManagementInfoCollection()
        Dim list As HashtableCollection = ConvertCollection(collection)
        Return list
    End Function

    ''' <summary>
    ''' KeyのCheck.
    ''' </summary>
    ''' <param name="key">KeyObject.</param>
    ''' <returns>True:許可する False：許可しない.</returns>
    Private Shared Function checkKey(ByVal key As String) As Boolean
        ' Testing for Nothing first keeps the key.Equals call below from throwing a
        ' NullReferenceException.
        If key Is Nothing OrElse key.Equals("") Then
            Return False
        End If
        Dim accessKey As String = KeyControl.GetDllExportAccessKey()
        ' String.Equals with one string argument is ordinal and case-sensitive, so a key that
        ' differs only in letter case returns False.
        If key.Equals(accessKey) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 機器リストを取得する.
    ''' </summary>
    ''' <returns>機器リストCollection.</returns>
    ''' <remarks>下記タイミングを考慮して、File Storageから機器リストを取得する.
    ''' - 同じFileをVB用のExporter等でもオープンするため、Fileをオープンしておけない.</remarks>
    Private Shared Function GetDeviceManagementInfoCollection() As CDeviceManagementInfoCollection
        ' The path is resolved again on every call, not stored in a field.
        Dim dataFilePath As String = CLocation.GetDataListFilePath()
        Return CDeviceManagementInfoCollection.CreateInstance(dataFilePath)
    End Function

    ''' <summary>
    ''' IList内容をIENumerableインスタンスに変換する.
    ''' </summary>
    ''' <param name="source">機器リストCollection.</param>
    ''' <returns>機器リスト変換データ.</returns>
    Private Shared Function ConvertCollection(ByVal source As CDeviceManagementInfoCollection) As HashtableCollection
        Dim list As HashtableCollection = New HashtableCollection

        Dim deviceManagementInfo As CDeviceManagementInfo
        ' Output order follows the enumeration order of source, and an empty source yields an
        ' empty HashtableCollection rather than Nothing.
        For Each deviceManagementInfo In source
            list.Add(DeviceListExporter.ConvertDeviceManagementInfo(deviceManagementInfo))
        Next
        Return list
    End Function

    ''' <summary>
    ''' CDeviceManagementInfoインスタンスをIDictionaryインスタンスに変換する.
    ''' </summary>
    ''' <param name="source">機器管理データ.</param>
    ''' <returns>内部データ変換済み機器管理データ.</returns>
    Private Shared Function ConvertDeviceManagementInfo(ByVal source As CDeviceManagementInfo) As Hashtable
        ' Hashtable string keys are case-sensitive, so a lookup must use these exact spellings,
        ' for example "OpenAPiUri" or "sysObjectID".
        Dim dict As Hashtable = New Hashtable
        dict("ModelName") = source.ModelName
        dict("HostAddress") = source.HostAddress
        dict("GroupName") = source.GroupName
        ' Some keys differ from the property they hold, as here and with "FirmWareVersion" for
        ' FWVersion, so search by key text, not by property name.
        dict("RegistrationName") = source.RegisterName
        dict("MacAddress") = source.MacAddress
        dict("sysObjectID") = source.SysObjectId
        dict("sysName") = source.SysName
        dict("FirmWareVersion") = source.FWVersion
        ' The entries from here on read through OpenApiInfo, AdminInfo and SnmpInfo, so a device
        ' with any of these set to Nothing makes this method throw.
        dict("SslOn") = source.OpenApiInfo.SSLOn
        dict("OpenApiPort") = source.OpenApiInfo.Port
        dict("OpenApiSslPort") = source.OpenApiInfo.SslPort
        dict("OpenApiLoginName") = source.OpenApiInfo.OpenApiUserName
        dict("OpenApiPassword") = source.OpenApiInfo.OpenApiPassword
        dict("IsOpenApiPasswordSaved") = source.OpenApiInfo.SaveOpenApiUserPassword
        dict("OpenAPiUri") = source.OpenApiInfo.KMNetHttpdOpenAPiUri
        dict("OpenAPiSslUri") = source.OpenApiInfo.KMNetHttpdOpenAPiSslUri
        dict("AdministratorPassword") = source.AdminInfo.Password
        dict("IsAdminPasswordSaved") = source.AdminInfo.SavePassword
        dict("SnmpReadCommunityName") = source.SnmpInfo.CommunityName
        dict("SnmpV3DiscoveryUserName") = source.SnmpInfo.UserName
        dict("SnmpV3ContextName") = ""
        dict("SnmpV3UdpPort") = source.SnmpInfo.Port
        dict("OpenApiVersionList") = source.OpenApiInfo.OpenApiVersionList
        Return dict
    End Function

End Class

''' <summary>
''' keyExceptionを定義する.
''' </summary>
Public Class IllegalAccessException
    Inherits Exception

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="message">メッセージ.</param>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="message">メッセージ.</param>
    ''' <param name="innerException">内部例外.</param>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
