Namespace SNMP
''' <summary>
''' The addresses a search setting is being sent to, such as "192.0.2.1 - 192.0.2.255".
''' </summary>
Public Class StatusUpdateEventArgs
    Inherits EventArgs

    Public Property StatusString As String
End Class
End Namespace
