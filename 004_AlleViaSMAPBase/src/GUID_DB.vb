''' <summary>
''' The kind of database that holds the GUIDs.
''' </summary>
Public Enum GUID_DB
    _NOTCONNECTED
    MYSQL
    ACCESS97
    MSSQL
    ORACLE8I
    UGS
End Enum
