''' <summary>
''' Multilanguage exception whose constructor passes the detail text to its base.
''' </summary>
Public Class LangException
    Inherits AlleVia.Common.MultiLangException
    Public Sub New(ByVal det As String)
        MyBase.New(det)
    End Sub
End Class
