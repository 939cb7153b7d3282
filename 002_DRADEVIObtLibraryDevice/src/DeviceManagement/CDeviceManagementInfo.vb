Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace DeviceManagement
    ''' <summary>
    ''' 機器管理データ (デバイスマネージャーの機器1台分)
    ''' </summary>
    Public Class CDeviceManagementInfo
        ''' <summary>
        ''' Every field is filled once, in the constructor, from the Bean's values at that moment.
        ''' </summary>
        Public ModelName As String
        Public HostAddress As String
        Public GroupName As String
        Public RegisterName As String
        Public MacAddress As String
        Public SysObjectId As String
        Public SysName As String
        Public FWVersion As String
        Public OpenApiInfo As COpenApiInfo
        Public AdminInfo As CAdminInfo
        Public SnmpInfo As CSnmpInfo

        ''' <summary>
        ''' デバイスマネージャーの機器情報(Bean)から作る.
        ''' </summary>
        Public Sub New(ByVal device As Bean)
            ModelName = device.GetValueAsString("ModelName")
            HostAddress = device.GetValueAsString("HostAddress")
            GroupName = device.GetValueAsString("GroupName")
            ' The Bean key is "RegistrationName", though the field is named RegisterName.
            RegisterName = device.GetValueAsString("RegistrationName")
            MacAddress = device.GetValueAsString("MacAddress")
            SysObjectId = device.GetValueAsString("sysObjectID")
            SysName = device.GetValueAsString("sysName")
            ' The Bean key is spelled "FirmWareVersion".
            FWVersion = device.GetValueAsString("FirmWareVersion")
            ' The child Beans are passed as they come, and COpenApiInfo and CSnmpInfo call methods
            ' on them directly, so the device is expected to have both "OpenAPI" and "SNMP".
            OpenApiInfo = New COpenApiInfo(device.GetValueAsBean("OpenAPI"))
            ' The administrator keys sit directly on the device Bean, not in a child Bean, so the
            ' whole device is passed.
            AdminInfo = New CAdminInfo(device)
            SnmpInfo = New CSnmpInfo(device.GetValueAsBean("SNMP"))
        End Sub
    End Class

    ''' <summary>
    ''' OpenAPI設定 (機器情報の "OpenAPI")
    ''' </summary>
    Public Class COpenApiInfo
        ''' <summary>
        ''' Read from the key "SslOn".
        ''' </summary>
        Public SSLOn As Boolean
        Public Port As Integer
        Public SslPort As Integer
        Public OpenApiUserName As String
        Public OpenApiPassword As String
        Public SaveOpenApiUserPassword As Boolean
        Public KMNetHttpdOpenAPiUri As String
        Public KMNetHttpdOpenAPiSslUri As String
        ''' <summary>
        ''' Kept as a raw Object. CGetOpenApiVersion stores it as a ";"-separated string such as
        ''' "1.0;3.0", and it is not split here.
        ''' </summary>
        Public OpenApiVersionList As Object

        Public Sub New(ByVal openApi As Bean)
            SSLOn = openApi.GetValueAsBoolean("SslOn")
            Port = openApi.GetValueAsInteger("OpenApiPort")
            SslPort = openApi.GetValueAsInteger("OpenApiSslPort")
            ' The user name is read from the key "OpenApiLoginName".
            OpenApiUserName = openApi.GetValueAsString("OpenApiLoginName")
            OpenApiPassword = openApi.GetValueAsString("OpenApiPassword")
            SaveOpenApiUserPassword = openApi.GetValueAsBoolean("IsOpenApiPasswordSaved")
            ' The keys are spelled "OpenAPiUri" and "OpenAPiSslUri", exactly as in the Bean.
            KMNetHttpdOpenAPiUri = openApi.GetValueAsString("OpenAPiUri")
            KMNetHttpdOpenAPiSslUri = openApi.GetValueAsString("OpenAPiSslUri")
            OpenApiVersionList = openApi.GetValue("OpenApiVersionList")
        End Sub
    End Class

    ''' <summary>
    ''' 管理者設定
    ''' </summary>
    Public Class CAdminInfo
        Public Password As String
        Public SavePassword As Boolean

        Public Sub New(ByVal device As Bean)
            ' Read from "AdministratorPassword" exactly as the Bean stores it.
            Password = device.GetValueAsString("AdministratorPassword")
            SavePassword = device.GetValueAsBoolean("IsAdminPasswordSaved")
        End Sub
    End Class

    ''' <summary>
    ''' SNMP設定 (機器情報の "SNMP")
    ''' </summary>
    Public Class CSnmpInfo
        Public CommunityName As String
        Public UserName As String
        ''' <summary>
        ''' Read with GetValueAsInteger from "SnmpUdpPort". The v3 context name is not carried into
        ''' this class.
        ''' </summary>
        Public Port As Integer

        Public Sub New(ByVal snmp As Bean)
            CommunityName = snmp.GetValueAsString("SnmpReadCommunityName")
            UserName = snmp.GetValueAsString("SnmpV3DiscoveryUserName")
            Port = snmp.GetValueAsInteger("SnmpUdpPort")
        End Sub
    End Class
End Namespace
