Imports DRADEVIO.bt.psda.Core.Library.SnmpLib

Namespace Utility
''' <summary>
''' This machine's own address and subnet mask, for the default search settings. It only reads
''' the adapter data (SnmpLib's CLocalIpInfo: the Ethernet adapter with the lowest index).
''' </summary>
Public Class NetworkUtility
    Private m_LocalIpInfo As New CLocalIpInfo

    ''' <summary>
    ''' Reads the adapter data; call it before MyIpAddress and SubnetMask. With no Ethernet adapter
    ''' both stay Nothing.
    ''' </summary>
    Public Sub GetLocalGatewayAndSubnet()
        m_LocalIpInfo.Init()
    End Sub

    Public Function MyIpAddress() As String
        Return m_LocalIpInfo.IPAddress
    End Function

    Public ReadOnly Property SubnetMask() As String
        Get
            Return m_LocalIpInfo.Subnet
        End Get
    End Property
End Class
End Namespace
