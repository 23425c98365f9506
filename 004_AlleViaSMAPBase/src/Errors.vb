' Defines exception types derived from MultiLangException for Excel handling, language-filtered
' errors, empty results and wrapped API failures. Most of them only pass an optional details
' string to the base constructor. FilterLangException also carries a Language, which MatchLang
' uses to filter and Message appends. APIException keeps a wrapped exception that subclasses read
' through GetTransExc.
Imports AlleVia.Common

' ============================= VALIDATION ====================================================================================
Public Class ExcelRowException
  Inherits MultiLangException
  Public Sub New(ByVal col As Integer)
    ' The details text is "col=" followed by the number, so col 3 gives "col=3".
    MyBase.New("col=" & CType(col, String))
  End Sub
End Class

Public Class ExcelColumnException
  Inherits MultiLangException
  Public Sub New(ByVal row As Integer)
    ' The details text is "row=" followed by the number, so row 7 gives "row=7".
    MyBase.New("row=" & CType(row, String))
  End Sub
End Class

Public Class ExcelCreateException
  Inherits MultiLangException
#Region " Costruttori "
  Public Sub New()
    MyBase.New()
  End Sub
#End Region
End Class

Public Class ExcelOpenSameFilenameException
  Inherits MultiLangException
#Region " Costruttori "
  Public Sub New(ByVal str As String)
    MyBase.New(str)
  End Sub
#End Region
End Class

Public Class ExcelAppException
  Inherits MultiLangException
#Region " Costruttori "
  Public Sub New(ByVal str As String)
    MyBase.New(str)
  End Sub
#End Region
End Class

' ============================= VALIDATION ====================================================================================

#Region " FilterLangException "
Public MustInherit Class FilterLangException
  Inherits MultiLangException
  ''' <summary>
  ''' A Nothing value works as a wildcard in MatchLang.
  ''' </summary>
  Protected m_lang As Language = Nothing
  Public ReadOnly Property Language() As Language
    Get
      Return m_lang
    End Get
  End Property

#Region " Costruttori "
  Public Sub New(ByVal lang As Language)
    MyBase.New()
    m_lang = lang
  End Sub

  Public Sub New(ByVal details As String, ByVal lang As Language)
    MyBase.New(details)
    m_lang = lang
  End Sub
#End Region
  ''' <summary>
  ''' Returns True when either language is Nothing or the two are equal. An exception whose language
  ''' is Nothing therefore matches every ml. Or evaluates all three comparisons, with no
  ''' short-circuit.
  ''' </summary>
  Public Function MatchLang(ByVal ml As Language) As Boolean
    Return (m_lang = Nothing Or ml = m_lang Or ml = Nothing)
  End Function

  Public Overrides ReadOnly Property Message() As String
    Get
      ' Puts the language label in parentheses after the base message, as "<base message>
      ' (<label>)".
      Return MyBase.Message & " (" & LocalLRS.LangToString(m_lang) & ")"
    End Get
  End Property
End Class
#End Region

' ============================= GENERIC ====================================================================================
Public Class EmptyException
  Inherits MultiLangException
#Region " Costruttori "
  Public Sub New(ByVal det As String)
    MyBase.New(det)
  End Sub
  Public Sub New()
    MyBase.New()
  End Sub
#End Region
End Class

Public Class APIException
  Inherits MultiLangException
  ''' <summary>
  ''' The constructors pass only the details to the base, so this field is where the wrapped
  ''' exception is kept.
  ''' </summary>
  Protected wrappingExc As Exception
#Region " Costruttori "
  Public Sub New(ByVal wrappingExc As Exception)
    MyBase.New()
    Me.wrappingExc = wrappingExc
  End Sub
  Public Sub New(ByVal wrappingExc As Exception, ByVal details As String)
    MyBase.New(details)
    Me.wrappingExc = wrappingExc
  End Sub
#End Region

  ''' <summary>
  ''' Lets subclasses read the wrapped exception given at construction.
  ''' </summary>
  Protected Function GetTransExc() As Exception
    Return Me.wrappingExc
  End Function

End Class
