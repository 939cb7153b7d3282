''' <summary>
''' Recognises the Tigris device family by its sysOID. No Tigris sysOID is known; the prefix below is an
''' assumed subtree of the 18334 products that the Tougou test would otherwise take.
''' </summary>
Public Class CDefineTigris

    Const SysOID_Start As String = "1.3.6.1.4.1.18334.1.2.1.1"

    ''' <summary>
    ''' Nothing is never a target.
    ''' </summary>
    Public Shared Function IsTarget(ByVal targetOidStr As String) As Boolean
        Return OIDUtil.IsTarget(targetOidStr, SysOID_Start)
    End Function
End Class
