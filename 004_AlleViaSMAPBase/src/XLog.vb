' Writes append-only log files as plain text or HTML, converts images to bitmaps through the
' native FreeImage library, and provides a static event hub that routes log messages to
' subscribers. xLog opens its file in the constructor: it either creates the file locally with a
' header or fetches the existing copy through FileServer to append to. Dispose closes the writer
' and passes the file back through FileServer.UploadAfterEdit. TXTLog and HTMLLogger only decide
' how the header and rows are formatted, so callers must construct, log, then Dispose. Log raises
' one shared event per category and sends exceptions to a separate handler table.
Imports AlleVia.Common
Imports System.IO

' Base class
Public MustInherit Class xLog : Implements IDisposable

  ''' <summary>
  ''' Local path the StreamWriter writes to, as returned by FileServer; sPath keeps the logical
  ''' location that is uploaded on close.
  ''' </summary>
  Dim dwnpath As String
  Protected file As StreamWriter
  Protected sPath As String
  ''' <summary>
  ''' Default title, kept when the constructor receives an empty title, and written by HTMLLogger's
  ''' parameterless Head.
  ''' </summary>
  Protected m_title As String = "SMAP Log File"

  Public Sub New()
    ' The default log sits beside the executable and is named after Branding.AppName with an .html
    ' extension, whichever subclass writes it.
    sPath = FileServer.BuildPath(Application.StartupPath, Branding.AppName & ".html")
    GetText()
  End Sub

  Public Sub New(ByVal LogFile As String, ByVal title As String)
    ' This is a string comparison, so an empty or Nothing title is not greater than "" and keeps
    ' the default. It must run before GetText, because a new file's header is written from there.
    If title > "" Then m_title = title
    ' general log
    sPath = LogFile
    GetText()
  End Sub

  ''' <summary>
  ''' A missing file gets a new local path, a new writer and the subclass header. An existing file
  ''' is fetched for edit and opened in append mode, so no second header is written and new rows
  ''' follow the old ones.
  ''' </summary>
  Private Sub GetText()
    Dim fExists As Boolean
    fExists = FileServer.FileExists(sPath)
    If Not fExists Then
      dwnpath = FileServer.GetLocalPath(sPath)
      file = New StreamWriter(dwnpath)
      ' Head is an overridable call made while the base constructor runs, before any derived
      ' constructor body; the subclasses' Head uses only base fields and shared helpers.
      Head()
    Else ' EXISTS
      dwnpath = FileServer.DownloadForEdit(sPath)
      file = New StreamWriter(dwnpath, True)  'append
    End If
  End Sub

  ''' <summary>
  ''' Closing flushes the writer, so the local copy is complete before it is handed back to
  ''' FileServer.
  ''' </summary>
  Protected Sub xCLose()
    file.Close()
    FileServer.UploadAfterEdit(sPath, False, False)
  End Sub

  ''' <summary>
  ''' Head() writes the default header for a newly created file; Head(title) takes the title
  ''' explicitly.
  ''' </summary>
  Protected MustOverride Sub Head()

  Protected MustOverride Sub Head(ByVal title As String)

  Public MustOverride Sub Log(ByVal text As String)
  Public MustOverride Sub Log(ByVal Text1 As String, ByVal text2 As String, ByVal Highlight As Boolean)

  Public MustOverride Sub RowSeparator()


  ''' <summary>
  ''' file is cleared after closing, so later Log calls have no writer.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    Me.xCLose()
    file = Nothing
  End Sub

End Class

''' <summary>
''' In the plain-text variant, rows are indented four spaces, the two columns are joined by a tab,
''' and Highlight has no effect on the output.
''' </summary>
Public Class TXTLog : Inherits xLog

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal LogFile As String)
    ' Passes an empty title, so the base default is kept; the text header uses Branding.AppName
    ' regardless.
    MyBase.new(LogFile, "")
  End Sub

  Public Overloads Overrides Sub Log(ByVal Text As String)
    file.WriteLine("    " & Text)
  End Sub

  Public Overloads Overrides Sub Log(ByVal Text1 As String, ByVal text2 As String, ByVal Highlight As Boolean)
    Dim TXT As String
    ' Example: Log("a.txt", "ok", True) writes four spaces, a.txt, a tab and ok.
    TXT = "    " & Text1 & vbTab & text2
    file.WriteLine(TXT)
  End Sub

  Public Overrides Sub RowSeparator()
    file.WriteLine("")
  End Sub

  Protected Overrides Sub Head()
    Dim TXT As String
    TXT = vbTab & Branding.AppName
    file.WriteLine(TXT)
    file.WriteLine("----------------------------------------------------------------------------------")
  End Sub

  Protected Overrides Sub Head(ByVal title As String)
    Dim TXT As String
    TXT = vbTab & title
    file.WriteLine(TXT)
    file.WriteLine("----------------------------------------------------------------------------------")
  End Sub

End Class

''' <summary>
''' In the HTML variant, the header opens the document, the style block and a two-column table, and
''' every later call appends one table row.
''' </summary>
Public Class HTMLLogger : Inherits xLog

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal LogFile As String, ByVal xtitle As String)
    MyBase.new(LogFile, xtitle)
  End Sub

  Protected Overrides Sub Head()
    ' Uses m_title, which the base constructor has already set before it calls Head.
    Head(m_title)
  End Sub


  Protected Overrides Sub Head(ByVal title As String)
    Dim TXT As String, bg As String
    TXT = "<html><meta http-equiv=""content-type"" content=""text/html; charset=UTF-8"" /><head><title>" & title & "</title>" & vbCrLf
    TXT = TXT & "<style> " & vbCrLf
    TXT = TXT & "body" & vbTab & "{ margin: 2px 10px 0px 10px; padding: 0px 0px 0px 0px; background: #ffffff; color: #000000; font-family: Verdana, Arial, Helvetica, sans-serif,MS UI Gothic; font-size: 70%; width: 100%;}" & vbCrLf
    TXT = TXT & "table   { width: 100%; font-size: 100%; background-color: white;  } " & vbCrLf
    TXT = TXT & "td" & vbTab & "{background: #ffffff;vertical-align: top;} " & vbCrLf
    TXT = TXT & "tdH" & vbTab & "{background: LightSalmon;vertical-align: top;} " & vbCrLf
    TXT = TXT & " th" & vbTab & "{background: Lavender ;vertical-align: top;}" & vbCrLf
    TXT = TXT & " .thM   {background: Lavender ;vertical-align: top; font-size: 130%} " & vbCrLf
    TXT = TXT & " .thL   {background: CornSilk ;vertical-align: top} " & vbCrLf
    TXT = TXT & " .trH   {background: Coral ;vertical-align: top} " & vbCrLf
    TXT = TXT & "</style>" & vbCrLf
    TXT = TXT & " <Body> " & vbCrLf
    TXT = TXT & " <table border=0 cellpadding=0 cellspacing=0 cols=2  > " & vbCrLf
    ' The title row spans both columns. The next row holds the localized column headings looked up
    ' under strFilename and strStatus.
    TXT = TXT & "<th class=thM colspan=2 >" & title & "</th>  " & vbCrLf
    TXT = TXT & "<tr><th width=70%>" & LocalLRS.GetStr("strFilename") & "</th><th>" & LocalLRS.GetStr("strStatus") & "</th></tr>" & vbCrLf
    ' Write is used rather than WriteLine because every piece already ends in vbCrLf. The table is
    ' left open, so the rows Log appends fall inside it.
    file.Write(TXT)
  End Sub

  Public Overrides Sub Log(ByVal text As String)
    Dim t1 As String, TXT As String
    ' HtmlEncode turns characters such as < and & into entities, so message text cannot break the
    ' table markup.
    t1 = System.Web.HttpUtility.HtmlEncode(text)
    TXT = "<tr><th class=thl colspan=2 >" & t1 & "</th></tr>"
    file.WriteLine(TXT)
  End Sub

  Public Overrides Sub Log(ByVal Text1 As String, ByVal text2 As String, ByVal Highlight As Boolean)
    Dim TXT As String, t1 As String, t2 As String
    t1 = System.Web.HttpUtility.HtmlEncode(Text1)
    t2 = System.Web.HttpUtility.HtmlEncode(text2)
    ' Highlight only gives the second cell the class trH, which the style block draws with a Coral
    ' background.
    If Not Highlight Then
      TXT = "<tr><td >" & t1 & "</td><td >" & t2 & "</td></tr>"
    Else
      TXT = "<tr><td >" & t1 & "</td><td class=trH>" & t2 & "</td></tr>"
    End If

    file.WriteLine(TXT)
  End Sub

  Public Overrides Sub RowSeparator()
    ' An empty two-cell row serves as the spacer.
    Log("", "", False)
  End Sub

End Class

''' <summary>
''' Converts image files to BMP through FreeImage and wraps every failure in ImageException.
''' </summary>
Public Class ImageLib

  Public Class ImageException : Inherits MultiLangException

    Public Sub New(ByVal det As String)
      MyBase.New(det)
    End Sub
  End Class

  ''' <summary>
  ''' The values are the format identifiers passed straight to FreeImage; FIF_IFF shares the value
  ''' of FIF_LBM.
  ''' </summary>
  Protected Enum FIF
    FIF_UNKNOWN = -1
    FIF_BMP = 0
    FIF_ICO = 1
    FIF_JPEG = 2
    FIF_JNG = 3
    FIF_KOALA = 4
    FIF_LBM = 5
    FIF_IFF = FIF_LBM
    FIF_MNG = 6
    FIF_PBM = 7
    FIF_PBMRAW = 8
    FIF_PCD = 9
    FIF_PCX = 10
    FIF_PGM = 11
    FIF_PGMRAW = 12
    FIF_PNG = 13
    FIF_PPM = 14
    FIF_PPMRAW = 15
    FIF_RAS = 16
    FIF_TARGA = 17
    FIF_TIFF = 18
    FIF_WBMP = 19
    FIF_PSD = 20
    FIF_CUT = 21
    FIF_XBM = 22
    FIF_XPM = 23
    FIF_DDS = 24
    FIF_GIF = 25
  End Enum

  ''' <summary>
  ''' Ansi declarations marshal file names as single-byte strings. The returned IntPtr is a native
  ''' bitmap handle that has to be released with FIUnload.
  ''' </summary>
  Private Declare Ansi Function FILoad Lib "FreeImage.dll" Alias "FreeImage_Load" (ByVal format As FIF, ByVal filename As String, Optional ByVal flags As Integer = 0) As IntPtr
  Private Declare Ansi Function FISave Lib "FreeImage.dll" Alias "FreeImage_Save" (ByVal format As FIF, ByVal dib As IntPtr, ByVal filename As String, Optional ByVal flags As Integer = 0) As Boolean
  Private Declare Ansi Sub FIUnload Lib "FreeImage.dll" Alias "FreeImage_Unload" (ByVal dib As IntPtr)
  Private Declare Ansi Function FIGetTypeFromFilename Lib "FreeImage.dll" Alias "FreeImage_GetFIFFromFilename" (ByVal filename As String) As FIF
  Private Declare Ansi Function FIGetFileType Lib "FreeImage.dll" Alias "FreeImage_GetFileType" (ByVal filename As String, Optional ByVal reserved As Integer = 0) As FIF

  ''' <summary>
  ''' Support is judged from the file name alone; any exception, such as the native library failing
  ''' to load, is reported as False.
  ''' </summary>
  Public Shared Function IsSupported(ByVal strImgFile As String) As Boolean
    Try
      Return (FIGetTypeFromFilename(strImgFile) <> FIF.FIF_UNKNOWN)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Sub ConvertToBitmap(ByVal strImgFile As String, ByVal strBmpFile As String)
    Dim fmt As FIF
    Dim dib As IntPtr
    Try
      ' Detection reads the file's content first and falls back to the name, so a file with a
      ' misleading extension still loads by its real format.
      fmt = FIGetFileType(strImgFile, 0)

      If (fmt = FIF.FIF_UNKNOWN) Then
        fmt = FIGetTypeFromFilename(strImgFile)
        If (fmt = FIF.FIF_UNKNOWN) Then
          Throw New NotSupportedException("unknown format")
        End If
      End If

      dib = FILoad(fmt, strImgFile, 0)

      If (dib = IntPtr.Zero) Then
        Throw New InvalidOperationException("load failed")
      End If

      ' The handle is released before throwing, so a failed save does not keep the native bitmap
      ' alive.
      If Not FISave(FIF.FIF_BMP, dib, strBmpFile, 0) Then
        FIUnload(dib)
        Throw New InvalidOperationException("save failed")
      End If

      FIUnload(dib)
    Catch ex As Exception
      ' Every failure, including those thrown above, becomes an ImageException prefixed with the
      ' source path, e.g. "scan.tif: load failed".
      Throw (New ImageException(strImgFile & ": " & ex.Message))
    End Try
  End Sub

End Class

''' <summary>
''' Each method raises one shared event, and subscribers decide where the message goes; exceptions
''' use a separate handler table instead of an event.
''' </summary>
Public Class Log
  ' Events. In general, these map to a logging category.

  Private Sub New() ' static class
  End Sub

  Public Const Log_Debug_Reg_Settings As String = "DEBUG_DUMP"

  ''' <summary>
  ''' Reads the debug switch once per process; the stored text must parse as True or False,
  ''' otherwise Boolean.Parse throws and the type fails to initialize.
  ''' </summary>
  Shared Sub New()
    ' set val
    _bDebugEnabled = Boolean.Parse(RegServer.GetMachineTopSetting(Log_Debug_Reg_Settings, "false"))
  End Sub

  Public Shared Event App_Functionality As LogEventDelegate
  Public Shared Event Information As LogEventDelegate
  Public Shared Event Warning As LogEventDelegate
  Public Shared Event [Error] As LogEventDelegate
  Public Shared Event Debug As LogEventDelegate

  ' Delegates.
  Public Delegate Sub LogEventDelegate(ByVal source As String, ByVal message As String)

  ' For filtering debugging messages.
  Private Shared ReadOnly _bDebugEnabled As Boolean
  ''' <summary>
  ''' Exception handlers, keyed by the delegate itself; this stays Nothing until the first
  ''' registration.
  ''' </summary>
  Private Shared _Exc As Hashtable

  Private Overloads Shared Function _Exception(ByVal source As String, ByVal message As String) As Boolean
    If _Exc Is Nothing Then
      Return (False)
    End If
    Dim handler As LogEventDelegate
    ' Hashtable order is unspecified, so handlers cannot rely on being called in the order they
    ' were registered.
    For Each handler In _Exc.Values
      handler(source, message)
    Next
    ' Returns True whenever the table exists, even after every handler has been removed.
    Return (True)
  End Function

  Public Shared Sub RegisterErrorHND(ByVal funct As LogEventDelegate)
    If _Exc Is Nothing Then _Exc = New Hashtable
    ' Hashtable.Add throws if an equal delegate, meaning the same method and target, is already
    ' registered.
    _Exc.Add(funct, funct)
  End Sub

  Public Shared Sub DeRegisterErrorHND(ByVal funct As LogEventDelegate)
    If Not (_Exc Is Nothing) Then
      _Exc.Remove(funct)
    End If
  End Sub


  ' Raise an application generated exception event.
  Public Overloads Shared Sub LogAppFunc(ByVal source As String, ByVal message As String)
    RaiseEvent App_Functionality(source, message)
  End Sub

  Public Overloads Shared Sub LogInformation(ByVal source As String, ByVal message As String)
    RaiseEvent Information(source, message)
  End Sub

  Public Overloads Shared Sub LogWarning(ByVal source As String, ByVal message As String)
    RaiseEvent Warning(source, message)
  End Sub

  Public Overloads Shared Sub LogError(ByVal source As String, ByVal message As String)
    RaiseEvent [Error](source, message)
  End Sub

  Public Overloads Shared Sub LogException(ByVal e As Exception)
    ' If no event handlers registered, throw the exception.
    If Not _Exception(e.Source, e.Message) Then
      Throw e  'default
    End If
  End Sub

  Public Overloads Shared Sub LogException(ByVal source As String, ByVal message As String)
    Dim bb As Boolean
    ' This overload never rethrows, and the result is ignored.
    bb = _Exception(source, message)
  End Sub

  Public Overloads Shared Sub LogDebug(ByVal source As String, ByVal message As String)

    ' The flag is fixed when the type initializes, so a changed setting applies only in a new
    ' process.
    If Not _bDebugEnabled Then
      Return
    End If

    RaiseEvent Debug(source, message)
  End Sub

  ' Generic log messaging.
  Public Overloads Shared Sub LogMessage(ByVal source As String, ByVal message As String, ByVal msgType As System.Windows.Forms.MessageBoxIcon)
    ' MessageBoxIcon.Hand and Stop equal Error, Warning equals Exclamation, and Asterisk equals
    ' Information, so each routes the same way as its match. None and Question fall through to
    ' LogAppFunc.
    Select Case msgType
      Case System.Windows.Forms.MessageBoxIcon.Error
        LogError(source, message)
        Exit Sub
      Case System.Windows.Forms.MessageBoxIcon.Exclamation
        LogWarning(source, message)
        Exit Sub
      Case System.Windows.Forms.MessageBoxIcon.Information
        LogInformation(source, message)
        Exit Sub
    End Select

    LogAppFunc(source, message)
  End Sub

End Class   ' Log
