''' <summary>
''' Supplies fixed OIDs for one device family's name and location values, and decides whether a
''' sysObjectID belongs to that family by testing it against two prefix constants.
''' </summary>
Public Class CDefineTss2
 
    Public Shared ReadOnly Property GetSysNameOID_STR() As String
        Get
            Return "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.1"
        End Get
    End Property

    Public Shared ReadOnly Property SysLocationOID_STR() As String
        Get
            Return "1.3.6.1.4.1.18334.1.1.2.1.5.7.1.1.1.2"
        End Get

    End Property

    ''' <summary>
    ''' Nothing gives False without calling OIDUtil; otherwise the result is True when
    ''' OIDUtil.IsTarget accepts the OID against either the system prefix or the management prefix.
    ''' </summary>
    Public Shared Function IsTarget(ByVal targetOidStr As String) As Boolean
        If targetOidStr Is Nothing Then
            Return False
        End If
        If OIDUtil.IsTarget(targetOidStr, SysOID_Start) OrElse _
         OIDUtil.IsTarget(targetOidStr, MgmtSysOID_Start) Then
            Return True
        End If

        Return False

    End Function


    Const SysOID_Start As String = "1.3.6.1.4.1.18334.1.1.2.1.5.7.1"
    Const MgmtSysOID_Start As String = "1.3.6.1.4.1.18334.1.1.6.1.4.4.1"
End Class
