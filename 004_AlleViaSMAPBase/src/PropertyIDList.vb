' Keeps integer property IDs in an ArrayList and raises ListChange after an indexed set and after
' each AddFrom call. An AddFrom call raises it once, not once per item. The single Add and Clone
' add IDs without raising it. The AddFrom overloads take IDs from another list, an IDSet, an
' array, or GUIDs resolved through an I_PropArray, and skip any item whose add throws.
Option Explicit On
Option Strict On
''' <summary>
''' A list of integer property IDs, used instead of the base ArrayList,
''' which raises ListChange when items are set or added in bulk.
''' </summary>
''' <remarks></remarks>
Public Class PropertyIDList
    Inherits ArrayList
    Public Shadows Event ListChange()

    Default Public Shadows Property Item(ByVal index As Integer) As Integer
        Get
            Return CInt(MyBase.Item(index))
        End Get
        Set(ByVal Value As Integer)
            MyBase.Item(index) = Value
            RaiseEvent ListChange()
        End Set
    End Property

    Public Overloads Function Add(ByVal ID_prop As Integer) As Integer
        Return MyBase.Add(ID_prop)
    End Function

    Public Overloads Function Contains(ByVal ID_prop As Integer) As Boolean
        Contains = MyBase.Contains(ID_prop)
    End Function

    Public Sub AddFrom(ByVal L As PropertyIDList)
        Dim i As Integer
        For Each i In L
            Try
                MyBase.Add(i)
            Catch
            End Try
        Next
        ' Raised once after the loop, even when L is empty or every add failed.
        RaiseEvent ListChange()
    End Sub


    Public Sub AddFrom(ByVal L As IDSet)
        Dim i As Integer
        For Each i In L
            Try
                MyBase.Add(i)
            Catch
            End Try
        Next
        RaiseEvent ListChange()
    End Sub

    Public Sub AddFrom(ByVal L() As Integer)
        Dim i As Integer

        For Each i In L
            Try
                MyBase.Add(i)
            Catch
            End Try
        Next
        RaiseEvent ListChange()
    End Sub

    Public Sub AddFrom(ByVal L As GUIDSet, ByVal pdef As I_PropArray)
        Dim p As I_Property
        For Each s As String In L
            ' A GUID that pdef does not resolve gives Nothing and is skipped, and no ID is added
            ' for it.
            p = pdef.Item(s)
            If p IsNot Nothing Then
                Try
                    MyBase.Add(p.ID)
                Catch
                End Try
            End If
        Next
        RaiseEvent ListChange()
    End Sub

    ''' <summary>
    ''' For IDs 7 and 12 this gives "{AlleVia.SMAP.Base.PropertyIDList", "0 : 7", "1 : 12" and "}",
    ''' on separate lines.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = "{" & MyBase.ToString() & vbCrLf
        For i As Integer = 0 To Count - 1
            ToString = ToString & CStr(i) & " : " & CStr(Item(i)) & vbCrLf
        Next
        ToString = ToString & "}"
    End Function

    Public Overrides Function Clone() As Object
        Dim c As New PropertyIDList
        ' The copy holds the same IDs in the same order but none of this list's ListChange
        ' handlers, and filling it raises no event.
        c.AddRange(Me)
        Return c
    End Function
End Class
