''' <summary>
''' Contract for a named process that raises ProgressChanged with ProgressEventArgs.
''' </summary>
Public Delegate Sub ProgressEventHandler(ByVal sender As Object, ByVal e As ProgressEventArgs)
Public Interface IProgressMarker
    Event ProgressChanged As ProgressEventHandler
    ReadOnly Property ProcessName() As String
End Interface
