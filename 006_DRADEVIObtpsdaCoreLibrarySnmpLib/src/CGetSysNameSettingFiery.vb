''' <summary>
''' Reads name, location and IPv4 settings of a device with a Fiery controller: the same requests as the
''' Tigris family (18334 tree, boot protocol 0 or 2 on column .6), as CSetIpSettingFiery writes them.
''' </summary>
Public Class CGetSysNameSettingFiery
    Inherits CGetSysNameSettingTigris
End Class
