''' <summary>
''' Kinds of CAD document; as an option they combine (CAD_DOC_ALL holds every kind).
''' </summary>
<Flags()>
Public Enum CAD_Doc_Type
    CAD_DOC_UNKNOWN = 0
    CAD_DOC_PART = 1
    CAD_DOC_SHEETMETAL = 2
    CAD_DOC_ASSY = 4
    CAD_DOC_DRAFT = 8
    CAD_DOC_WELDMENT = 16
    CAD_DOC_DOCUMENT = 32
    cSubMold = 64
    cSubCutter = 128
    Autocad = 256
    CAD_DOC_ALL = CAD_DOC_PART Or CAD_DOC_SHEETMETAL Or CAD_DOC_ASSY Or CAD_DOC_DRAFT Or CAD_DOC_WELDMENT Or CAD_DOC_DOCUMENT Or cSubMold Or cSubCutter Or Autocad
End Enum

''' <summary>
''' CADApp keeps the alert setting the CAD application has.
''' </summary>
Public Enum DisplayAlerts
    CADApp
    Enable
End Enum

Public Enum WinState
    restored
    MINIMIZED
End Enum

Public Enum PrintRange
    AllSheets
    CurrentSheet
    SelectedSheets
End Enum

Public Enum CheckSelectSetMode
    Captures
    LookUps
    Units
    CommonPath
    CHECKED_AND_SAVED
End Enum

Public Enum VersionSupport
    Supported
    NotSupported
    CADNotFound
End Enum

''' <summary>
''' The quantity a value is converted for; the connector maps each to its CAD's unit type.
''' </summary>
Public Enum ConversionUnits
    VOLUME = 0
    ANGLE = 1
    DENSITY = 2
    DISTANCE = 3
    MASS = 4
End Enum

Namespace Unicad
    ''' <summary>
    ''' Options for opening documents; each CAD uses those it knows.
    ''' </summary>
    <Flags()>
    Public Enum UNICAD_OPEN_DOCUMENT_PARAMS
        AS_READONLY = 1
        LIGHTWEIGHT = 2
        OPEN_TOP_LEVEL = 4
        EDRAWINGS_PRINT_ON_OPEN = 8
        EDRAWINGS_PAGE_SETUP = 16
        UDOP_OPEN_PART_IN_WINDOW = 32
        UDOP_OPEN_PART_IN_PART_DOCUMENT = 64
        UDOP_OPEN_PART_FILES_AS_READ_ONLY = 128
        UDOP_OPEN_SHHETMTL_FILES_AS_READ_ONLY = 256
        UDOP_OPEN_DRAFT_FILES_AS_READ_ONLY = 512
        UDOP_OPEN_ASSEMBLY_FILES_AS_READ_ONLY = 1024
        UDOP_OPEN_ASSEMBLY_PLACED_FILES_AS_READ_ONLY = 2048
        UDOP_AUTO_MANAGE_DOCUMENT_ATTRIBUTES = 4096
        UNICAD_OP_PARAM_RECOMPUTE = 8192
        UNICAD_OP_PARAM_RAPID_HIDDEN_LINE_RENDERING = 16384
        UNICAD_OP_PARAM_LASER_LINKS = 32768
        UNICAD_OP_PARAM_EXCL_SUBSTITUTE_COMPONENTS = 65536
        UNICAD_OP_PARAM_EXCL_LIGHTWEIGHT = 131072
        UNICAD_OP_PARAM_EXCL_AUTOMATIC_OPENING = 262144
    End Enum

    ''' <summary>
    ''' A placement's or replacement's error; the value indexes the Part Finder's replace messages,
    ''' 4 being the general replace error.
    ''' </summary>
    Public Enum UNICAD_ADD_DOCUMENT_ERRORS
        NONE
        REPLACE_FAILED = 4
    End Enum

    Public Enum AccessRight
        NONE
    End Enum
End Namespace
