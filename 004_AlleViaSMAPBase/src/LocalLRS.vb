Imports AlleVia.Common

''' <summary>
''' The texts of the base library, looked up in the shared LRS under the namespace NS. Without a
''' translation the caller's default shows, or the key when the caller gives none.
''' </summary>
Public Class LocalLRS
    Public Const NS As String = "AlleVia.SMAP.Base"

    ''' <summary>
    ''' The texts the library ships (the file dialogs' filters) join the shared LRS before the first lookup.
    ''' </summary>
    Shared Sub New()
        LRS.Instance.AddProvider(New LangResImpl.ResourceProvider(
            {NS & "-STRINGS", "AlleVia.PartsManagement.Global.SolidWorks-STRINGS", "AlleVia.PartsManagement.Global.Inventor-STRINGS"},
            {My.Resources.AlleVia_SMAP_Base_STRINGS, My.Resources.AlleVia_PartsManagement_Global_SolidWorks_STRINGS, My.Resources.AlleVia_PartsManagement_Global_Inventor_STRINGS}))
    End Sub

    Public Shared Property Lang As Language
        Get
            Return LRS.Instance.Language
        End Get
        Set(ByVal value As Language)
            LRS.Instance.Language = value
        End Set
    End Property

    Public Shared ReadOnly Property LangUI As Language
        Get
            Return LRS.Instance.Language
        End Get
    End Property

    Public Shared ReadOnly Property FirstLang As Language
        Get
            Return [Enum].GetValues(GetType(Language)).Cast(Of Language)().Where(Function(l) l <> Language.Default).Min()
        End Get
    End Property

    Public Shared ReadOnly Property LastLang As Language
        Get
            Return [Enum].GetValues(GetType(Language)).Cast(Of Language)().Max()
        End Get
    End Property

    ''' <summary>
    ''' The number of languages; they run from 1 (FirstLang) to LangSum (LastLang).
    ''' </summary>
    Public Shared ReadOnly Property LangSum As Integer
        Get
            Return CInt(LastLang)
        End Get
    End Property

    ''' <summary>
    ''' Lets the user interface follow the language of the system, when it is one of the
    ''' languages.
    ''' </summary>
    Public Shared Sub CommonInit()
        Dim l As Language = LRS.LangFromSymbol(Globalization.CultureInfo.CurrentUICulture.TwoLetterISOLanguageName)
        If l <> Language.Default Then Lang = l
    End Sub

    Public Shared Function GetStr(ByVal key As String, Optional ByVal [default] As String = Nothing, Optional ByVal lang As Language = Language.Default) As String
        Return LRS.Instance(NS, key, If([default], key), lang)
    End Function

    Public Shared Function GetMulStr(ByVal key As String, Optional ByVal lang As Language = Language.Default) As String
        Return GetStr(key, Nothing, lang)
    End Function

    ''' <summary>
    ''' True when a provider has the text in that language.
    ''' </summary>
    Public Shared Function HasMulStr(ByVal key As String, ByVal lang As Language) As Boolean
        Return LRS.Instance(NS, key, Nothing, lang) IsNot Nothing
    End Function

    Public Shared Function LangToSymbol(ByVal lang As Language) As String
        Return LRS.LangToSymbol(lang)
    End Function

    Public Shared Function LangFromSymbol(ByVal symbol As String) As Language
        Return LRS.LangFromSymbol(symbol)
    End Function

    Public Shared Function LangToString(ByVal lang As Language) As String
        Try
            Return GetStr("lang_" & LangToSymbol(lang), Globalization.CultureInfo.GetCultureInfo(LangToSymbol(lang)).NativeName)
        Catch ex As ArgumentException
            Return lang.ToString()
        End Try
    End Function

    Public Shared Function IsLangLatin(ByVal lang As Language) As Boolean
        Return LRS.IsLangLatin(lang)
    End Function

    Public Shared Function CreateILRSx() As Common.UserInterfaces.Controls.ILRSx
        Return New LRSExtension(LRS.Instance)
    End Function
End Class
