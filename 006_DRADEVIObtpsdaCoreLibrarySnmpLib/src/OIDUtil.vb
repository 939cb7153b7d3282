''' <summary>
''' OID helpers for the family tests (CDefineTss2, CDefineTigris, CDefineFiery).
''' </summary>
Public Class OIDUtil

    ''' <summary>
    ''' True when oid is baseOid itself or lies under it, compared arc by arc
    ''' ("1.3.6.1.4.1.18334.1.10" is not under "1.3.6.1.4.1.18334.1.1").
    ''' </summary>
    Public Shared Function IsTarget(ByVal oid As String, ByVal baseOid As String) As Boolean
        If oid Is Nothing OrElse baseOid Is Nothing Then
            Return False
        End If
        Return oid.Equals(baseOid) OrElse oid.StartsWith(baseOid & ".")
    End Function
End Class
