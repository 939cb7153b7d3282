Imports System.Net
Imports System.Net.Sockets
Imports DeviceStandIn

''' <summary>
''' Starts the stand-in printer's SNMP agent for a test, on loopback addresses only.
''' </summary>
Friend Module StandIn

    ''' <summary>sysObjectIDs that pick each family (see CDefineFiery, CDefineTigris and the Tougou prefix).</summary>
    Public Const FierySysOID As String = "1.3.6.1.4.1.2136.2.1"
    Public Const TigrisSysOID As String = "1.3.6.1.4.1.18334.1.2.1.1.5"
    Public Const TougouSysOID As String = "1.3.6.1.4.1.18334.1.2.1.2.1.1"
    Public Const OtherSysOID As String = "1.3.6.1.4.1.99999.1"

    Public Const OID_USE_BOOT_PROTOCOL As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.6.1"
    Public Const OID_BOOT_PROTOCOL_ENABLE As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.7.1"
    Public Const OID_NDL_SUBNET As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.4.1"
    Public Const OID_NDL_BOOT_PROTOCOL As String = "1.3.6.1.4.1.2590.1.1.2.1.5.7.1.1.1.6.1"

    ''' <summary>On 127.0.0.1 and a free UDP port, for the classes whose port can be set.</summary>
    Public Function StartAgent() As SnmpAgent
        Dim agent As New SnmpAgent()
        agent.Start(IPAddress.Loopback, 0)
        Return agent
    End Function

    ''' <summary>
    ''' On UDP 161 of a loopback address of its own (127.0.x.y), for the classes that always send to port 161.
    ''' </summary>
    Public Function StartAgentOn161(ByRef host As String) As SnmpAgent
        Dim rnd As New Random()
        For attempt As Integer = 1 To 10
            host = String.Format("127.0.{0}.{1}", rnd.Next(16, 250), rnd.Next(1, 254))
            Dim agent As New SnmpAgent()
            Try
                agent.Start(IPAddress.Parse(host), 161)
                Return agent
            Catch ex As SocketException
            End Try
        Next
        Throw New InvalidOperationException("no loopback address with UDP 161 free")
    End Function

    ''' <summary>Waits up to 5 s for a condition that another thread makes true.</summary>
    Public Function WaitUntil(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit = DateTime.UtcNow.AddSeconds(5)
        While Not condition()
            If DateTime.UtcNow > limit Then Return False
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function
End Module
