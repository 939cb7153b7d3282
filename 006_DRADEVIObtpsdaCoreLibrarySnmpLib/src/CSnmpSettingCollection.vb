''' <summary>
''' Typed list of CSnmpSetting built on CollectionBase, where each member forwards to the inherited
''' List.
''' </summary>
Public Class CSnmpSettingCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As CSnmpSetting
        Get
            ' The cast throws if an item of another type was stored through the untyped IList
            ' interface. Add returns the index that List.Add assigns to the new item.
            Return CType(List(index), CSnmpSetting)
        End Get
        Set(ByVal value As CSnmpSetting)
            List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As CSnmpSetting) As Integer
        Return List.Add(value)
    End Function

    Public Function IndexOf(ByVal value As CSnmpSetting) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As CSnmpSetting)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As CSnmpSetting)
        List.Remove(value)
    End Sub

    Public Function Contains(ByVal value As CSnmpSetting) As Boolean
        Return List.Contains(value)
    End Function

End Class
