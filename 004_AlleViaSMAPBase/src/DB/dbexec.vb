Option Strict On

Namespace DB

''' <summary>
''' ver becomes the base exception's argument; the parameterless form passes nothing.
''' </summary>
Public Class DBWrongVersionException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New(ByVal ver As String)
        MyBase.New(ver)
    End Sub

    Public Sub New()
    End Sub
End Class

Public Class DBNotSmapDBException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New()
        MyBase.New("")
    End Sub
End Class

Public Class DBCannotConnectException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New(ByVal dbmessage As String)
        MyBase.New(dbmessage)
    End Sub
End Class

Public Class DBLanguageNotSupported
    Inherits AlleVia.Common.MultiLangException

    ''' <summary>
    ''' Builds its argument from LocalLRS.Lang at construction, so it names the language active when
    ''' thrown.
    ''' </summary>
    Public Sub New()
        MyBase.New(LocalLRS.LangToString(LocalLRS.Lang))
    End Sub
End Class

Public Class DBPlatformPellmell
    Inherits AlleVia.Common.MultiLangException

    Public Sub New()
    End Sub
End Class

Public Class DBMissingGUIDDBException
    Inherits AlleVia.Common.MultiLangException

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Derives from System.Exception rather than MultiLangException, so handlers that catch only
''' MultiLangException do not catch it.
''' </summary>
Public Class LocalDBNotFoundException
    Inherits System.Exception

    Public Sub New()
    End Sub
End Class

End Namespace
