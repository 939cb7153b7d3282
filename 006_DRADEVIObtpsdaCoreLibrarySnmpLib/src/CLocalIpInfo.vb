''' <summary>
''' Picks a local Ethernet adapter through the IPWorks Ipinfo component and copies its device index,
''' address, subnet, gateway and MAC address into public fields. Init walks every adapter and keeps
''' the Ethernet one with the lowest device index; the strict less-than keeps the first adapter on a
''' tie. With no Ethernet adapter, the fields keep their previous values.
''' </summary>
Public Class CLocalIpInfo

    Public DeviceIndex As Integer
    Public IPAddress As String
    Public Subnet As String
    Public Gateway As String
    Public MACAddress As String

    Private Const TYPE_ETHER As String = "ETHERNET"

    Public Sub New()
    End Sub

    Public Sub Init()
        Dim ipInfo As nsoftware.IPWorks.Ipinfo = New nsoftware.IPWorks.Ipinfo()
        Dim idx As Integer

        Dim deviceIndex_uitl As Integer = Integer.MaxValue

        For idx = 1 To ipInfo.AdapterCount
            ' Setting AdapterIndex selects which adapter the Adapter* properties report, so it
            ' must come before the reads below.
            ipInfo.AdapterIndex = idx

            If TYPE_ETHER.Equals(ipInfo.AdapterType) Then

                If ipInfo.AdapterDeviceIndex < deviceIndex_uitl Then
                    deviceIndex_uitl = ipInfo.AdapterDeviceIndex

                    Me.DeviceIndex = deviceIndex_uitl
                    Me.IPAddress = ipInfo.AdapterIPAddress
                    Me.Subnet = ipInfo.AdapterSubnetMask
                    Me.MACAddress = ipInfo.AdapterPhysicalAddress
                    Me.Gateway = ipInfo.AdapterGateway
                End If

            End If
        Next
    End Sub
End Class
