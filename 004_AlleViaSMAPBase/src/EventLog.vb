''' <summary>
''' The application's event log: each entry goes to the trace listeners with its source, type
''' and the method that logged it.
''' </summary>
Public Class EventLog
    Public Enum EventSource
        IO
        CAD
        Unicad
        SmapAgent
    End Enum

    ''' <summary>
    ''' stackIndex counts the frames above Log: 1 names the caller.
    ''' </summary>
    Public Shared Sub Log(ByVal msg As String, ByVal source As EventSource, Optional ByVal entry As EventLogEntryType = EventLogEntryType.Information,
                          Optional ByVal stackIndex As Integer = 1, Optional ByVal eventID As Integer = 0)
        Dim m As Reflection.MethodBase = New StackTrace().GetFrame(System.Math.Min(stackIndex, New StackTrace().FrameCount - 1)).GetMethod()
        System.Diagnostics.Trace.WriteLine(String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2} [{3}] {4}.{5}: {6}", Now, entry, eventID, source, m.DeclaringType?.Name, m.Name, msg), source.ToString())
    End Sub
End Class
