' Connects the xLog writers and an in-memory list to the BaseLogHandler callbacks, one On method
' per log category. XLog_Logger keeps one file open from construction until Close and chooses HTML
' or text by the path's extension. XLog_Logger_SAFE reopens and closes the file around every
' message while staying registered. StringLogger keeps messages in arrival order and exposes them
' by index and by enumeration.
Imports System.Data.OleDb
Imports AlleVia.Common

Public Class XLog_Logger : Inherits BaseLogHandler

  Private _aLog As xLog
  Private _logpath As String
  Private ReadOnly _Header As String

  ''' <summary>
  ''' Opens the log immediately, so an unusable path fails here with LogCreationFailedException.
  ''' </summary>
  Public Sub New(ByVal logPath As String, ByVal header As String)
    Me._logpath = logPath
    _Header = header
    CreateLog()
  End Sub

  ''' <summary>
  ''' Replaces any open log with a new one. With a blank path nothing is opened and the current
  ''' _aLog is kept.
  ''' </summary>
  Protected Sub CreateLog()

    If Me._logpath.Trim > "" Then
      Dim Ext As String
      ' Upper-casing makes the test case-insensitive: report.Html and report.htm both get an
      ' HTMLLogger, and any other extension gets a TXTLog.
      Ext = UCase(FileServer.GetExtensionName(_logpath))
      If Not _aLog Is Nothing Then
        _aLog.Dispose()
        _aLog = Nothing
      End If
      Try
        If Ext = "HTML" Or Ext = "HTM" Then
          _aLog = New HTMLLogger(Me._logpath, Me._Header)
        Else
          _aLog = New TXTLog(Me._logpath)
        End If
      Catch ex As Exception
        ' Stops receiving events before throwing, so a failed file does not leave a registered
        ' handler without a log.
        Me.DeRegister()
        Throw (New LogCreationFailedException(Me._logpath))
      End Try
    End If

  End Sub

  Public Overrides Sub OnAppFunctionality(ByVal source As String, ByVal message As String)
    ' App messages are written as a timestamped full-width line followed by an empty spacer row.
    _aLog.Log(Now.ToString & " " & message)
    _aLog.Log("", "", False)
  End Sub

  Public Overrides Sub OnInformation(ByVal source As String, ByVal message As String)
    _aLog.Log(source, message, False)
  End Sub

  Public Overrides Sub OnWarning(ByVal source As String, ByVal message As String)
    _aLog.Log(source, (message), False)
  End Sub

  Public Overrides Sub OnError(ByVal source As String, ByVal message As String)
    ' Errors and exceptions are written with Highlight True, while information and warnings are
    ' not.
    _aLog.Log(source, (message), True)
  End Sub

  Public Overrides Sub OnException(ByVal source As String, ByVal message As String)
    _aLog.Log(source, (message), True)
  End Sub

  Public Overrides Sub OnDebug(ByVal source As String, ByVal message As String)
    ' The prefix marks debug rows in the first column, e.g. DEBUG |Loader.
    _aLog.Log("DEBUG |" & source, (message), False)
  End Sub

  ' close
  Public Sub Close(Optional ByVal bDeRegister As Boolean = True)
    ' Close never throws and always clears _aLog. After it, the base On handlers fail until
    ' CreateLog runs again. With bDeRegister False only the file is closed and the messages keep
    ' coming.
    Try
      ' stop event handling, 
      If bDeRegister Then Me.DeRegister()
      ' close file
      _aLog.Dispose()
      _aLog = Nothing
    Catch
      _aLog = Nothing
    End Try
  End Sub

End Class

''' <summary>
''' Each handler opens the file, which downloads it and appends, writes through the base handler,
''' then closes with False. The upload therefore happens after every message, and events keep
''' arriving.
''' </summary>
Public Class XLog_Logger_SAFE : Inherits XLog_Logger

  Public Sub New(ByVal logPath As String, ByVal header As String)
    MyBase.New(logPath, header)
  End Sub

  'Opens file HTML serially
  Public Overrides Sub OnAppFunctionality(ByVal source As String, ByVal message As String)
    ' CreateLog has to come first because the previous Close left _aLog as Nothing.
    CreateLog()
    MyBase.OnAppFunctionality(source, message)
    Me.Close(False)
  End Sub

  Public Overrides Sub OnInformation(ByVal source As String, ByVal message As String)
    CreateLog()
    MyBase.OnInformation(source, message)
    Me.Close(False)
  End Sub

  Public Overrides Sub OnWarning(ByVal source As String, ByVal message As String)
    CreateLog()
    MyBase.OnWarning(source, message)
    Me.Close(False)
  End Sub

  Public Overrides Sub OnError(ByVal source As String, ByVal message As String)
    CreateLog()
    MyBase.OnError(source, message)
    Me.Close(False)
  End Sub

  Public Overrides Sub OnException(ByVal source As String, ByVal message As String)
    CreateLog()
    MyBase.OnException(source, message)
    Me.Close(False)
  End Sub

  Public Overrides Sub OnDebug(ByVal source As String, ByVal message As String)
    CreateLog()
    MyBase.OnDebug(source, message)
    Me.Close(False)
  End Sub
End Class

Public Class StringLogger : Inherits BaseLogHandler : Implements IEnumerable

  ''' <summary>
  ''' Holds every message received, in arrival order; this class never clears it.
  ''' </summary>
  <CLSCompliant(False)> Protected _LC As New LoggerItemCollection

  Public Sub New()
  End Sub

  Public Overrides Sub OnAppFunctionality(ByVal source As String, ByVal message As String)
    _LC.Add(New LoggerItem(source, message, LogEvent.APP_FUNCTIONALITY))
  End Sub

  Public Overrides Sub OnInformation(ByVal source As String, ByVal message As String)
    _LC.Add(New LoggerItem(source, message, LogEvent.INFORMATION))
  End Sub

  Public Overrides Sub OnWarning(ByVal source As String, ByVal message As String)
    _LC.Add(New LoggerItem(source, message, LogEvent.WARNING))
  End Sub

  Public Overrides Sub OnError(ByVal source As String, ByVal message As String)
    _LC.Add(New LoggerItem(source, message, LogEvent.ERROR))
  End Sub

  Public Overrides Sub OnException(ByVal source As String, ByVal message As String)
    _LC.Add(New LoggerItem(source, message, LogEvent.EXCEPTION))
  End Sub

  Public Overrides Sub OnDebug(ByVal source As String, ByVal message As String)
    _LC.Add(New LoggerItem(source, message, LogEvent.DEBUG))
  End Sub

  Public ReadOnly Property Count() As Integer
    Get
      Count = _LC.Count
    End Get
  End Property

  Default Public ReadOnly Property Item(ByVal index As Integer) As LoggerItem
    Get
      ' The index is zero-based, and an index outside 0 to Count-1 throws from the underlying
      ' ArrayList.
      Return _LC.Item(index)
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    Return _LC.GetEnumerator()
  End Function

  Public Class LoggerItem

    Public Sub New(ByVal xsource As String, ByVal mess As String, ByVal typ As LogEvent)
      Source = xsource
      Message = mess
      Type = typ
    End Sub

    Public Source, Message As String
    Public Type As LogEvent
  End Class

  Public Class LoggerItemCollection : Inherits CollectionBase

    ''' <summary>
    ''' Adding through InnerList bypasses CollectionBase's OnInsert and OnValidate hooks.
    ''' </summary>
    Sub Add(ByVal L As LoggerItem)
      MyBase.InnerList.Add(L)
    End Sub

    Default Public Property Item(ByVal index As Integer) As LoggerItem
      Get
        Return MyBase.InnerList.Item(index)
      End Get

      Set(ByVal Value As LoggerItem)
        MyBase.InnerList.Item(index) = Value
      End Set
    End Property
  End Class

End Class

''' <summary>
''' Its text is the log path that could not be opened.
''' </summary>
Public Class LogCreationFailedException : Inherits MultiLangException
  Public Sub New(ByVal s As String)
    MyBase.New(s)
  End Sub
End Class
