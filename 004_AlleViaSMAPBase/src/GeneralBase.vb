''' <summary>
''' Conversions shared by General and its callers. Numbers use the invariant culture; GUIDs are
''' written as 32 hex digits.
''' </summary>
Public Class GeneralBase

    Public Shared Function DblToStr(ByVal d As Double) As String
        Return d.ToString("R", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function StrToDbl(ByVal s As String) As Double
        Return Double.Parse(s, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Text that is no number gives 0.
    ''' </summary>
    Public Shared Function StrToInt(ByVal s As String) As Integer
        Dim i As Integer
        Integer.TryParse(s, i)
        Return i
    End Function

    Public Shared Function IsInRange(ByVal value As Integer, ByVal min As Integer, ByVal max As Integer) As Boolean
        Return value >= min AndAlso value <= max
    End Function

    ''' <summary>
    ''' Bit i of the result is set when bits(i) is True.
    ''' </summary>
    Public Shared Function BitsToInt(ByVal bits As Boolean()) As Integer
        Dim n As Integer = 0
        For i As Integer = 0 To bits.Length - 1
            If bits(i) Then n = n Or (1 << i)
        Next
        Return n
    End Function

    ''' <summary>
    ''' Doubles the single quotes, so the text can stand quoted in a DataView filter.
    ''' </summary>
    Public Shared Function Escape(ByVal s As String) As String
        Return s.Replace("'", "''")
    End Function

    Public Shared Function GuidToString(ByVal g As Guid) As String
        Return g.ToString("N")
    End Function

    ''' <summary>
    ''' Text that is no GUID gives Guid.Empty.
    ''' </summary>
    Public Shared Function GuidFromString(ByVal s As String) As Guid
        Dim g As Guid
        If s Is Nothing OrElse Not Guid.TryParse(s, g) Then Return Guid.Empty
        Return g
    End Function

    Public Shared Function IsEmptyGuid(ByVal s As String) As Boolean
        Return GuidFromString(s) = Guid.Empty
    End Function

    ''' <summary>
    ''' Brings a GUID to the 32-digit form; invalid text becomes the empty GUID.
    ''' </summary>
    Public Shared Sub CheckGuid(ByRef s As String)
        s = GuidToString(GuidFromString(s))
    End Sub
End Class
