Public Class InvalidIntervalException
Inherits AlleVia.Common.MultiLangException

	''' <summary>Ctor</summary>
	''' <param name="det">Details</param>
	Public Sub New(ByVal det As String)
		MyBase.New(det)
	End Sub
	
End Class

'=============================================================================
''' <summary>
''' Interval (a geometric interval)
''' </summary>

Public Class Interval
	Implements IComparable
	
	''' <summary>
	''' SetBounds keeps lower &lt;= upper; a new Interval is [0, 0].
	''' </summary>
	Protected lower As Double = 0
	Protected upper As Double = 0
	''' <summary>
	''' Both arrays are shared by every Interval and SmapInterval, so changing them changes parsing
	''' everywhere.
	''' </summary>
	Public Shared strBrackets() As Char = New Char() {"("c, ")"c, "["c, "]"c, "{"c, "}"c}
	Public Shared strDelims() As Char = New Char() {";"c, "~"c}
	
	''' <summary>Ctor</summary>
	Public Sub New()
	
	End Sub
	
	''' <summary>Ctor</summary>
	''' <param name="bound1">1-st bound</param>
	''' <param name="bound2">2-nd bound</param>
	Public Sub New(ByVal bound1 As Double, ByVal bound2 As Double)
		SetBounds(bound1, bound2)
	End Sub
	
    ''' <summary>Ctor</summary>
    ''' <param name="str">string (in formats like in SMAP (0; 1) or "(0; 1)" or "0-1")</param>
    Public Sub New(ByVal str As String)
        FromString(str)
    End Sub

	''' <summary>Lower bound access (Read-only)</summary>
	Public ReadOnly Property LBound() As Double
	Get
		Return lower
	End Get
	End Property

	''' <summary>Upper bound access (Read-only)</summary>
	Public ReadOnly Property UBound() As Double
	Get
		Return upper
	End Get
	End Property

	''' <summary>Set both bounds</summary>
	''' <param name="bound1">1-st bound</param>
	''' <param name="bound2">2-nd bound</param>
	Public Sub SetBounds(ByVal bound1 As Double, ByVal bound2 As Double)
		' Bounds are swapped when given in reverse: (5, 2) becomes [2, 5].
		If bound1 <= bound2 Then
			lower = bound1
			upper = bound2
		Else
			lower = bound2
			upper = bound1
		End If
	End Sub

	''' <summary>IComparable implementation</summary>
	''' <param name="obj">object (num) to compare with</param>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' Compares a number with the interval, not two intervals. For [2, 5]: 1 gives 1, 6 gives
        ' -1, and 2 through 5 inclusive give 0. Anything CDbl cannot convert throws.
        Dim num As Double = CDbl(obj)
        If num < lower Then Return 1
        If num > upper Then Return -1
        Return 0
    End Function

	''' <summary>Returns Windows-formatted string</summary>
	''' <remarks>Tilda separator is returned</remarks>
	Public Overrides Function ToString() As String
		Return ToString("W")
	End Function

	''' <summary>Returns string in format specified</summary>
	''' <param name="fmt"><para>"M" - SMAP MEGA format, "()" brackets, ";" separator</para>
	''' <para>"W" - Windows format, "~" separator</para></param>
	Public Overridable Overloads Function ToString(ByVal fmt As String) As String
		' For [0, 1], "M" gives "(0 ; 1)", "W" gives "0 ~ 1" and any other code gives "0 - 1".
		' Numbers use the current culture.
		Select Case fmt
		Case "M"
			Return "(" & lower.ToString & " ; " & upper.ToString & ")"
		Case "W"
			Return lower.ToString & " ~ " & upper.ToString
		Case Else
			Return lower.ToString & " - " & upper.ToString
		End Select
	End Function
	
    ''' <summary>
    ''' Divides string
    ''' (0; 1) or "(0; 1)" or "0-1"
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns>array of 2 strings without any brackets</returns>
	''' <exception cref="InvalidIntervalException">invalid string</exception>
	Protected Function DivideString(ByVal str As String) As String()
		' Brackets are stripped only at the ends of the whole string; inner ones are removed per
		' bound later.
		str = str.Trim.Trim(strBrackets)
		' Splits at the first ";" or "~" only, so "1;2;3" leaves "2;3" as the second part, which
		' then fails to convert.
		Dim res() As String = str.Split(strDelims, 2)
		If res.Length <> 2 Then
			Dim pos As Integer
			' A leading minus is skipped so that "-3-5" splits into "-3" and "5". "-3 - -1" splits
			' into "-3 " and " -1".
			If str.StartsWith("-") Then
				pos = str.IndexOf("-"c, 1)
			Else
				pos = str.IndexOf("-"c, 0)
			End If
			If pos < 0 Then
				' A single number such as "5" has no separator and is rejected.
				Throw New InvalidIntervalException(str)
			Else
				Return New String() {str.Substring(0, pos), str.Substring(pos + 1)}
			End If
		Else
			Return res
		End If
    End Function

    ''' <summary>Converts string to Interval value</summary>
    ''' <param name="str">string (in formats like in SMAP (0; 1) or "(0; 1)" or "0-1")</param>
	''' <exception cref="InvalidIntervalException">invalid string</exception>
	Public Overridable Sub FromString(ByVal str As String)
		Dim strArr() As String = DivideString(str)
		' A part that is not a number makes CDbl throw its own cast error, not
		' InvalidIntervalException. Conversion uses the current culture.
		SetBounds(CDbl(strArr(0).Trim.Trim(strBrackets)), CDbl(strArr(1).Trim.Trim(strBrackets)))
	End Sub
	
End Class


'=============================================================================
''' <summary>
''' SmapInterval (an SMAP class)
''' </summary>
Public Class SmapInterval
	Inherits Interval
	
	''' <summary>
	''' Keeps each bound's original text, paired with its number, for display.
	''' </summary>
	Public strLower As String
	Public strUpper As String
	
	''' <summary>Ctor</summary>
	''' <param name="num1">1-st numerical bound, parsed from the 1-st string</param>
	''' <param name="str1">1-st bound (string)</param>
	''' <param name="num2">2-nd numerical bound, parsed from the 2-nd string</param>
	''' <param name="str2">2-nd bound (string)</param>
	Public Sub New(ByVal num1 As Double, ByVal str1 As String, ByVal num2 As Double, ByVal str2 As String)
		SetBounds(num1, str1, num2, str2)
	End Sub
	
	''' <summary>Ctor</summary>
    ''' <param name="str">interval string</param>
	''' <exception cref="InvalidIntervalException">invalid string</exception>
	Public Sub New(ByVal str As String)
		FromString(str)
	End Sub
	
	''' <summary>Set both bounds</summary>
	''' <param name="num1">1-st numerical bound, parsed from the 1-st string</param>
	''' <param name="str1">1-st bound (string)</param>
	''' <param name="num2">2-nd numerical bound, parsed from the 2-nd string</param>
	''' <param name="str2">2-nd bound (string)</param>
	Public Overloads Sub SetBounds(ByVal num1 As Double, ByVal str1 As String, ByVal num2 As Double, ByVal str2 As String)
		' When the numbers are swapped, the texts swap with them, so each text stays with its
		' number.
		If num1 <= num2 Then
			lower = num1
			strLower = str1
			upper = num2
			strUpper = str2
		Else
			lower = num2
			strLower = str2
			upper = num1
			strUpper = str1
		End If
	End Sub

	''' <summary>Returns string in format specified</summary>
	''' <param name="fmt"><para>"M" - SMAP MEGA format, "()" brackets, ";" separator</para>
	''' <para>"W" - Windows format, "~" separator</para></param>
	Public Overrides Overloads Function ToString(ByVal fmt As String) As String
		' Equal texts, ignoring case, print once whatever fmt asks.
		If strLower.ToUpper = strUpper.ToUpper Then
			Return strLower
		Else
			Select Case fmt
			Case "M"
				Return "(" & strLower & " ; " & strUpper & ")"
			Case "W"
				Return strLower & " ~ " & strUpper
			Case Else
				Return strLower & " - " & strUpper
			End Select
		End If
	End Function
	
	''' <summary>Converts string to SmapInterval value</summary>
    ''' <param name="str">interval string</param>
	''' <exception cref="InvalidIntervalException">invalid string</exception>
	Public Overrides Sub FromString(ByVal str As String)
		Dim strArr() As String = DivideString(str)
		' A failed number conversion keeps both texts with NaN bounds. A bad separator still
		' throws from DivideString.
		Try
			SetBounds(CDbl(strArr(0).Trim.Trim(strBrackets)), strArr(0).Trim, _
			CDbl(strArr(1).Trim.Trim(strBrackets)), strArr(1).Trim)
		Catch ex As Exception
			' NaN <= NaN is False, so SetBounds would swap the texts; they are stored directly so
			' "abc ; xyz" keeps "abc" as strLower and "xyz" as strUpper.
			lower = Double.NaN
			strLower = strArr(0).Trim
			upper = Double.NaN
			strUpper = strArr(1).Trim
		End Try
	End Sub

End Class
