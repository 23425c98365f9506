' Helper collections and small value types. FlexGridNodeSiblingCollection walks every node on the
' same level as a grid row's node, starting from the first sibling. The Countable wrappers present
' an IDictionary, a StringDictionary or a StringCollection through ICountable and enumerate
' values, not keys. ProgressStatus is an immutable progress snapshot in which each step returns a
' new value, and ProgressEventArgs hands out a read-only list of them. IDSet and GUIDSet are
' hashtable sets of integer IDs and GUID strings; OrderedGuidSet adds a parallel list that keeps
' insertion order.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports AlleVia.Common.Streams

Public Class FlexGridNodeSiblingCollection
    Implements IEnumerable

    Protected gridRow As C1.Win.C1FlexGrid.Row

    ''' <summary>
    ''' A collection built this way has no Row, so its enumerator yields nothing until Row is set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal gridRow As C1.Win.C1FlexGrid.Row)
        Me.New()
        Me.gridRow = gridRow
    End Sub

    Public Property Row() As C1.Win.C1FlexGrid.Row
        Get
            Return gridRow
        End Get
        Set(ByVal value As C1.Win.C1FlexGrid.Row)
            gridRow = value
        End Set
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' Each call builds a fresh enumerator, so changing Row affects later loops only.
        Return New FlexGridNodeSiblingEnumerator(gridRow)
    End Function

    Public Class FlexGridNodeSiblingEnumerator
        Implements IEnumerator

        Protected firstNode As C1.Win.C1FlexGrid.Node
        Protected currNode As C1.Win.C1FlexGrid.Node
        Protected nextNode As C1.Win.C1FlexGrid.Node

        Public Sub New(ByVal gridRow As C1.Win.C1FlexGrid.Row)
            ' For a null row, or a row that is not a tree node, firstNode stays Nothing and
            ' MoveNext returns False at once.
            If gridRow IsNot Nothing AndAlso gridRow.IsNode Then
                firstNode = gridRow.Node.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.FirstSibling)
                ' When no first sibling is reported, the row's own node becomes the starting
                ' point.
                If firstNode Is Nothing Then
                    firstNode = gridRow.Node
                End If
                Reset()
            End If
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return currNode
            End Get
        End Property

        ''' <summary>
        ''' The next sibling is fetched one step ahead. For siblings A, B and C the calls yield A,
        ''' then B, then C, then False. Current is Nothing before the first call.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            currNode = nextNode
            If currNode Is Nothing Then
                Return False
            Else
                nextNode = currNode.GetNode(C1.Win.C1FlexGrid.NodeTypeEnum.NextSibling)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Only the look-ahead is rewound; Current keeps its last node until the next MoveNext.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            nextNode = firstNode
        End Sub
    End Class
End Class

Public Class CountableWrapDict
    Implements ICountable

    Protected mDict As IDictionary

    Public Sub New(ByVal dict As IDictionary)
        ' The dictionary is wrapped, not copied; changes made through Dictionary or by the caller
        ' show up in Count and in enumeration.
        mDict = dict
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICountable.Count
        Get
            Return mDict.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements ICountable.GetEnumerator
        Return mDict.Values.GetEnumerator()
    End Function

    Public ReadOnly Property Dictionary() As IDictionary
        Get
            Return mDict
        End Get
    End Property
End Class

Public Class CountableWrapStringDict
    Implements ICountable

    Protected mDict As StringDictionary

    Public Sub New(ByVal list As String())
        ' Each string is both key and value. StringDictionary keys ignore case, so "A" followed by
        ' "a" makes Add throw ArgumentException. A null list gives an empty dictionary.
        mDict = New StringDictionary()
        If list IsNot Nothing Then
            For Each s As String In list
                mDict.Add(s, s)
            Next
        End If
    End Sub

    Public Sub New(ByVal dict As StringDictionary)
        mDict = dict
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICountable.Count
        Get
            Return mDict.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements ICountable.GetEnumerator
        Return mDict.Values.GetEnumerator()
    End Function

    Public ReadOnly Property Dictionary() As StringDictionary
        Get
            Return mDict
        End Get
    End Property
End Class

Public Class CountableStringCollection
    Inherits StringCollection
    Implements ICountable

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Shadows the base Count only so it can implement ICountable; it returns the same number.
    ''' </summary>
    Public Shadows ReadOnly Property Count() As Integer Implements ICountable.Count
        Get
            Return MyBase.Count
        End Get
    End Property
End Class

Public Class ProgressEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Protected mState As ReadOnlyCollection(Of ProgressStatus)

    Public Sub New(ByVal state As IList(Of ProgressStatus))
        ' ReadOnlyCollection wraps the list passed in rather than copying it, so later changes to
        ' that list show through State, and a null list throws ArgumentNullException.
        mState = New ReadOnlyCollection(Of ProgressStatus)(state)
    End Sub

    Public ReadOnly Property State() As ReadOnlyCollection(Of ProgressStatus)
        Get
            Return mState
        End Get
    End Property
End Class

''' <summary>
''' Every field is read-only, so the result of Init and Increment must be stored: after s = New
''' ProgressStatus(10, "Load"), calling s.Increment() alone leaves Current at 0, while s =
''' s.Increment() gives 1 of 10 with text "Load".
''' </summary>
Public Structure ProgressStatus
    Public ReadOnly Current As Integer
    Public ReadOnly Maximum As Integer
    Public ReadOnly Text As String

    Public Sub New(ByVal iMaximum As Integer)
        Me.New(0, iMaximum, "")
    End Sub

    Public Sub New(ByVal iMaximum As Integer, ByVal iText As String)
        Me.New(0, iMaximum, iText)
    End Sub

    Public Sub New(ByVal iCurrent As Integer, ByVal iMaximum As Integer, ByVal iText As String)
        Current = iCurrent
        Maximum = iMaximum
        Text = iText
    End Sub

    ''' <summary>
    ''' Maximum is kept and Current restarts at 0; this form also resets Text to "".
    ''' </summary>
    Public Function Init() As ProgressStatus
        Return New ProgressStatus(Maximum)
    End Function

    Public Function Init(ByVal newText As String) As ProgressStatus
        Return New ProgressStatus(Maximum, newText)
    End Function

    Public Function Init(ByVal iCurrent As Integer, ByVal newText As String) As ProgressStatus
        Return New ProgressStatus(iCurrent, Maximum, newText)
    End Function

    ''' <summary>
    ''' Nothing caps Current, so it can pass Maximum.
    ''' </summary>
    Public Function Increment() As ProgressStatus
        Return New ProgressStatus(Current + 1, Maximum, Text)
    End Function

    Public Function Increment(ByVal newText As String) As ProgressStatus
        Return New ProgressStatus(Current + 1, Maximum, newText)
    End Function
End Structure

Public Class IDSet
    Inherits CollectionSet

    Public Event ListChange()

    Protected Sub New(ByVal ht As Hashtable)
        MyBase.New(ht)
    End Sub

    Public Sub New()
    End Sub

    Public Sub Add(ByVal ID As Integer)
        ' Each ID is both key and value, so adding an existing ID leaves the contents unchanged
        ' but still raises ListChange.
        InnerHashTable(ID) = ID
        RaiseEvent ListChange()
    End Sub

    Public Sub AddFrom(ByVal IDs As Integer())
        If IDs IsNot Nothing Then
            For Each ID As Integer In IDs
                InnerHashTable(ID) = ID
            Next
            ' Bulk adds raise ListChange once after the loop, even if nothing new was added; a
            ' null argument raises nothing.
            RaiseEvent ListChange()
        End If
    End Sub

    Public Sub AddFrom(ByVal IDs As IDSet)
        If IDs IsNot Nothing Then
            For Each ID As Integer In IDs
                InnerHashTable(ID) = ID
            Next
            RaiseEvent ListChange()
        End If
    End Sub

    Public Sub AddFrom(ByVal IDs As PropertyIDList)
        If IDs IsNot Nothing Then
            For Each ID As Integer In IDs
                InnerHashTable(ID) = ID
            Next
            RaiseEvent ListChange()
        End If
    End Sub

    Public Sub AddFrom(ByVal L As GUIDSet, ByVal pdef As I_PropArray)
        Dim prop As I_Property
        ' GUIDs are resolved to property IDs through pdef, and GUIDs with no matching property are
        ' skipped; if either argument is Nothing there is no change and no event.
        If L IsNot Nothing AndAlso pdef IsNot Nothing Then
            For Each G As String In L
                prop = pdef(G)
                If prop IsNot Nothing Then
                    InnerHashTable(prop.ID) = prop.ID
                End If
            Next
            RaiseEvent ListChange()
        End If
    End Sub

    Public Function getFirstID() As Integer
        ' Hashtable order is unspecified, so this returns an arbitrary member, not the smallest or
        ' the earliest added; -1 means empty.
        If Count > 0 Then
            For Each ID As Integer In InnerHashTable.Values
                Return ID
            Next
        End If
        Return -1
    End Function

    Public Sub Remove(ByVal ID As Integer)
        InnerHashTable.Remove(ID)
        ' ListChange is raised even when the ID was not present.
        RaiseEvent ListChange()
    End Sub

    Public Sub Clear()
        InnerHashTable.Clear()
        RaiseEvent ListChange()
    End Sub

    Public Function Contains(ByVal ID As Integer) As Boolean
        Return InnerHashTable.Contains(ID)
    End Function

    Public Overrides Function ToString() As String
        Dim s As String = MyBase.ToString() & vbCrLf
        s &= "{" & vbCrLf
        For Each ID As Integer In Me
            s = s & ID.ToString() & ", " & vbCrLf
        Next
        s &= "}"
        Return s
    End Function

    Public Overrides Function Clone() As Object
        ' Hashtable.Clone copies the entries shallowly into a new IDSet; handlers of ListChange
        ' are not carried over.
        Return New IDSet(CType(InnerHashTable.Clone(), Hashtable))
    End Function
End Class

Public Class GUIDSet
    Inherits CollectionSet

    Protected Sub New(ByVal ht As Hashtable)
        MyBase.New(ht)
    End Sub

    Public Sub New()
    End Sub

    Public Overridable Sub Add(ByVal G As String)
        MyBase.Add(G)
    End Sub

    Public Overridable Sub Clear()
        ' Unlike IDSet, clearing raises no event.
        InnerHashTable.Clear()
    End Sub

    Public Overridable Sub AddFrom(ByVal Guids As String())
        ' A null array throws NullReferenceException here.
        For Each G As String In Guids
            Add(G)
        Next
    End Sub

    Public Overridable Sub AddFrom(ByVal IDs As GUIDSet)
        For Each G As String In IDs
            Add(G)
        Next
    End Sub

    Public Overridable Sub Remove(ByVal ID As String)
        InnerHashTable.Remove(ID)
    End Sub

    Public Function Contains(ByVal ID As String) As Boolean
        Return InnerHashTable.Contains(ID)
    End Function

    Public Overrides Function ToString() As String
        Dim s As String = MyBase.ToString() & vbCrLf
        s &= "{" & vbCrLf
        For Each G As String In Me
            s = s & G & ", " & vbCrLf
        Next
        s &= "}"
        Return s
    End Function

    Public Overrides Function Clone() As Object
        Return New GUIDSet(CType(InnerHashTable.Clone(), Hashtable))
    End Function
End Class

''' <summary>
''' The inherited hashtable serves Contains, and _AL records each Add call in order for indexed
''' access and ordered enumeration.
''' </summary>
Public Class OrderedGuidSet
    Inherits GUIDSet

    Private _AL As ArrayList = New ArrayList()

    Public Overrides Sub Add(ByVal G As String)
        MyBase.Add(G)
        _AL.Add(G)
    End Sub

    Default Public ReadOnly Property Item(ByVal idx As Integer) As String
        Get
            ' The index follows insertion order; an index outside the list throws
            ' ArgumentOutOfRangeException.
            Return CStr(_AL(idx))
        End Get
    End Property

    ''' <summary>
    ''' This version and the base version both go through the overridden Add, so order tracking
    ''' holds whichever one is called.
    ''' </summary>
    Public Overloads Sub AddFrom(ByVal Guids As String())
        For Each G As String In Guids
            Add(G)
        Next
    End Sub

    Public Overloads Sub AddFrom(ByVal IDs As OrderedGuidSet)
        For Each G As String In IDs
            Add(G)
        Next
    End Sub

    Public Overrides Sub Clear()
        MyBase.Clear()
        _AL.Clear()
    End Sub

    Public Overrides Sub Remove(ByVal ID As String)
        MyBase.Remove(ID)
        _AL.Remove(ID)
    End Sub

    Public Overloads Function GetEnumerator() As IEnumerator
        ' Yields GUIDs in the order they were added, not in hashtable order.
        Return _AL.GetEnumerator()
    End Function

    Public Overrides Function Clone() As Object
        ' The copy is rebuilt through Add so its hashtable and its ordered list are filled
        ' together, in the original order.
        Dim c As New OrderedGuidSet()
        For Each G As String In _AL
            c.Add(G)
        Next
        Return c
    End Function
End Class

Public Class PropertyKey
    Public Name As String = ""
    ''' <summary>
    ''' -1 cast to each enum marks a field as not set; the parameterless constructor leaves all
    ''' three this way and Name empty.
    ''' </summary>
    Public SMAPType As PROP_CLASS = CType(-1, PROP_CLASS)
    Public UnitClass As UNIT_CLASS = CType(-1, UNIT_CLASS)
    Public Unit As UNIT = CType(-1, UNIT)

    Public Sub New()
    End Sub

    Public Sub New(ByVal name As String, ByVal SMAPType As PROP_CLASS, ByVal unitClass As UNIT_CLASS, ByVal unit As UNIT)
        Me.Name = name
        Me.SMAPType = SMAPType
        Me.UnitClass = unitClass
        Me.Unit = unit
    End Sub
End Class
