''' <summary>
''' The state of a document, as the catalogue stores it.
''' </summary>
Public Enum STATUS
    none = 0
    UNKNOWN
    [NEW]
    OK
    VALID
    INVALID
    GOOD
    EXISTS
    MISSING
    NOT_FOUND
    NOT_IN_DB
    OPEN
    IN_WORK
    Done
    Released
    MODIFLED
    Updated
    OUTDATED
    OLD_VERSION
    ORPHAN
    [PROTECTED]
    External
    LOCAL
    FILE
    USER
    UTILIZED
    STANDARD
    STANDARD_NEWDOC
    STD_UNGENERATED
    STDUL_DELETE
    NSTD_FOLDER
    StreamCreated
    MissingSource
    SMAP_IDENTIFIED
    MULTI_INVALID
    REG_REFERENCE_DRAW
    OVERDRAFT_31K
    ERROR_MISSING_FILE
    STATUS_CONSTANT
    STATUS_ART
    STATUS_VISA
    STATUS_NONE_STATUS
End Enum

''' <summary>
''' The shown text of a status and back.
''' </summary>
Public Class StatusResolver
    Public Shared Function GetStatus(ByVal s As STATUS, Optional ByVal lang As AlleVia.Common.Language = Nothing) As String
        Return LocalLRS.GetStr("strStatus_" & s.ToString(), s.ToString(), lang)
    End Function

    ''' <summary>
    ''' The status whose text (in any language) or name is given; -1 when none fits.
    ''' </summary>
    Public Shared Function GetStatusID(ByVal text As String) As Integer
        For Each s As STATUS In [Enum].GetValues(GetType(STATUS))
            If String.Equals(text, s.ToString(), StringComparison.OrdinalIgnoreCase) Then Return s
            For l As Integer = LocalLRS.FirstLang To LocalLRS.LastLang
                If text = GetStatus(s, CType(l, AlleVia.Common.Language)) Then Return s
            Next
        Next
        Return -1
    End Function
End Class

''' <summary>
''' The state of a document against the standard parts it stems from.
''' </summary>
Public Enum ADVANCED_STATUS
    Other = 0
    InWork
    Completed
    Missing
    Obsolete
    NonUpdate
    ReadyForUpdate
    UpdatedToStd
End Enum
