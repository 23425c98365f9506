' Result codes numbered 0 to 4, then UnsupportedServer fixed at 15.
Namespace DB.Executive
    Public Enum Defaultdbcreatorerr
        noerror
        cannotconnect
        cannotcreatesmapdb
        cannotadduserrenvolia
        cannotgetlist
        UnsupportedServer = 15
    End Enum
End Namespace
