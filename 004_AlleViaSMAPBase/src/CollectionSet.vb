''' <summary>
''' A collection that tells its size.
''' </summary>
Public Interface ICountable
    Inherits IEnumerable
    ReadOnly Property Count() As Integer
End Interface

''' <summary>
''' A set kept in a hash table; it enumerates its values.
''' </summary>
Public MustInherit Class CollectionSet
    Implements ICountable, ICloneable

    Protected InnerHashTable As Hashtable

    Protected Sub New()
        InnerHashTable = New Hashtable()
    End Sub

    Protected Sub New(ByVal ht As Hashtable)
        InnerHashTable = ht
    End Sub

    Public Sub Add(ByVal item As Object)
        InnerHashTable(item) = item
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICountable.Count
        Get
            Return InnerHashTable.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return InnerHashTable.Values.GetEnumerator()
    End Function

    Public MustOverride Function Clone() As Object Implements ICloneable.Clone
End Class
