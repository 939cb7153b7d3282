''' <summary>
''' Holds what was learned about one device: its addresses, names, OIDs, raw MIB values in a
''' hashtable created per instance, and Open API port details.
''' </summary>
Public Class CSNMPDevice
    Public IPAddress As String
    Public SysOID As String
    Public SysName As String
    Public SysDescription As String
    Public MacAddress As String
    Public MibData As Hashtable = New Hashtable()
    Public OapPortNo As Integer
    Public OapIsSsl As Boolean
    Public OpenApiVersionList As String
    Public SysLocation As String

    Public Overrides Function ToString() As String
        Return String.Format("{0}({1})", IPAddress, MacAddress)
    End Function

End Class
