Namespace SNMP
''' <summary>
''' A device found (DiscoverEnd False), or the end of the whole search (DiscoverEnd True, no device).
''' </summary>
Public Class DeviceDiscoverEventArgs
    Inherits EventArgs

    Public Property DiscoveredDevice As DataModel.CSnmpDevice
    Public Property DiscoverEnd As Boolean
End Class
End Namespace
