' Decides whether two device records describe the same device by comparing their MacAddress,
' HostAddress and IPv4 values, and searches a list with that test. The list searches call the
' two-record comparison, which checks the three items in that order and stops at the first match.
Imports DRADEVIO.bt.psda.Core.DataContainer.BeanDefine

Namespace Utility
Public Class CDeviceUtility

    ''' <summary>
    ''' The device list have duplicate item.
    ''' </summary>
    Public Shared Function IsDuplicate(ByVal target As Bean, _
                                       ByVal sourceList As List(Of Bean)) As Boolean
        ' An empty list returns False.
        For Each source As Bean In sourceList
            If (IsDuplicate(target, source)) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function GetSameDeviceKey(ByVal target As Bean, _
                                       ByVal sourceList As List(Of Bean)) As String
        ' Returns the Key of the matching list entry, not the target's key. With no match or an
        ' empty list, it returns an empty string.
        For Each source As Bean In sourceList
            If (IsDuplicate(target, source)) Then
                Return source.GetValueAsString("Key")

            End If
        Next
        Return ""
    End Function

    ''' <summary>
    '''   Compare the device info. If device den this device info return TRUE.
    ''' </summary>
    ''' <param name="source">source device info</param>
    ''' <param name="dest">dest device info</param>
    Public Shared Function IsDuplicate(ByVal source As Bean, ByVal dest As Bean) As Boolean

        ' One shared value is enough: records with different MAC addresses but the same IPv4 still
        ' count as duplicates.
        If (IsDuplicate(source, dest, "MacAddress")) Then
            Return True
        End If
        If (IsDuplicate(source, dest, "HostAddress")) Then
            Return True
        End If
        If (IsDuplicate(source, dest, "IPv4")) Then
            Return True
        End If
        Return False

    End Function

    Private Shared Function IsDuplicate(ByVal source As Bean, ByVal dest As Bean, ByVal itemName As String) As Boolean
        Dim sValue As String
        Dim dValue As String
        sValue = source.GetValueAsString(itemName)
        dValue = dest.GetValueAsString(itemName)

        ' A missing or empty value on either side never matches, so two records that both lack an
        ' item are not duplicates by it.
        If (sValue Is Nothing) Then
            Return False
        End If
        If String.Empty.Equals(sValue) Then
            Return False
        End If
        If (dValue Is Nothing) Then
            Return False
        End If
        If String.Empty.Equals(dValue) Then
            Return False
        End If
        ' The comparison is ordinal and case-sensitive, so the same text in upper and lower case
        ' does not match.
        If sValue.Equals(dValue) Then
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
