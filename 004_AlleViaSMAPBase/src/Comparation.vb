''' <summary>
''' Comparison operators a filter condition can name. ComparationClass.FromString maps symbol text
''' such as &gt;= or != onto them.
''' </summary>
Public Enum Comparation
    C_EQUAL = 0
    C_FIRST_LESS
    C_FIRST_LESS_OR_EQUAL
    C_LESS
    C_LESS_OR_EQUAL
    C_FIRST_GREATER
    C_FIRST_GREATER_OR_EQUAL
    C_GREATER
    C_GREATER_OR_EQUAL
    C_UNEQUAL
    C_LIKE
    C_EMPTY
    C_CONTAINS
    NCONTAINED
End Enum

''' <summary>
''' The comparator written as text: a sign (=, <, <=, >, >=, <>, like) or a member name.
''' </summary>
Public Class ComparationClass
    Public Shared Function FromString(ByVal s As String) As Comparation
        Select Case s.Trim.ToLowerInvariant
            Case "=", "==" : Return Comparation.C_EQUAL
            Case "<" : Return Comparation.C_LESS
            Case "<=" : Return Comparation.C_LESS_OR_EQUAL
            Case ">" : Return Comparation.C_GREATER
            Case ">=" : Return Comparation.C_GREATER_OR_EQUAL
            Case "<>", "!=" : Return Comparation.C_UNEQUAL
            Case "like" : Return Comparation.C_LIKE
            ' Other text goes to Enum.Parse, which ignores case. So c_contains gives C_CONTAINS,
            ' and a digit string such as 3 gives C_LESS by its value. Unknown text throws
            ' ArgumentException.
            Case Else : Return CType([Enum].Parse(GetType(Comparation), s.Trim, True), Comparation)
        End Select
    End Function
End Class
