''' <summary>
''' Carries the IP address, subnet, gateway and boot-protocol value to be written to a device, and
''' remembers which of them were assigned. Each property setter stores the value and raises its
''' public Update flag even when the value is unchanged. GetUpdateCount counts the raised flags, so
''' it ranges from 0 to 4; setting IP and Gateway, for example, gives 2. The flags are public
''' fields, so a caller can clear them without touching the values.
''' </summary>
Public Class CIPSettingInfo

    Public UpdateIP As Boolean = False
    Public UpdateSubnet As Boolean = False
    Public UpdateGateway As Boolean = False
    Public UpdateBootProtocolEnable As Boolean = False

    Private m_IP As String
    Private m_Subnet As String
    Private m_Gateway As String
    Private m_BootProtocolEnable As Integer


    Public Property IP() As String
        Get
            Return Me.m_IP
        End Get
        Set(ByVal Value As String)
            Me.m_IP = Value
            Me.UpdateIP = True
        End Set
    End Property

    Public Property Subnet() As String
        Get
            Return Me.m_Subnet
        End Get
        Set(ByVal Value As String)
            Me.m_Subnet = Value
            Me.UpdateSubnet = True
        End Set
    End Property

    Public Property Gateway() As String
        Get
            Return Me.m_Gateway
        End Get
        Set(ByVal Value As String)
            Me.m_Gateway = Value
            Me.UpdateGateway = True
        End Set
    End Property

    Public Property BootProtocolEnable() As Integer
        Get
            Return Me.m_BootProtocolEnable
        End Get
        Set(ByVal Value As Integer)
            Me.m_BootProtocolEnable = Value
            Me.UpdateBootProtocolEnable = True
        End Set
    End Property

    ''' <summary>
    ''' SETするOIDの数を取得する
    ''' </summary>
    ''' <returns>SETするOIDの数</returns>
    ''' <remarks></remarks>
    Public Function GetUpdateCount() As Integer

        ' Each raised flag adds one, and the order of the checks does not affect the total.
        Dim count As Integer = 0

        If Me.UpdateBootProtocolEnable Then
            count = count + 1
        End If

        If Me.UpdateGateway Then
            count = count + 1
        End If

        If Me.UpdateIP Then
            count = count + 1
        End If

        If Me.UpdateSubnet Then
            count = count + 1
        End If

        Return count

    End Function

End Class
