Public Class FileUtils
    Public Shared Function StartProcess(ByVal strFile As String, ByVal strArgs As String) As Process
        Return StartProcess(New ProcessStartInfo(strFile, strArgs) With {.UseShellExecute = True})
    End Function

    Public Shared Function StartProcess(ByVal psi As ProcessStartInfo) As Process
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' The login (domain\user) the current user has on a server.
    ''' </summary>
    Public Shared Function GetLogin(ByVal strServer As String) As String
        Return Environment.UserDomainName & "\" & Environment.UserName
    End Function
End Class
