Option Strict On
Namespace DB
''' <summary>
''' Turns a document container into a sequence of file path strings, taking the count from the
''' container.
''' </summary>
Public Class DocFilePathCollection
    Implements ICountable

    ''' <summary>
    ''' Must also implement I_DocEnumerable, because GetEnumerator casts it to that, and the cast
    ''' fails otherwise.
    ''' </summary>
    Protected idc As I_DocCountable

    Public Sub New(ByVal docCountable As I_DocCountable)
        idc = docCountable
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        Return New DocFilePathEnumerator(CType(idc, I_DocEnumerable))
    End Function

    Public ReadOnly Property Count() As Integer Implements ICountable.Count
        Get
            Return idc.Count
        End Get
    End Property

    Public Class DocFilePathEnumerator
        Implements System.Collections.IEnumerator

        Protected mEnum As IEnumerator

        Public Sub New(ByVal docEnum As I_DocEnumerable)
            ' The container must also be an IEnumerable whose items are DictionaryEntry pairs with
            ' an I_Document value, as Current requires.
            mEnum = CType(docEnum, IEnumerable).GetEnumerator
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                ' Unboxes the entry's Value and returns only its FilePath, so callers never see
                ' the document or the key.
                Dim Doc As I_Document = CType(CType(mEnum.Current, DictionaryEntry).Value, I_Document)
                Return Doc.FilePath
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Return mEnum.MoveNext
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            mEnum.Reset()
        End Sub

    End Class

End Class
End Namespace
