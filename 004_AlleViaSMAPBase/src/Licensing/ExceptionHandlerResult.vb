' Outcomes that an ExceptionHandler delegate returns to steer its caller after an exception.
Namespace Licensing
    Public Enum ExceptionHandlerResult
        Reconnect
        NoAction
        Quit
        Retry
    End Enum

    Public Delegate Function ExceptionHandler(ByVal exception As Exception) As ExceptionHandlerResult

End Namespace
