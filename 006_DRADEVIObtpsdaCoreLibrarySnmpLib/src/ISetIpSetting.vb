Imports nsoftware.IPWorks

''' <summary>
''' SetIp共通定義
''' </summary>
''' <remarks></remarks>
Public Interface ISetIpSetting
    ''' <summary>
    ''' SetIp用のSNMP情報を作成
    ''' </summary>
    ''' <param name="index">SET対象のインデックス</param>
    ''' <param name="ipAddress">IPアドレス</param>
    ''' <param name="target">SNMP情報</param>
    ''' <remarks></remarks>
    Sub SetIpRequest(ByVal index As Integer, ByVal ipAddress As String, ByVal target As Snmpmgr)

    ''' <summary>
    ''' SetIp用のitem名
    ''' </summary>
    ''' <returns>Item名</returns>
    ''' <remarks></remarks>
    Function GetItemName(ByVal index As Integer) As String

    ''' <summary>
    ''' BootProtocol自動取得項目
    ''' </summary>
    ''' <param name="ipAddress"></param>
    ''' <param name="target"></param>
    ''' <remarks></remarks>
    Sub SetBootProtocolAutoRequest(ByVal ipAddress As String, ByVal target As Snmpmgr)

    ''' <summary>
    ''' SetIpのResponseに応じた処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub OnSetIpResponse(ByVal sender As Object, ByVal e As SnmpmgrResponseEventArgs)

    ''' <summary>SetIP結果</summary>
    Property Result() As Boolean

    ''' <summary>
    '''  対応デバイスか判別するためのSysOID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns><remarks></remarks>
    Property SysOID() As String

    ''' <summary>
    ''' IPアドレス
    ''' </summary>
    ''' <remarks></remarks>
    Property IP() As String
    ''' <summary>サブネットマスク</summary>
    Property Subnet() As String
    ''' <summary>ゲートウェイ</summary>
    Property Gateway() As String

    '<summary>
    'V4のIPアドレスの取得モード
    '</summary>
    '<value></value>
    '<returns></returns>
    '<remarks></remarks>
    Property BootProtocolEnable() As Integer

    ''' <summary>
    ''' Boolean form of the IPv4 acquisition mode alongside the integer BootProtocolEnable. The
    ''' contract leaves it to each implementation to keep the two consistent.
    ''' SetBootProtocolAutoRequest builds the request for automatic mode.
    ''' </summary>
    Property IsBootProtocolAuto() As Boolean

    ''' <summary>
    ''' セットするSNMP信号の回数を返す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property SetCount() As Integer
End Interface
