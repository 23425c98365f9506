' Database server kinds. EMPTY is -1, and 0 matches no member.
Namespace DB.Executive
    Public Enum DBType As Integer
        EMPTY = -1
        MySQL = 1
        ACCESS = 2
        MSSQL = 3
        Oracle = 4
    End Enum
End Namespace
