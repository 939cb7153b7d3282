''' <summary>
''' Reads name, location and IPv4 settings of a device no other family test accepts: the same requests as
''' the Tss2 family (2590 tree, boot protocol 0 or 2 on column .6), as CSetIpSettingNDL writes them.
''' </summary>
Public Class CGetSysNameSettingNDL
    Inherits CGetSysNameSettingTss2
End Class
