Imports AlleVia.Common

''' <summary>
''' Writes each message to the targets its LogMode names (message box, text box, file, memory),
''' limited by the filter the caller passes.
''' </summary>
Public Class LogMan
    Implements IDisposable

    ''' <summary>
    ''' The values are bit flags, so modes combine with Or and are tested with And; FILE_BOX is 6
    ''' (FILE 4 plus BOX 2), and ALL is 15, all four targets.
    ''' </summary>
    <Flags()>
    Public Enum LOG_MODE
        NO = 0
        MSG = 1
        BOX = 2
        FILE = 4
        MEM = 8
        FILE_BOX = FILE Or BOX
        ALL = MSG Or BOX Or FILE Or MEM
    End Enum

    ''' <summary>
    ''' The targets this logger may write to; each text Log call intersects it with the caller's
    ''' lmFilter, so a target must be in both to be written.
    ''' </summary>
    Public LogMode As LOG_MODE
    Public bCriticalMessageBox As Boolean = True
    ''' <summary>
    ''' BOX writes are skipped while this is Nothing, even when the mode includes BOX.
    ''' </summary>
    Public box As TextBoxBase
    ''' <summary>
    ''' FILE writes are skipped while this is null or empty; the first write opens it through
    ''' StartLog.
    ''' </summary>
    Public strFile As String
    ''' <summary>
    ''' Created by the constructor when the mode includes MEM, and otherwise on the first MEM write,
    ''' so it may be Nothing until then.
    ''' </summary>
    Public mem As Specialized.StringCollection
    Public FilterLang As Language
    ''' <summary>
    ''' The open file writer; Nothing until StartLog or the first file write, and set back to
    ''' Nothing by CloseLog.
    ''' </summary>
    Private sw As IO.StreamWriter

    Public Shared ReadOnly Property strApp As String
        Get
            Return Branding.AppName
        End Get
    End Property

    Public Sub New()
        Me.New(LOG_MODE.MSG)
    End Sub

    Public Sub New(ByVal mode As LOG_MODE)
        LogMode = mode
        If (mode And LOG_MODE.MEM) <> 0 Then mem = New Specialized.StringCollection
    End Sub

    ''' <summary>
    ''' With LogMode FILE_BOX (6) and the default filter ALL (15), m is 6, so the line goes to the
    ''' box and the file and no message box shows. txtLong, when given, replaces txt in the box,
    ''' file and memory, but the message box always shows txt. The result is the user's button only
    ''' when a message box shows, otherwise Ok.
    ''' </summary>
    Public Overridable Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
        Dim m As LOG_MODE = LogMode And lmFilter
        Dim line As String = AddStyle(If(txtLong, txt), ls)
        If (m And LOG_MODE.BOX) <> 0 AndAlso box IsNot Nothing Then box.AppendText(line & vbCrLf)
        If (m And LOG_MODE.FILE) <> 0 AndAlso Not String.IsNullOrEmpty(strFile) Then
            ' A file not yet opened is opened in append mode and without a header.
            If sw Is Nothing Then StartLog(True, False)
            sw.WriteLine(strNow() & " " & line)
            ' Each line is flushed at once, so the file holds it even if CloseLog is never called.
            sw.Flush()
        End If
        If (m And LOG_MODE.MEM) <> 0 Then
            If mem Is Nothing Then mem = New Specialized.StringCollection
            mem.Add(line)
        End If
        If (m And LOG_MODE.MSG) <> 0 Then Return MsgBox(txt, ls, strApp)
        Return MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' An exception goes to the targets like a text; with bCriticalMessageBox it is also shown in
    ''' a message box when the mode shows none.
    ''' </summary>
    Public Overridable Sub Log(ByVal ex As Exception, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL)
        ' Unlike the text overload, this starts from lmFilter alone; the text overload it calls
        ' still intersects it with LogMode.
        Dim m As LOG_MODE = lmFilter
        ' When LogMode has no MSG, the box is shown here, and MSG is dropped from the filter so
        ' the call below cannot show a second one.
        If bCriticalMessageBox AndAlso (LogMode And LOG_MODE.MSG) = 0 Then
            MsgBox(ex.Message, MsgBoxStyle.Critical, strApp)
            m = m And Not LOG_MODE.MSG
        End If
        ' The targets get the message followed by the stack trace; a message box shows only the
        ' message.
        Log(ex.Message, MsgBoxStyle.Critical, m, ex.Message & vbCrLf & ex.StackTrace)
    End Sub

    Public Overridable Sub Log(ByVal ex As MultiLangException, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL)
        Log(CType(ex, Exception), lmFilter)
    End Sub

    ''' <summary>
    ''' Only errors of the filtered language (or of no language) are logged.
    ''' </summary>
    Public Overridable Sub Log(ByVal ex As FilterLangException, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL)
        If ex.MatchLang(FilterLang) Then Log(CType(ex, Exception), lmFilter)
    End Sub

    ''' <summary>
    ''' Any open writer is closed first, so at most one is open. bAppend False truncates the file,
    ''' and the parent folder is created when missing.
    ''' </summary>
    Public Sub StartLog(ByVal bAppend As Boolean, ByVal bHeader As Boolean)
        CloseLog()
        FileServer.CreateDirIfNotExist(FileServer.GetParentFolderName(strFile))
        sw = New IO.StreamWriter(strFile, bAppend, System.Text.Encoding.UTF8)
        If bHeader Then sw.WriteLine("==== " & strApp & " " & strNow() & " ====")
        sw.Flush()
    End Sub

    Public Sub CloseLog(Optional ByVal bFooter As Boolean = False)
        ' Calling this with no file open does nothing, so it may be called repeatedly.
        If sw Is Nothing Then Return
        If bFooter Then sw.WriteLine("==== " & strNow() & " ====")
        sw.Close()
        sw = Nothing
    End Sub

    ''' <summary>
    ''' Only the icon bits are kept, so button bits do not change the prefix: Critical Or YesNo is
    ''' 16 + 4 = 20, and 20 And 112 gives 16, so the prefix is "[ERROR] ". A style with no icon
    ''' returns the text unchanged.
    ''' </summary>
    Public Shared Function AddStyle(ByVal txt As String, ByVal ls As MsgBoxStyle) As String
        Select Case ls And (MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.Exclamation Or MsgBoxStyle.Information)
            Case MsgBoxStyle.Critical : Return "[ERROR] " & txt
            Case MsgBoxStyle.Exclamation : Return "[WARNING] " & txt
            Case MsgBoxStyle.Information : Return "[INFO] " & txt
            Case MsgBoxStyle.Question : Return "[?] " & txt
        End Select
        Return txt
    End Function

    Public Shared Function strNow() As String
        ' Year, month, day and then the time on a 24-hour clock, so the log lines sort by time as
        ' text.
        Return Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' The file is closed without a footer.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        CloseLog()
    End Sub
End Class
