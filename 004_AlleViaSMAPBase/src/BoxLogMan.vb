' Provides LogMan variants that each pick a LOG_MODE for the base class and set inherited fields
' (message-box flag, text box, file path), plus two overrides that turn log calls into thrown
' exceptions or tooltip text. MemoryLogMan replays its collected entries into a FileLogMan when
' dumped. SpeedMan and SpeedManFix are stopwatch helpers that measure with Now.TimeOfDay, so each
' start call must come before its matching end call. PropToStringBase renders an object's
' browsable properties, sorted by display name, for debugging.
Option Explicit On
Option Strict Off
Imports System.Runtime.InteropServices
Imports AlleVia.Common

Public Class EmptyLogMan
    Inherits LogMan
    Public Sub New(Optional ByVal bCriticalMessageBox As Boolean = False)
        MyBase.New(LogMan.LOG_MODE.NO)
        Me.bCriticalMessageBox = bCriticalMessageBox
    End Sub
End Class
Public Class MessageLogMan
    Inherits LogMan
    Public Sub New(Optional ByVal bCriticalMessageBox As Boolean = True)
        MyBase.New(LOG_MODE.MSG)
        Me.bCriticalMessageBox = bCriticalMessageBox
    End Sub

End Class
''' <summary>
''' Replaces logging with failure: every Log overload here throws instead of recording anything, so
''' callers see each message as an exception.
''' </summary>
Public Class ExceptionLogMan
    Inherits LogMan

    Public Sub New()
        MyBase.New(LOG_MODE.NO)
        bCriticalMessageBox = False
    End Sub
    Public Overrides Sub Log(ByVal ex As FilterLangException, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL)
        Throw ex
    End Sub
    Public Overrides Sub Log(ByVal ex As AlleVia.Common.MultiLangException, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL)
        Throw ex
    End Sub
    ''' <summary>
    ''' The style is folded into the exception text through AddStyle; the filter and long text are
    ''' ignored.
    ''' </summary>
    Public Overrides Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
        Throw New Exception(AddStyle(txt, ls))
    End Function
End Class

Public Class BoxLogMan
    Inherits LogMan
    Public Sub New(ByVal box As TextBoxBase)
        MyBase.New(LOG_MODE.BOX)
        Me.box = box
    End Sub

End Class
Public Class FileLogMan
    Inherits LogMan
    Private Const LOG_EXT As String = "log"
    Public Sub New()
        MyBase.New(LOG_MODE.FILE)
        ' With no arguments the log goes to the temp directory, named after the application, with
        ' no date suffix.
        GenerateName(FileServer.GetTempDirectory(), Branding.AppName, False)
    End Sub
    Public Sub New(ByVal strFilePath As String)
        MyBase.New(LOG_MODE.FILE)
        Me.strFile = strFilePath
    End Sub
    Public Sub New(ByVal strFolder As String, ByVal strFileNameWithoutExt As String, Optional ByVal bWithDate As Boolean = False)
        MyBase.New(LOG_MODE.FILE)
        GenerateName(strFolder, strFileNameWithoutExt, bWithDate)
    End Sub
    ''' <summary>
    ''' Builds strFile as the trimmed name, optionally followed by the strNow text in brackets with
    ''' colons changed to dots (colons are not valid in Windows file names), then ".log". Any
    ''' failure, whether creating the folder or building the path, is rethrown as
    ''' LogCreationFailedException carrying only the folder.
    ''' </summary>
    Public Sub GenerateName(ByVal strFolder As String, ByVal strName As String, Optional ByVal bWithDate As Boolean = False)
        Try
            FileServer.CreateDirIfNotExist(strFolder)
            strFile = FileServer.BuildPath(strFolder, Trim(strName))
            If bWithDate Then strFile &= " [" & strNow().Replace(":", ".") & "]"
            strFile &= "." & LOG_EXT
        Catch ex As Exception
            Throw New LogCreationFailedException(strFolder)
        End Try
    End Sub
End Class

Public Class BoxFileLogMan
    Inherits FileLogMan
    ''' <summary>
    ''' No base constructor is named, so FileLogMan's parameterless one runs first and the file name
    ''' is generated in the temp directory; the mode is then switched to FILE_BOX.
    ''' </summary>
    Public Sub New(ByVal box As TextBoxBase)
        Me.box = box
        Me.LogMode = LOG_MODE.FILE_BOX
    End Sub

End Class
Public Class MemoryLogMan
    Inherits LogMan
    Public Sub New()
        MyBase.New(LOG_MODE.MEM)
        bCriticalMessageBox = False
    End Sub
    ''' <summary>
    ''' Requires mem to be filled, otherwise InvalidOperationException; each stored entry is written
    ''' in order through a new FileLogMan at the default temp path, using the ALL filter so nothing
    ''' is filtered out.
    ''' </summary>
    Public Sub Dump()
        If (mem Is Nothing) Then Throw New InvalidOperationException()
        Dim fl As New FileLogMan()
        For i As Integer = 0 To mem.Count - 1
            fl.Log(mem(i), MsgBoxStyle.OkOnly, LOG_MODE.ALL, Nothing)
        Next
        fl.Dispose()
    End Sub
    Public Sub Dump(ByVal strFile As String)

        If (mem Is Nothing) Then Throw New InvalidOperationException()
        ' Same replay as the parameterless Dump, but to the given file path as is, with no
        ' extension added.
        Dim fl As New FileLogMan(strFile)
        For i As Integer = 0 To mem.Count - 1
            fl.Log(mem(i), MsgBoxStyle.OkOnly, LOG_MODE.ALL, Nothing)
        Next
        fl.Dispose()
    End Sub

End Class

Public Class ToolTipLogMan
    Inherits LogMan
    Protected m_ttp As ToolTip
    Protected m_ctr As Control
    Public Sub New(ByVal ttp As ToolTip, ByVal ctr As Control)
        m_ttp = ttp : m_ctr = ctr

    End Sub
    ''' <summary>
    ''' Shows the text as the control's tooltip and ignores the style and filter; the result is
    ''' MsgBoxResult's default zero value, which no named result uses.
    ''' </summary>
    Public Overrides Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
        m_ttp.SetToolTip(m_ctr, txt)
        Dim mbr As MsgBoxResult
        Return mbr

    End Function
End Class
''' <summary>
''' Collects timed labels for one session: BeginL records the start and the message, and EndL stores
''' the elapsed time in front of it.
''' </summary>
Public Class SpeedMan
    Private s As Specialized.StringCollection
    Private msg As String
    Private t, t1 As TimeSpan
    Private m_SS As String
    Public Sub New(ByVal sesionS As String)
        m_SS = sesionS
        s = New Specialized.StringCollection
    End Sub
    Public Sub Clear()
        s.Clear()
    End Sub
    Public Sub BeginL(ByVal Message As String)
        msg = Message
        t = Now.TimeOfDay
    End Sub
    ''' <summary>
    ''' Must follow BeginL; msg is overwritten with the prefixed text, so a second EndL measures
    ''' from the same start and prefixes again. Example: start 10.5 s, end 12.75 s gives "[2.2500 s]
    ''' msg".
    ''' </summary>
    Public Sub EndL()
        t1 = Now.TimeOfDay
        msg = "[" & Format(t1.TotalSeconds - t.TotalSeconds, "####0.0000") & " s] " & msg
        s.Add(msg)
    End Sub
    Public Sub Dump(ByVal filename As String)
        ' Opens in append mode with UTF-8, so each dump adds a header block after any earlier
        ' content.
        Dim sw As New System.IO.StreamWriter(filename, True, System.Text.Encoding.UTF8)
        Try
            sw.WriteLine(" =============================================================================")
            sw.WriteLine(Now.ToString & "   " & m_SS)
            sw.WriteLine(" =============================================================================")
            For i As Integer = 0 To s.Count - 1
                sw.WriteLine(s(i))
            Next
        Finally
            sw.Close()
        End Try
    End Sub
    Public Sub Dump()
        Dump("C:\Speed.log")
    End Sub
    ''' <summary>
    ''' With Header the block is appended after the box's existing text; without it the box is
    ''' cleared first and only the lines are written.
    ''' </summary>
    Public Sub Dump(ByRef T As TextBoxBase, Optional ByVal Header As Boolean = True)
        If Header Then
            T.Text &= " =============================================================================" & ControlChars.CrLf
            T.Text &= Now.ToString & "   " & m_SS & ControlChars.CrLf
            T.Text &= " =============================================================================" & ControlChars.CrLf
        Else
            T.Text = ""
        End If
        For i As Integer = 0 To s.Count - 1
            T.Text &= s(i) & ControlChars.CrLf
        Next

    End Sub
End Class
''' <summary>
''' Holds a fixed number of timing slots, each with its own start time, accumulated total and
''' description.
''' </summary>
Public Class SpeedManFix
    Private m_tims() As Double
    Private m_p() As TimeSpan 'passo per il calcolo
    Private m_desc() As String
    Private mainDesc As String

    Public Sub New(ByVal count As Integer, ByVal Description As String)
        '****
        '* Count il numero degli istanti
        '* Description la descrizione del test 
        '****

        ReDim m_tims(count - 1)
        ReDim m_p(count - 1)
        ReDim m_desc(count - 1)
        mainDesc = Description
    End Sub
    Public Property Desc(ByVal index As Integer) As String
        Get
            If index > m_tims.Length - 1 Then
                Throw New ArgumentException("index cannot be higher than array length")
            End If
            Return m_desc(index)
        End Get
        Set(ByVal Value As String)
            If index > m_tims.Length - 1 Then
                Throw New ArgumentException("index cannot be higher than array length")
            End If
            m_desc(index) = Value
        End Set

    End Property
    ''' <summary>
    ''' A replacing array needs at least as many entries as the count given to New, because ToString
    ''' reads one description per slot.
    ''' </summary>
    Public Property Desc() As String()
        Get
            Return m_desc
        End Get
        Set(ByVal Value As String())
            m_desc = Value
        End Set
    End Property
    Public Sub Start(ByVal index As Integer)
        m_p(index) = Now.TimeOfDay
    End Sub
    Public Sub EndL(ByVal index As Integer)
        ' Adds to the slot's total rather than replacing it, so repeated Start/EndL pairs sum.
        ' Example: runs of 0.5 s and 0.25 s leave 0.75 s.
        m_tims(index) += (Now.TimeOfDay.TotalSeconds() - m_p(index).TotalSeconds)
    End Sub
    Public Overrides Function ToString() As String
        Dim strTmp As String = ""
        ' One line per slot, each formatted like SpeedMan's lines; slots never ended show 0.0000.
        For i As Integer = 0 To m_tims.Length - 1
            strTmp &= "[" & Format(m_tims(i), "####0.0000") & " s] " & m_desc(i) & ControlChars.CrLf
        Next
        Return strTmp
    End Function
    Public Sub Dump(ByVal filename As String)
        Dim sw As New System.IO.StreamWriter(filename, True, System.Text.Encoding.UTF8)
        Try
            sw.Write(" =============================================================================" & ControlChars.CrLf)
            sw.Write(Now.ToString & "   " & mainDesc & ControlChars.CrLf)
            sw.Write(" =============================================================================" & ControlChars.CrLf)
            sw.Write(Me.ToString())
        Finally
            sw.Close()
        End Try
    End Sub
    Public Sub Dump()
        Dump("C:\SpeedX.log")
    End Sub
    Public Sub Dump(ByRef T As TextBoxBase)
        T.Text &= " =============================================================================" & ControlChars.CrLf
        T.Text &= Now.ToString & "   " & mainDesc & ControlChars.CrLf
        T.Text &= " =============================================================================" & ControlChars.CrLf
        T.Text &= Me.ToString()
    End Sub

End Class

Public MustInherit Class PropToStringBase

    Public Overrides Function ToString() As String
        Return ClassToString(Me)
    End Function

    ' NOSTRA IMPLEMENTAZIONE PER CONVERTIRE TUTTE LE PROPRIETA' IN UNA STRINGA PER IL DEBUG
    Public Shared Function ClassToString(ByVal obj As Object) As String
        Dim strOut As String = ""
        Try
            ' Passing True skips any custom type descriptor, so only the type's own properties are
            ' listed.
            Dim props As ComponentModel.PropertyDescriptorCollection = ComponentModel.TypeDescriptor.GetProperties(obj, True)
            Dim sl As New SortedList(props.Count)

            For Each pd As ComponentModel.PropertyDescriptor In props
                Try
                    ' Each value is stored under its display name, with Chr(3) before the name and
                    ' Chr(2) between name and value. A duplicate display name or a failing getter
                    ' throws, and the catch drops that property, keeping the first entry.
                    If pd.IsBrowsable Then sl.Add(pd.DisplayName, Chr(3) & pd.DisplayName & Chr(2) & CStr(pd.GetValue(obj)))
                Catch ex As Exception

                End Try
            Next
            For i As Integer = 0 To sl.Count - 1
                ' SortedList keeps the keys ordered, so the lines come out alphabetically by
                ' display name.
                strOut &= CType(sl.GetByIndex(i), String) & ControlChars.CrLf
            Next

        Catch ex As Exception
            ' On an outer failure the lines gathered so far are kept and the exception message is
            ' appended.
            strOut &= ControlChars.CrLf & ex.Message
        End Try
        Return strOut
    End Function

End Class
