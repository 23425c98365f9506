' Writes a plain-text trace log whose detail is gated by a numeric level that is read once from a
' machine registry setting. InitLogFile must run first to fix the shared file name, and StartLog
' and CloseLog frame a session with a header and a footer. Each write opens the file, appends one
' line and closes it again. ShowTraceLog and HideTraceLog manage a single Notepad process viewing
' that file. DeleteOldLogs trims older default-prefixed logs by creation time.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Reflection

'Trace related stuff
'-------------------
Public Class Trace
    ''' <summary>
    ''' Holds the full path of the current log; it stays empty until InitLogFile runs and is cleared
    ''' again by CloseLog.
    ''' </summary>
    Friend Shared sLogFile As String = ""
    ''' <summary>
    ''' Holds the last Notepad viewer started, so that a later show or hide can kill it.
    ''' </summary>
    Private Shared oNotepad As System.Diagnostics.Process = Nothing
    ''' <summary>
    ''' Not read or written anywhere in this class.
    ''' </summary>
    Public Enum MsgType As Short
        Normal = 0
        IntEx = 1
        GenEx = 2
    End Enum
    Public Class TraceSettings
        'Trace Level:
        '------------
        '  0 - nothing is logged
        '  1 - exceptions, reports, warnings and main entries are logged
        '  2 - all but command files
        '  3 - all possible logging
        Private Shared logLevel As Integer = (-1)
        Friend Shared TraceLogPath As String = FileServer.GetTempDirectory
        Public Shared Property TraceLevel() As Integer
            Get
                ' The registry is read lazily and only once, and a missing or non-numeric value
                ' becomes level 0, which disables all logging.
                If logLevel < 0 Then
                    Try
                        logLevel = CInt(RegServer.GetMachineTopSetting("TraceLogLevel", "0"))
                    Catch ex As Exception
                        logLevel = 0
                    End Try
                End If
                Return logLevel
            End Get
            Set(ByVal Value As Integer)
                logLevel = Value
            End Set
        End Property
    End Class
#Region " Log file stuff "
    Public Shared Sub InitLogFile()
        InitLogFile("")
    End Sub
    Const DefaultLogPrefix As String = "Smap3D_PartsManagement_"
    Public Shared Sub InitLogFile(ByVal sLogFilePrefix As String)
        ' The name is fixed only once per session, so later calls with a different prefix have no
        ' effect until CloseLog empties it.
        If String.IsNullOrEmpty(sLogFile) Then
            Dim logprefix As String = DefaultLogPrefix
            If Not String.IsNullOrEmpty(sLogFilePrefix) Then
                logprefix = sLogFilePrefix
            End If
            ' The sortable "u" timestamp has its space turned into an underscore and its colons
            ' into hyphens, giving a valid file name such as prefix plus date_time plus ".log".
            Dim sTmp As String = logprefix & DateTime.Now.ToString("u").Replace(" ", "_").Replace(":", "-") & ".log"
            sLogFile = Path.Combine(TraceSettings.TraceLogPath, sTmp)
        End If
    End Sub
    Friend Shared Sub ShowTraceLog()
        Try
            If Not String.IsNullOrEmpty(sLogFile) Then
                'kill recently started process of Notepad if exits
                Try
                    ' When no viewer has been started yet, oNotepad is Nothing, and the empty
                    ' Catch swallows the resulting exception.
                    oNotepad.Kill()
                Catch
                End Try
                'show the log file named sLogFile
                oNotepad = System.Diagnostics.Process.Start("notepad.exe", sLogFile)
            End If
        Catch ex As Exception
            [Error](ex)
        End Try
    End Sub
    Friend Shared Sub HideTraceLog()
        Try
            'kill Notepad if shown
            If oNotepad IsNot Nothing Then
                oNotepad.Kill()
            End If
            ' The reference is cleared even if Kill failed because the process had already exited.
            oNotepad = Nothing
        Catch
        End Try
    End Sub
    Private Shared Function getMethodInfo(ByVal oMethod As MethodBase) As String
        Try
            ' Builds a line from the method signature, its reflected type in braces and the
            ' current time of day; any reflection failure falls through to the placeholder.
            Return oMethod.ToString & "{" & oMethod.ReflectedType.ToString & "} [" & Convert.ToString(DateTime.Now.TimeOfDay) & "]"
        Catch
        End Try
        Return ("---err in reflection---")
    End Function
    Public Shared Sub TraceIn(ByVal oMethod As MethodBase)
        ' Entry and exit tracing needs level 2 or higher, while the Main variants below write at
        ' any level above 0.
        If TraceSettings.TraceLevel <= 1 Then Exit Sub
        WriteTraceTextLine("-----> " & getMethodInfo(oMethod))
    End Sub
    Public Shared Sub TraceOut(ByVal oMethod As MethodBase)
        If TraceSettings.TraceLevel <= 1 Then Exit Sub
        WriteTraceTextLine("<----- " & getMethodInfo(oMethod))
    End Sub
    Public Shared Sub TraceInMain(ByVal oMethod As MethodBase)
        WriteTraceTextLine("-> " & getMethodInfo(oMethod))
    End Sub
    Public Shared Sub TraceOutMain(ByVal oMethod As MethodBase)
        WriteTraceTextLine("<- " & getMethodInfo(oMethod))
    End Sub
    Public Shared Sub LoadedAssembly(ByVal oAssembly As Assembly)
        ' FileVersion is tried first, then ProductVersion, then an empty string, so the line never
        ' contains Nothing.
        Dim sVer As String = FileVersionInfo.GetVersionInfo(oAssembly.Location).FileVersion 'typical project settings...
        If sVer Is Nothing Then sVer = FileVersionInfo.GetVersionInfo(oAssembly.Location).ProductVersion
        If sVer Is Nothing Then sVer = ""
        WriteTraceTextLine("LOADED ASSEMBLY: " & Convert.ToString(oAssembly.GetName) & ", File Version=" & sVer & ", Path=" & oAssembly.Location)
    End Sub
    Public Shared Sub [Error](ByVal ex As Exception)
        ' Exceptions are logged at any level above 0, framed by marker lines around the full
        ' ex.ToString stack text.
        If TraceSettings.TraceLevel <= 0 Then Exit Sub
        WriteTraceTextLine("-> !!! EXCEPTION !!! [" & Convert.ToString(DateTime.Now.TimeOfDay) & "]")
        WriteTraceTextLine(ex.ToString)
        WriteTraceTextLine("<- !!! EXCEPTION !!!")
    End Sub
    Public Shared Sub Report(ByVal sText As String)
        WriteTraceTextLine("- - - - - ->INF: " & sText & " [" & Convert.ToString(DateTime.Now.TimeOfDay) & "]")
    End Sub
    Public Shared Sub Warning(ByVal sText As String)
        WriteTraceTextLine("- - - - - ->WAR: " & sText & " [" & Convert.ToString(DateTime.Now.TimeOfDay) & "]")
    End Sub
    Public Shared Sub WriteTraceTextLine(ByVal text As String)
        Try
            ' Every other writer funnels through this guard, so level 0 silences everything. If
            ' InitLogFile has not run, the empty path makes CreateText throw, and the catch drops
            ' the line.
            If (TraceSettings.TraceLevel <= 0) Then Exit Sub
            Dim sw As StreamWriter
            ' The file is reopened and closed for each line, so it is never held open between
            ' writes and Notepad can read it.
            If File.Exists(sLogFile) Then
                sw = File.AppendText(sLogFile)
            Else
                sw = File.CreateText(sLogFile)
            End If
            sw.WriteLine(text)
            sw.Close()
        Catch
        End Try
    End Sub
    Friend Shared Sub WriteCommandFile(ByVal sCmdFile As String, ByVal Outgoing As Boolean)
        Try
            ' Command file contents are copied line by line only at the highest level, 3.
            If TraceSettings.TraceLevel < 3 Then Exit Sub
            WriteTraceTextLine("--------------------------------------------------------------------")
            If Outgoing Then
                WriteTraceTextLine("Content of the OUTGOING command file [" & Path.GetFileName(sCmdFile) & "]:")
            Else
                WriteTraceTextLine("Content of the INCOMING command file [" & Path.GetFileName(sCmdFile) & "]:")
            End If
            WriteTraceTextLine("--------------------------------------------------------------------")
            'send content of the command file:
            Dim sw As StreamReader = Nothing
            If File.Exists(sCmdFile) Then
                sw = File.OpenText(sCmdFile)
                Do While Not sw.EndOfStream
                    WriteTraceTextLine(sw.ReadLine)
                Loop
                sw.Close()
            End If
            WriteTraceTextLine("--------------------------------------------------------------------")
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The first read of TraceLevel here triggers the registry load, and that value is kept so it
    ''' can be restored.
    ''' </summary>
    Public Shared Sub StartLog()	'called when Sm@rt starts
        Dim lastLevel As Integer = TraceSettings.TraceLevel
        Try
            'get own version:
            Dim exeAsm As Assembly = Assembly.GetExecutingAssembly
            Dim sVer As String = FileVersionInfo.GetVersionInfo(exeAsm.Location).FileVersion 'typical project settings...
            If sVer Is Nothing Then sVer = FileVersionInfo.GetVersionInfo(exeAsm.Location).ProductVersion
            If sVer Is Nothing Then sVer = ""
            ' Setting the level to 0 makes WriteTraceTextLine drop anything that might be traced
            ' during the deletion.
            TraceSettings.TraceLevel = 0
            DeleteOldLogs()
            'restore it to the last detected level:
            TraceSettings.TraceLevel = lastLevel
            'write log header:
            WriteTraceTextLine("-------------------------------------------------------------------------------")
            WriteTraceTextLine("SMAP3D trace log file. Version: " & sVer & " Created: " & DateTime.Now.ToString)
            WriteTraceTextLine("-------------------------------------------------------------------------------")
            WriteTraceTextLine("")
        Catch ex As Exception
            ' Only failures outside the write calls, for example while reading version info, reach
            ' this message box, because write errors are already swallowed.
            Controls.MsgBox.Create().Show("Tracelog file: " & sLogFile & ControlChars.Lf & ControlChars.Lf & ex.Message, MessageBoxIcon.Error, Nothing)
        End Try
    End Sub
    Public Shared Sub DeleteOldLogs(ByVal sFolder As String, ByVal sFileMask As String)
        'sort the log files by creation time and delete the oldest ones
        Const keepOnlyThisNumOflogs As Integer = 5
        Try
            Dim asLogFiles As String() = Directory.GetFiles(sFolder, sFileMask)
            ' SortedList orders the files by creation DateTime ascending, so index 0 is the
            ' oldest.
            Dim lstLogFiles As New SortedList
            Dim cdatetime As Object = Nothing
            For Each sTmp As String In asLogFiles
                cdatetime = File.GetCreationTime(sTmp)
                ' Files sharing an identical creation time keep only the first path found, so
                ' later ones are never candidates for deletion.
                If Not lstLogFiles.ContainsKey(cdatetime) Then
                    lstLogFiles.Add(cdatetime, sTmp)
                End If
            Next
            ' Deletion starts at the oldest entry. When fewer files exist than the constant, the
            ' upper bound is negative and the loop does not run.
            For i As Integer = 0 To lstLogFiles.Count - keepOnlyThisNumOflogs
                FileServer.DeleteFile(lstLogFiles.GetByIndex(i).ToString, False)
            Next
        Catch
        End Try
    End Sub
    Public Shared Sub DeleteOldLogs()
        ' Only files with the default prefix match this mask, so logs created with a custom prefix
        ' are not trimmed.
        DeleteOldLogs(TraceSettings.TraceLogPath, (DefaultLogPrefix & "*.log"))
    End Sub
    Public Shared Sub CloseLog()	'called when Sm@rt terminates
        Try
            WriteTraceTextLine("--------------------------------------------------------------------")
            WriteTraceTextLine("Trace log file - finished: " & DateTime.Now.ToString)
            WriteTraceTextLine("--------------------------------------------------------------------")
            ' Clearing the name lets the next InitLogFile create a fresh timestamped file. The
            ' viewer reference is dropped without killing the process.
            sLogFile = ""
            oNotepad = Nothing
        Catch
        End Try
    End Sub
#End Region
End Class
'End Trace related stuff
'------------------------
