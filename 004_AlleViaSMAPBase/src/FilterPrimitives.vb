Option Explicit On
Option Strict On
Imports AlleVia.Common.Streams
''' <summary>
''' The base class for all filters: a collection of filter terms
''' </summary>    
''' <remarks></remarks>
Public MustInherit Class BaseFilter
    Inherits Expression
    Implements I_FilterCloneable
    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseFilter"/> class.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()


    End Sub
#Region "ICloneable interface"
    ''' <summary>
    ''' Makes a clone of this filter, so that the clone can be edited without affectng the original.
    ''' </summary>
    ''' <returns>Another filter object, identical to this one, as an Object instance.</returns>
    ''' <remarks></remarks>
    Public MustOverride Function Clone() As Object Implements ICloneable.Clone

    Public MustOverride Function Clone(ByVal types() As PROP_CLASS) As Object Implements I_FilterCloneable.Clone

    ''' <summary>
    ''' Cloned terms are appended to destFilter without clearing it first, so any terms already
    ''' there stay. Each term's Clone must return a FilterTerm, or the CType throws.
    ''' </summary>
    Public Sub CloneTerms(ByVal destFilter As BaseFilter)
        For Each term As FilterTerm In InnerList
            destFilter.Add(CType(term.Clone, FilterTerm))
        Next
    End Sub

    ''' <summary>
    ''' Same as CloneTerms above, except each term receives types through its own Clone(types).
    ''' </summary>
    Public Sub CloneTerms(ByVal destFilter As BaseFilter, ByVal types() As PROP_CLASS)
        For Each term As FilterTerm In InnerList
            destFilter.Add(CType(term.Clone(types), FilterTerm))
        Next
    End Sub

#End Region
End Class
''' <summary>
''' A filter in Disjunctive Normal Form: a collection of conjunctive terms, 
''' containing watercategory, design method, structure method and containment.
''' Normally, the containment clauses are Nothing in DNF filters.  They are included
''' in case a DNF filter is ever reused as a CNF filter.
''' </summary>
''' <remarks></remarks>
Public Class DNFFilter
    Inherits BaseFilter
#Region " Public methods "

    ''' <summary>
    ''' Adds a conjunctive DNF term to the filter's list of conjunctions
    ''' </summary>
    ''' <param name="term"></param>
    ''' <remarks></remarks>
    Public Overloads Sub Add(ByVal term As DNFFilterTerm)
        MyBase.Add(term)
    End Sub

    ''' <summary>
    ''' Removes the specified term.
    ''' </summary>
    ''' <param name="term">The term.</param>
    ''' <remarks></remarks>
    Public Overloads Sub Remove(ByVal term As DNFFilterTerm)
        MyBase.Remove(term)
    End Sub

    ''' <summary>
    ''' Gets the <see cref="AlleVia.SMAP.Base.DNFFilterTerm"/> with the specified index.
    ''' </summary>
    ''' <value></value>
    Default Public ReadOnly Property Item(ByVal index As Integer) As DNFFilterTerm
        Get
            Return CType(List(index), DNFFilterTerm)
        End Get
    End Property

#End Region

#Region " Protected Designation Methods "

    ''' <summary>
    ''' Gets the log operator between the terms of this filter: it is 'OR' for DNF
    ''' </summary>
    ''' <value>The log operator.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property LogOperator() As String
        Get
            Return "OR"
        End Get
    End Property

#End Region
#Region "Specific Filter Derivations"
    ''' <summary>
    ''' Gets the filter for the given categories.
    ''' </summary>
    ''' <param name="cats">The cats.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilterForCats(ByVal cats As I_CatArray) As DNFFilter
        Dim nf As New DNFFilter
        Dim t As DNFFilterTerm
        ' Every entry must be a DNFFilterTerm, or the loop conversion throws.
        For Each df As DNFFilterTerm In MyBase.List
            ' A term is kept when it shares at least one category with cats. If no term matches,
            ' an empty filter is returned.
            If (cats.Any(Function(cat) df.Cats.Contains(cat))) Then
                ' The new term's categories come from the matching term's own list, not from cats.
                ' Its clauses are copied onto it afterwards.
                Dim L As CatList = df.Cats.NewList
                t = New DNFFilterTerm(L)
                df.CloneClauses(t)
                nf.Add(t)
            End If
        Next
        Return nf
    End Function
#End Region

    Public Overrides Function Clone() As Object
        ' A new DNFFilter is built so the clone keeps the DNF type and its OR operator.
        Dim c As New DNFFilter()
        CloneTerms(c)
        Return c
    End Function

    Public Overrides Function Clone(ByVal types() As PROP_CLASS) As Object
        Dim c As New DNFFilter()
        CloneTerms(c, types)
        Return c
    End Function
End Class

''' <summary>
''' A filter in conjunctive normal form: a collection of disjunctive terms containing
''' property and value possibilities.
''' </summary>
''' <remarks></remarks>
Public Class CNFFilter
    Inherits BaseFilter
#Region " Public methods "
    ''' <summary>
    ''' Adds a disjunctive CNF term to the filter's list of conjunctions.
    ''' </summary>
    ''' <param name="term">The term.</param>
    ''' <remarks></remarks>
    Public Overloads Sub Add(ByVal term As CNFFilterTerm)
        MyBase.Add(term)
    End Sub

    ''' <summary>
    ''' Removes the specified term.
    ''' </summary>
    ''' <param name="term">The term.</param>
    ''' <remarks></remarks>
    Public Overloads Sub Remove(ByVal term As CNFFilterTerm)
        MyBase.Remove(term)
    End Sub

    ''' <summary>
    ''' Gets the <see cref="AlleVia.SMAP.Base.CNFFilterTerm"/> with the specified index.
    ''' </summary>
    ''' <value></value>
    Default Public ReadOnly Property Item(ByVal index As Integer) As CNFFilterTerm
        Get
            Return CType(MyBase.List(index), CNFFilterTerm)
        End Get
    End Property

#End Region

#Region " Protected Designation Methods "

    ''' <summary>
    ''' Gets the log operator between the terms of this filter: it is 'AND' for CNF.
    ''' </summary>
    ''' <value>The log operator.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property LogOperator() As String
        Get
            Return "AND"
        End Get
    End Property
#End Region

    Public Overrides Function Clone() As Object
        Dim c As New CNFFilter()
        CloneTerms(c)
        Return c
    End Function

    Public Overrides Function Clone(ByVal types() As PROP_CLASS) As Object
        Dim c As New CNFFilter()
        CloneTerms(c, types)
        Return c
    End Function
End Class
