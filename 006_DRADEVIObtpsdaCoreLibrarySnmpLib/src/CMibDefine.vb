''' <summary>
''' Holds SNMP object ids used by the device-setting classes. The MIB-II system ids end in ".0" and
''' are used as they stand. The KM address, subnet, gateway and boot-protocol ids name table columns
''' without an instance, so callers append ".1" both when requesting and when matching replies. The
''' IPv6 ids already carry their instance and are used unchanged.
''' </summary>
Public Class CMibDefine

    Public Const OID_KM_IPADDRESS As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.3"
    Public Const OID_KM_SUBNET As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.4"
    Public Const OID_KM_GATEWAY As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.5"
    Public Const OID_KM_USE_BOOT_PROTOCOL As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6"
    Public Const OID_KM_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7"

    Public Const OID_MIB2_SYSOID As String = "1.3.6.1.2.1.1.2.0"
    Public Const OID_MIB2_SYSNAME As String = "1.3.6.1.2.1.1.5.0"
    Public Const OID_MIB2_SYSLOCATION As String = "1.3.6.1.2.1.1.6.0"

    ' IPv6対応 
    Public Const OID_KMIPVERSION As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.3.0"
    Public Const OID_IPV6AUTO As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.2.1"
    Public Const OID_IPV6GLOBAL As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.3.1"
    Public Const OID_IPV6LOCAL As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.4.1"
    Public Const OID_IPV6ROUTER As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.5.1"
    Public Const OID_IPV6PREFIX As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.4.1.6.1"

End Class
