Imports nsoftware.IPWorks

''' <summary>
''' Contract for an object that builds SNMP requests for a device and reads back its system
''' name, location and IPv4 and IPv6 address settings. Result holds the outcome of the response
''' handling.
''' </summary>
Public Interface IGetSysNameSetting
    ''' <summary>
    ''' SetIp用のSNMP情報を作成
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="target"></param>
    ''' <remarks></remarks>
    Sub SetRequest(ByVal ipAddress As String, ByVal target As Snmpmgr)

    ''' <summary>
    ''' IPv6 variant of SetRequest with the same parameters. SupportIpv6Request reports whether
    ''' the implementation offers IPv6 requests.
    ''' </summary>
    Sub SetRequestForV6(ByVal ipAddress As String, ByVal target As Snmpmgr)
    ''' <summary>
    ''' Responseに応じた処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub OnGetIpResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)

    ''' <summary>SetIP結果</summary>
    Property Result() As Boolean

    ''' <summary>
    ''' 対応デバイスか判別するためのDevice ID (1.3.6.1.4.1.18334.1.1.1.1.2.0)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SysOID() As String

    ''' <summary>
    ''' System Name
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SysName() As String
    ''' <summary>
    ''' System Location
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SysLocation() As String

    ''' <summary>サブネットマスク</summary>
    Property Subnet() As String
    ''' <summary>ゲートウェイ</summary>
    Property Gateway() As String

    ''' <summary>
    ''' Ipアドレスの取得モード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property BootProtocolEnable() As Integer

    ''' <summary>
    ''' Boolean counterpart of the integer BootProtocolEnable. The interface does not tie the
    ''' two together, so each implementation must keep them in step.
    ''' </summary>
    Property IsBootProtocolAuto() As Boolean

    '<summary>
    'V6の有効化の1=>Enable, 2=>Disable
    '</summary>
    '<value></value>
    '<returns></returns>
    '<remarks></remarks>
    Property EnableIpv6() As Boolean

    '<summary>
    'V6のIPアドレスの取得モード
    '</summary>
    '<value></value>
    '<returns></returns>
    '<remarks></remarks>
    Property IsIpv6Auto() As Boolean

    ''' <summary>
    ''' global address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property IpV6Global() As String

    ''' <summary>
    ''' link local Address
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Ipv6Local() As String

    ''' <summary>
    ''' router Address
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Ipv6Router() As String

    ''' <summary>
    ''' Prefixの取得モード
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Ipv6Prefix() As Integer

    ''' <summary>
    ''' This is read-only, so callers can only ask whether IPv6 requests are supported. They
    ''' cannot switch support on or off.
    ''' </summary>
    ReadOnly Property SupportIpv6Request() As Boolean
End Interface
