''' <summary>
''' HashTable用Collection.
''' </summary>
Public Class HashtableCollection
    Inherits CollectionBase
    Implements ICloneable

    ''' <summary>
    ''' インデクサ.
    ''' </summary>
    ''' <param name="index">インデックス.</param>
    ''' <value>値</value>
    Default Property Item(ByVal index As Integer) As Hashtable
        Get
            ' The index must be in range, or CollectionBase throws
            ' ArgumentOutOfRangeException.
            Return CType(List(index), Hashtable)
        End Get
        Set(ByVal value As Hashtable)
            List(index) = value
        End Set
    End Property

    ''' <summary>
    ''' 追加する.
    ''' </summary>
    ''' <param name="value">値.</param>
    Function Add(ByVal value As Hashtable) As Integer
        ' CollectionBase rejects Nothing with ArgumentNullException, so the list never holds a
        ' null table.
        Return List.Add(value)
    End Function

    ''' <summary>
    ''' IndexOf
    ''' </summary>
    ''' <param name="value">値</param>
    Function IndexOf(ByVal value As Hashtable) As Integer
        ' Hashtable does not override Equals, so IndexOf, Contains and Remove match by
        ' reference, not by content.
        Return List.IndexOf(value)
    End Function

    ''' <summary>
    ''' 挿入する.
    ''' </summary>
    ''' <param name="index">インデックス.</param>
    ''' <param name="value">値</param>
    Sub Insert(ByVal index As Integer, ByVal value As Hashtable)
        List.Insert(index, value)
    End Sub

    ''' <summary>
    ''' 削除する.
    ''' </summary>
    ''' <param name="value">削除した後利用されない値.</param>
    Sub Remove(ByVal value As Hashtable)
        ' CollectionBase throws ArgumentException when the table is not in the list.
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' 所有する.
    ''' </summary>
    ''' <param name="value">値.</param>
    Function Contains(ByVal value As Hashtable) As Boolean
        Return List.Contains(value)
    End Function

    ''' <summary>
    ''' クローンする.
    ''' </summary>
    ''' <returns>クローンオブジェクト.</returns>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Dim clonedCollection As New HashtableCollection
        ' Each table is copied into a new Hashtable, but the values are shared, not cloned,
        ' and the copy uses the default comparer.
        For Each Col As Hashtable In List
            Dim clonedHash As New Hashtable
            ' Every key must be a String or the loop throws InvalidCastException.
            For Each pedName As String In Col.Keys
                clonedHash.Item(pedName) = Col.Item(pedName)
            Next
            clonedCollection.Add(clonedHash)
        Next
        Return clonedCollection
    End Function
End Class
