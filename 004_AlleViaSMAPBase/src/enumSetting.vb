' Defines a typed ArrayList of Language values, plus a plain holder for an import template's
' extension, name and path.
Imports AlleVia.Common
Public Class ArrSupportedLanguages
    Inherits ArrayList

    ''' <summary>
    ''' Stored items are cast back to Language, so an item of another type added through the base
    ''' list's methods would fail here.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As AlleVia.Common.Language
        Get
            Return CType(MyBase.Item(index), AlleVia.Common.Language)

        End Get
        Set(ByVal Value As AlleVia.Common.Language)
            MyBase.Item(index) = Value

        End Set
    End Property


    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Fills the new list with AR's elements in order. Adding or removing items in one list
    ''' afterwards leaves the other's membership unchanged.
    ''' </summary>
    Public Sub New(ByVal AR As ArrSupportedLanguages)
        MyBase.New(CType(AR, ICollection))

    End Sub

    ''' <summary>
    ''' Returns the index at which the value was added.
    ''' </summary>
    Public Overloads Function Add(ByVal ID_prop As AlleVia.Common.Language) As Integer
        Return (MyBase.Add(ID_prop))

    End Function

    Public Overloads Function Contains(ByVal ID_prop As AlleVia.Common.Language) As Boolean
        Return (MyBase.Contains(ID_prop))
    End Function

End Class

Public Class CustomImportTemplate
    Public Property Extension As String
    Public Property Name As String
    Public Property Path As String
End Class
