''' <summary>
''' Storage kinds with fixed values 0 and 2; 1 matches no member.
''' </summary>
Public Enum FILE_SYSTEM As Integer
    LOCAL = 0
    MANAGED = 2
End Enum
