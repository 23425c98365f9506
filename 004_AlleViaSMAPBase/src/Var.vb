''' <summary>
''' CharValue pairs a characteristic GUID with a value of any type. CatValues is a Hashtable of
''' these values, keyed by that GUID and tagged with the category's GUIDVer. The indexer casts
''' stored entries back to CharValue.
''' </summary>
Public Class CharValue
    Protected charact As String
    Protected val As Object

    Public Sub New(ByVal CharGUID As String)
        charact = CharGUID
    End Sub

    Public ReadOnly Property CharGUID() As String
        Get
            Return charact
        End Get
    End Property

    Public Property Value() As Object
        Get
            Return val
        End Get
        Set(ByVal value As Object)
            val = value
        End Set
    End Property
End Class

Public Class CatValues
    Inherits Hashtable

    Protected categ As GUIDVer

    Public Sub New(ByVal CatGUIDVer As GUIDVer)
        categ = CatGUIDVer
    End Sub

    Public Overloads Sub Add(ByVal value As CharValue)
        ' The key comes from CharGUID, so a second value for the same GUID makes Hashtable.Add
        ' throw ArgumentException.
        MyBase.Add(value.CharGUID, value)
    End Sub

    Public ReadOnly Property CategoryGUIDVer() As GUIDVer
        Get
            Return categ
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal CharGUID As String) As CharValue
        Get
            ' A missing GUID gives Nothing; an entry that is not a CharValue, added through base
            ' members, throws InvalidCastException.
            Return CType(MyBase.Item(CharGUID), CharValue)
        End Get
    End Property
End Class
