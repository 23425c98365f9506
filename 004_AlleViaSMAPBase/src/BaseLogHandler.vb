''' <summary>
''' Receives the messages of the Log events from construction until DeRegister.
''' </summary>
Public MustInherit Class BaseLogHandler

    ''' <summary>
    ''' Subscribing in the constructor means a derived instance gets messages as soon as it is
    ''' built. Exceptions come through the registered error handler, not through an event.
    ''' </summary>
    Protected Sub New()
        AddHandler Log.App_Functionality, AddressOf OnAppFunctionality
        AddHandler Log.Information, AddressOf OnInformation
        AddHandler Log.Warning, AddressOf OnWarning
        AddHandler Log.Error, AddressOf OnError
        AddHandler Log.Debug, AddressOf OnDebug
        Log.RegisterErrorHND(AddressOf OnException)
    End Sub

    ''' <summary>
    ''' Removes exactly what the constructor added, so the instance keeps getting messages until
    ''' this is called.
    ''' </summary>
    Public Sub DeRegister()
        RemoveHandler Log.App_Functionality, AddressOf OnAppFunctionality
        RemoveHandler Log.Information, AddressOf OnInformation
        RemoveHandler Log.Warning, AddressOf OnWarning
        RemoveHandler Log.Error, AddressOf OnError
        RemoveHandler Log.Debug, AddressOf OnDebug
        Log.DeRegisterErrorHND(AddressOf OnException)
    End Sub

    Public MustOverride Sub OnAppFunctionality(ByVal source As String, ByVal message As String)
    Public MustOverride Sub OnInformation(ByVal source As String, ByVal message As String)
    Public MustOverride Sub OnWarning(ByVal source As String, ByVal message As String)
    Public MustOverride Sub OnError(ByVal source As String, ByVal message As String)
    ''' <summary>
    ''' Unlike the other handlers, this one is reached through RegisterErrorHND, not through a Log
    ''' event.
    ''' </summary>
    Public MustOverride Sub OnException(ByVal source As String, ByVal message As String)
    Public MustOverride Sub OnDebug(ByVal source As String, ByVal message As String)
End Class
