''' <summary>
''' Recognises a device with a Fiery print controller by its sysOID. Fiery controllers answer with a
''' sysOID under the enterprise number of the controller's maker (2136); their network settings sit in the
''' 18334 tree like the Tigris family's.
''' </summary>
Public Class CDefineFiery

    Const SysOID_Start As String = "1.3.6.1.4.1.2136"

    ''' <summary>
    ''' Nothing is never a Fiery.
    ''' </summary>
    Public Shared Function IsFiery(ByVal targetOidStr As String) As Boolean
        Return OIDUtil.IsTarget(targetOidStr, SysOID_Start)
    End Function
End Class
