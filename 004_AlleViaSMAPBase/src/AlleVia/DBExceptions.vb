' Exception types that report a failure on a resource given by URL, plus one that wraps a numeric
' CDO status code. The six URL exceptions derive from AlleVia.Common.MultiLangException and hand
' the base a message made of the URL in single quotes, a space and the detail text.
' WebUploadException and WebInvalidTCID also carry a public abort flag for the catching code to
' read. WebInvalidTCID takes only the detail and routes its Message through
' ManagedFileMan.FormatPlatform. CDOException derives directly from Exception, stores its code
' both as HResult and as the typed cdo field, and builds its Message from the enum name and hex
' value.
Imports AlleVia.SMAP.Base
Namespace Global.AlleVia
    Public Class WebCheckOutQueryException
        Inherits AlleVia.Common.MultiLangException

        Public Sub New(ByVal url As String, Optional ByVal det As String = "")
            ' With det left at its default the message ends in a trailing space, so url doc.par
            ' gives 'doc.par' followed by one space. A Nothing url or det concatenates as empty
            ' text, so a Nothing url yields two quotes and the space.
            MyBase.New("'" & url & "' " & det)
        End Sub

    End Class

    ''' <summary>
    ''' Same message layout as WebCheckOutQueryException. Only the type differs, so catch blocks
    ''' tell the operations apart by type.
    ''' </summary>
    Public Class WebCheckOutException
        Inherits AlleVia.Common.MultiLangException

        Public Sub New(ByVal url As String, Optional ByVal det As String = "")
            MyBase.New("'" & url & "' " & det)
        End Sub

    End Class

    Public Class WebCheckInException
        Inherits AlleVia.Common.MultiLangException

        Public Sub New(ByVal url As String, Optional ByVal det As String = "")
            MyBase.New("'" & url & "' " & det)
        End Sub

    End Class

    Public Class WebMoveException
        Inherits AlleVia.Common.MultiLangException

        Public Sub New(ByVal url As String, Optional ByVal det As String = "")
            MyBase.New("'" & url & "' " & det)
        End Sub

    End Class

    Public Class WebDownloadException
        Inherits AlleVia.Common.MultiLangException

        Public Sub New(ByVal url As String, Optional ByVal det As String = "")
            MyBase.New("'" & url & "' " & det)
        End Sub

    End Class

    Public Class WebUploadException
        Inherits AlleVia.Common.MultiLangException


        ''' <summary>
        ''' Set only through the constructor's optional abort argument, which defaults to False. The
        ''' class never reads it, so its meaning lies with the code that catches the exception.
        ''' </summary>
        Public abort As Boolean
        Public Sub New(ByVal url As String, Optional ByVal det As String = "", Optional ByVal abort As Boolean = False)
            MyBase.New("'" & url & "' " & det)

            ' Me. is required because the parameter named abort hides the field; a bare abort =
            ' abort would assign the parameter to itself.
            Me.abort = abort

        End Sub

    End Class

    Public Class WebInvalidTCID
        Inherits AlleVia.Common.MultiLangException

        Public abort As Boolean
        ''' <summary>
        ''' Unlike the URL exceptions, det becomes the whole base message with no quoting, and abort
        ''' has no default, so every caller must choose it.
        ''' </summary>
        Public Sub New(ByVal det As String, ByVal abort As Boolean)
            MyBase.New(det)
            Me.abort = abort
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                ' The base text goes through ManagedFileMan.FormatPlatform on every read of
                ' Message, so the formatting happens when the message is read, not when the
                ' exception is built.
                Return ManagedFileMan.FormatPlatform(MyBase.Message)
            End Get
        End Property
    End Class

    Public Class CDOException
        Inherits Exception
        Public cdo As CDO_ERROR
        Public Sub New(ByVal hres As CDO_ERROR)
            ' The base gets no message text, because Message is overridden below and computed from
            ' the code.
            MyBase.New()
            ' Setting the inherited HResult lets code that only sees Exception read the numeric
            ' status, while cdo keeps the enum for the name lookup in Message.
            HResult = hres
            cdo = hres
        End Sub

        Public Overrides ReadOnly Property Message() As String
            Get
                ' For example, New CDOException(CDO_ERROR.E_NOT_FOUND) reads cdo: E_NOT_FOUND
                ' [0x8004010F]. A value that is not an enum member prints its decimal number in
                ' place of the name, before the hex part.
                Return "cdo: " & cdo.ToString & " [0x" & Hex(cdo) & "]"
            End Get
        End Property

        ''' <summary>
        ''' Several names share one value, such as E_FAIL and E_CALL_FAILED, or E_INVALID_BOOKMARK
        ''' and E_PKM_ATTRIBUTE_INVALID_VALUE_DELETION. Enum.ToString does not define which name it
        ''' returns for such a value, so Message may show either one; compare codes by value, not by
        ''' printed name.
        ''' </summary>
        Public Enum CDO_ERROR As Integer
            S_OK = &H0
            S_FALSE = &H1
            ''' <summary>
            ''' A hex literal with the top bit set, such as &amp;H8000FFFF, is a negative Integer in
            ''' VB, so most of these codes compare as negative numbers, while codes such as
            ''' W_NO_SERVICE (&amp;H40203) are positive.
            ''' </summary>
            E_UNEXPECTED = &H8000FFFF
            E_NOTIMPL = &H80004001
            E_OUTOFMEMORY = &H8007000E
            E_INVALIDARG = &H80070057
            E_NOINTERFACE = &H80004002
            E_POINTER = &H80004003

            E_HANDLE = &H80070006
            E_ABORT = &H80004004
            E_FAIL = &H80004005
            E_ACCESSDENIED = &H80070005
            E_CALL_FAILED = &H80004005
            E_NOT_ENOUGH_MEMORY = &H8007000E
            E_INVALID_PARAMETER = &H80070057
            E_INTERFACE_NOT_SUPPORTED = &H80004002
            E_NO_ACCESS = &H80070005

            E_NO_SUPPORT = &H80040102
            E_BAD_CHARWIDTH = &H80040103
            E_STRING_TOO_LONG = &H80040105
            E_UNKNOWN_FLAGS = &H80040106
            E_INVALID_ENTRYID = &H80040107
            E_INVALID_OBJECT = &H80040108
            E_OBJECT_CHANGED = &H80040109
            E_OBJECT_DELETED = &H8004010A
            E_BUSY = &H8004010B
            E_NOT_ENOUGH_DISK = &H8004010D
            E_NOT_ENOUGH_RESOURCES = &H8004010E
            E_NOT_FOUND = &H8004010F
            E_VERSION = &H80040110
            E_LOGON_FAILED = &H80040111
            E_SESSION_LIMIT = &H80040112
            E_USER_CANCEL = &H80040113
            E_UNABLE_TO_ABORT = &H80040114
            E_NETWORK_ERROR = &H80040115
            E_DISK_ERROR = &H80040116
            E_TOO_COMPLEX = &H80040117
            E_BAD_COLUMN = &H80040118
            E_EXTENDED_ERROR = &H80040119
            E_COMPUTED = &H8004011A
            E_CORRUPT_DATA = &H8004011B
            E_UNCONFIGURED = &H8004011C
            E_FAILONEPROVIDER = &H8004011D
            E_UNKNOWN_CPID = &H8004011E
            E_UNKNOWN_LCID = &H8004011F

            E_PASSWORD_CHANGE_REQUIRED = &H80040120
            E_PASSWORD_EXPIRED = &H80040121
            E_INVALID_WORKSTATION_ACCOUNT = &H80040122
            E_INVALID_ACCESS_TIME = &H80040123
            E_ACCOUNT_DISABLED = &H80040124
            E_END_OF_SESSION = &H80040200
            E_UNKNOWN_ENTRYID = &H80040201
            E_MISSING_REQUIRED_COLUMN = &H80040202
            W_NO_SERVICE = &H40203

            E_BAD_VALUE = &H80040301
            E_INVALID_TYPE = &H80040302
            E_TYPE_NO_SUPPORT = &H80040303
            E_UNEXPECTED_TYPE = &H80040304
            E_TOO_BIG = &H80040305
            E_DECLINE_COPY = &H80040306
            E_UNEXPECTED_ID = &H80040307
            W_ERRORS_RETURNED = &H40380

            E_UNABLE_TO_COMPLETE = &H80040400
            E_TIMEOUT = &H80040401
            E_TABLE_EMPTY = &H80040402
            E_TABLE_TOO_BIG = &H80040403

            E_INVALID_BOOKMARK = &H80040405
            W_POSITION_CHANGED = &H40481
            W_APPROX_COUNT = &H40482

            E_WAIT = &H80040500
            E_CANCEL = &H80040501
            E_NOT_ME = &H80040502

            W_CANCEL_MESSAGE = &H40580

            E_CORRUPT_STORE = &H80040600
            E_NOT_IN_QUEUE = &H80040601
            E_NO_SUPPRESS = &H80040602
            E_COLLISION = &H80040604
            E_NOT_INITIALIZED = &H80040605
            E_NON_STANDARD = &H80040606
            E_NO_RECIPIENTS = &H80040607
            E_SUBMITTED = &H80040608
            E_HAS_FOLDERS = &H80040609
            E_HAS_MESSAGES = &H8004060A
            E_FOLDER_CYCLE = &H8004060B

            W_PARTIAL_COMPLETION = &H40680

            E_AMBIGUOUS_RECIP = &H80040700

            E_PKM_ATTRIBUTE_INVALID_VALUE_ADDITION = &H80040404
            E_PKM_ATTRIBUTE_INVALID_VALUE_DELETION = &H80040405
            E_PKM_BIZPROP_NOT_FOUND = &H80040408
            E_PKM_CONTENTCLASS_INVALID_ATTRIBUTE_ADDITION = &H80040402
            E_PKM_CONTENTCLASS_INVALID_ATTRIBUTE_DELETION = &H80040403
            E_PKM_CONTENTCLASS_INVALID_INHERITED_ATTRIBUTE_REMOVAL = &H80040401
            E_PKM_DUPLICATE_BIZPROPURL_FOUND = &H80040407
            E_PKM_IMPORT_FILE_NOT_FOUND = &H8004040C
            E_PKM_INVALID_ATTRIBUTE_DELETION = &H8004040E
            E_PKM_INVALID_CONTENTCLASS = &H80040409
            E_PKM_INVALID_SHADOW_WORKSPACE_URL = &HC004040F
            E_PKM_MOVE_TO_FULL_URL_NOT_ALLOWED = &H8004040D
            E_PKM_MULTIPLE_ROOT_CONTENT_CLASSES = &H8004040B
            E_PKM_NO_PARENT = &H80040406
            E_PKM_NO_ROOT_CONTENT_CLASS = &H8004040A

            E_PKM_DBSTATUS_E_BADACCESSOR = &H404E1
            E_PKM_DBSTATUS_E_BADSTATUS = &H800404EC
            E_PKM_DBSTATUS_E_CANNOTCOMPLETE = &H800404F4
            E_PKM_DBSTATUS_E_CANTCONVERTVALUE = &H800404E2
            E_PKM_DBSTATUS_E_CANTCREATE = &H800404E7
            E_PKM_DBSTATUS_E_DATAOVERFLOW = &H800404E6
            E_PKM_DBSTATUS_E_DOESNOTEXIST = &H800404F0
            E_PKM_DBSTATUS_E_INTEGRITYVIOLATION = &H800404EA
            E_PKM_DBSTATUS_E_INVALIDURL = &H800404F1
            E_PKM_DBSTATUS_E_OUTOFSPACE = &H800404F6
            E_PKM_DBSTATUS_E_PERMISSIONDENIED = &H800404E9
            E_PKM_DBSTATUS_E_READONLY = &H800404F8
            E_PKM_DBSTATUS_E_RESOURCEEXISTS = &H800404F3
            E_PKM_DBSTATUS_E_RESOURCELOCKED = &H800404F2
            E_PKM_DBSTATUS_E_RESOURCEOUTOFSCOPE = &H800404F9
            E_PKM_DBSTATUS_E_SCHEMAVIOLATION = &H800404EB
            E_PKM_DBSTATUS_E_SIGNMISMATCH = &H800404E5
            E_PKM_DBSTATUS_E_UNAVAILABLE = &H800404E8
            E_PKM_DBSTATUS_E_VOLUMENOTFOUND = &H800404F5
            E_PKM_DBSTATUS_S_ALREADYEXISTS = &H404FA
            E_PKM_DBSTATUS_S_CANNOTDELETESOURCE = &H404F7
            E_PKM_MDSTATUS_S_CELLEMPTY = &H800404EE
            E_PKM_DBSTATUS_S_DEFAULT = &H404ED
            E_PKM_DBSTATUS_S_IGNORE = &H404EF
            E_PKM_DBSTATUS_S_ISNULL = &H404E3
            E_PKM_DBSTATUS_S_TRUNCATED = &H404E4
        End Enum
    End Class

End Namespace
