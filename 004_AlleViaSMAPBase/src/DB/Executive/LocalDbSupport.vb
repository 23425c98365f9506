' Locates and prepares the LocalDB instance that LocalDb connects to, and builds its connection
' strings. The instance name is ST followed by the highest major version found among the installed
' LocalDB versions in the registry. The SqlLocalDB.exe tool creates that instance and lists
' existing ones. Every connection string and instance operation goes back to
' GetLocalDbServerVersion, so a registry failure there yields an empty name throughout.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading.Thread
Imports Microsoft.Win32

Namespace DB.Executive
    Public Class LocalDbSupport
        ''' <summary>
        ''' Keeps only the part after the last backslash and turns dots into underscores. A value
        ''' without a backslash is returned as given, e.g. C:\x\a.b gives a_b while a.b stays a.b.
        ''' </summary>
        Public Shared Function GetNormalizedNameFromPath(val As String) As String
            If val.Contains("\") Then
                val = val.Substring(val.LastIndexOf("\") + 1)
                Return val.Replace(".", "_")
            End If

            Return val
        End Function

        Private Shared g_localDbVer As Integer

        ''' <summary>
        ''' Tries to create the instance before opening, and returns False on any failure only when
        ''' silentIfError is set. Otherwise the exception propagates.
        ''' </summary>
        Public Shared Function TryConnWithSqlLocalDB(ByRef conn As SqlConnection, Optional silentIfError As Boolean = False) As Boolean
            Try
                CreateNamedInstanceST()
                conn.Open()
            Catch
                If (Not silentIfError) Then
                    Throw
                End If

                Return False
            End Try

            Return True
        End Function

        Public Shared Sub CreateNamedInstanceST()
            Dim strServerName As String = GetLocalDbServerName()
            ' An empty name means the version lookup failed, so no instance is created.
            If Not String.IsNullOrEmpty(strServerName) Then
                Using proc As Process = New Process()
                    proc.StartInfo = New ProcessStartInfo("SqlLocalDB.exe")
                    proc.StartInfo.Arguments = String.Format("create {0}", strServerName)
                    proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    proc.Start()
                    ' Waits at most 20 seconds and ignores the exit code, e.g. when the instance
                    ' already exists.
                    proc.WaitForExit(20000)
                End Using
            End If
        End Sub

        Public Shared Function NamedInstanceSTExists() As Boolean
            Dim strServerName As String = GetLocalDbServerName()
            If String.IsNullOrEmpty(strServerName) Then Return False
            Return IsLocalInstanceExists(strServerName)
        End Function

        Private Shared Function IsLocalInstanceExists(instanceName As String) As Boolean
            Dim proc As Process = New Process()
            proc.StartInfo = New ProcessStartInfo("SqlLocalDB.exe")
            ' The i argument makes the tool print one instance name per line.
            proc.StartInfo.Arguments = "i"
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            proc.StartInfo.RedirectStandardOutput = True
            ' Output redirection requires the shell to be bypassed.
            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.CreateNoWindow = True
            proc.Start()
            ' Do not wait for the child process to exit before
            ' reading to the end of its redirected stream.
            ' Read the redirected output.
            Dim arrOutputValues As List(Of String) = New List(Of String)

            While Not proc.StandardOutput.EndOfStream
                arrOutputValues.Add(proc.StandardOutput.ReadLine())
            End While

            proc.WaitForExit(20000)
            proc.Dispose()
            ' Compares case-insensitively against each whole output line.
            Return arrOutputValues.Any(Function(x) x.ToLower() = instanceName.ToLower())
        End Function

        Public Shared Function GetLocalDbConnStr(dbname As String) As String
            ' The name is normalized again here. LocalDb passes an already normalized name, so
            ' this changes nothing there.
            Return "Data Source=" & GetLocalDbServerConnectionStringName() & ";" & "Initial Catalog=" & GetNormalizedNameFromPath(dbname) & ";Integrated Security=True"
        End Function

        Public Shared Function GetLocalDbAttachConnStr(dbName As String) As String
            Return "Server=" & GetLocalDbServerConnectionStringName() & ";AttachDbFilename=" & dbName & ";Integrated Security=true;Connect Timeout=30;"
        End Function

        Public Shared Function GetLocalDbMasterConnStr() As String
            Return "Server=" & GetLocalDbServerConnectionStringName() & ";Integrated Security=true;Connect Timeout=10;"
        End Function

        Public Shared Function GetLocalDbServerConnectionStringName() As String
            ' With an empty server name this yields (localDB)\ followed by nothing.
            Return String.Format("(localDB)\{0}", GetLocalDbServerName())
        End Function

        Private Shared Function GetLocalDbServerName() As String
            Dim ver As Integer = GetLocalDbServerVersion()
            If ver = -1 Then Return String.Empty
            Return String.Format("ST{0}", ver)
        End Function

        ''' <summary>
        ''' Returns the highest major version among the registry subkeys, 0 if the key or its
        ''' subkeys are missing, and -1 if the registry access throws.
        ''' </summary>
        Public Shared Function GetLocalDbServerVersion() As Integer
            Dim bestVer As Integer = 0

            ' Picks the registry view matching the OS so a 32-bit process still reads the 64-bit
            ' registry.
            Dim masterKeyView As RegistryView = If(Environment.Is64BitOperatingSystem, RegistryView.Registry64, RegistryView.Registry32)
            Dim rkMaster As RegistryKey = Nothing
            Dim rkIntalledVersions As RegistryKey = Nothing

            Try
                rkMaster = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, masterKeyView)
                If (rkMaster IsNot Nothing) Then
                    rkIntalledVersions = rkMaster.OpenSubKey("SOFTWARE\Microsoft\Microsoft SQL Server Local DB\Installed Versions", False)

                    If (rkIntalledVersions IsNot Nothing) Then
                        Dim vers As String() = rkIntalledVersions.GetSubKeyNames()

                        For Each v As String In vers

                            If v.LastIndexOf(".") <> -1 Then
                                Dim toci As Integer = 0

                                ' The length taken is Length minus the dot position, e.g. 13.0 has
                                ' length 4 and its dot at 2, so the first 2 characters give 13.
                                If Integer.TryParse(v.Substring(0, v.Length - v.LastIndexOf(".")), toci) Then

                                    If toci > bestVer Then
                                        bestVer = toci
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                ' The Finally block still runs and closes both keys before this value is returned.
                Return -1
            Finally
                If rkIntalledVersions IsNot Nothing Then
                    rkIntalledVersions.Close()
                    rkIntalledVersions.Dispose()
                End If

                If rkMaster IsNot Nothing Then
                    rkMaster.Close()
                    rkMaster.Dispose()
                End If
            End Try

            Return bestVer
        End Function
    End Class
End Namespace
