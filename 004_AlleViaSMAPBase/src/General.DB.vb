' The members of General that take the database layer's DOCATTRIB and TBLNames.
Partial Public Class General
    Private Shared _Docall As DOCATTRIB() = Nothing

#Region " Drawing mode "



    ''' <summary>
    ''' The array is built on first read and cached. It has 23 slots filled with the values
    ''' GetValues returns before Doc_nothing.
    ''' </summary>
    Public Shared ReadOnly Property DocAll() As DOCATTRIB()
        Get
            If _Docall Is Nothing Then
                Dim temp As DOCATTRIB() = CType([Enum].GetValues(GetType(DOCATTRIB)), DOCATTRIB())
                _Docall = DirectCast(Array.CreateInstance(GetType(DOCATTRIB), 23), DOCATTRIB())
                For A As Integer = 0 To _Docall.Length - 1
                    _Docall(A) = temp(A)
                Next
            End If
            Return _Docall
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Relies on TBLNames and TblPrefix sharing numeric values. The result is the TblPrefix member
    ''' name.
    ''' </summary>
    Friend Shared Function GetTblPrefixStr(ByVal table As TBLNames) As String
        Dim tp As TblPrefix = CType(table, TblPrefix)
        Return tp.ToString()
    End Function
End Class
