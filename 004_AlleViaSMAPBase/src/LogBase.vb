' Gives derived classes a public manager field and Log overloads that pass messages on to it.
' LogBase targets LogMan with overridable methods, and BoxFileLogBase targets BoxFileLogMan with
' fixed ones. While no manager is assigned, exceptions are rethrown to the caller but text
' messages are dropped silently.
Imports System.Windows.Forms
Imports AlleVia.Common

Public MustInherit Class LogBase
  Public lm As LogMan
  Protected Sub New()
  End Sub

  Public Overridable Sub Log(ByVal e As Exception)
    If lm Is Nothing Then
      Throw e
    Else
      lm.Log(e, LogMan.LOG_MODE.ALL)
    End If
  End Sub

  Public Overridable Sub Log(ByVal e As MultiLangException)
    If lm Is Nothing Then
      Throw e
    Else
      lm.Log(e, LogMan.LOG_MODE.ALL)
    End If
  End Sub

  Public Overridable Sub Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LogMan.LOG_MODE = LogMan.LOG_MODE.ALL)
    If Not lm Is Nothing Then
      lm.Log(txt, ls, lmFilter, Nothing)
    End If
  End Sub


End Class ' LogBase

Public MustInherit Class BoxFileLogBase

  Protected Sub New()
    ' Starts without a manager, so exception logging rethrows until a caller assigns lm.
    lm = Nothing

  End Sub

  Public lm As BoxFileLogMan


  Public Sub Log(ByVal e As Exception)
    If lm Is Nothing Then Throw e
    lm.Log(e, LogMan.LOG_MODE.ALL)
  End Sub

  Public Sub Log(ByVal e As MultiLangException)
    If lm Is Nothing Then Throw e
    lm.Log(e, LogMan.LOG_MODE.ALL)
  End Sub

  Public Sub Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LogMan.LOG_MODE = LogMan.LOG_MODE.ALL)
    If lm IsNot Nothing Then lm.Log(txt, ls, lmFilter, Nothing)
  End Sub
End Class
