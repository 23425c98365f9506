''' <summary>
''' Message levels numbered implicitly, Normal 0 through Deadly 3.
''' </summary>
Public Enum MessageType
    Normal
    Warning
    Critical
    Deadly
End Enum
