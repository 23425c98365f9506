''' <summary>
''' Check takes a LogMan and returns a Boolean outcome.
''' </summary>
Public Interface I_Check
    Function Check(ByVal lm As LogMan) As Boolean
End Interface
