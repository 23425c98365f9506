Namespace Unicad
    ''' <summary>
    ''' Kinds of CAD object the slave reports: documents by file type, and objects inside them.
    ''' </summary>
    Public Enum UNICAD_OBJECT_TYPE
        uNOTVALID = 0
        uPART
        UOT_ASSEMBLY
        uDRAFT
        uPART_SHEETMETAL
        uPART_WELDMENT
        uASSEMBLY_WELDMENT
        OCCURRENCE
        MODEL
        FEATURE
        UCOT_CS
    End Enum

    Public Enum UNICAD_FEATURE_TYPE
        NONE
    End Enum

    ''' <summary>
    ''' A part occurrence or an assembly (subassembly) occurrence.
    ''' </summary>
    Public Enum UNICAD_CAD_OCC_TYPE
        uc_OCC_none = 0
        UNICAD_OC_PART
        UNICAD_OC_ASSEMBLY
    End Enum

    ''' <summary>
    ''' The CAD environment (editing mode) that is active.
    ''' </summary>
    Public Enum UNICAD_ENVIRONMENTS
        UNICAD_ENVIRONMENT_nothings = 0
        ucUnknown
        ucPart
        ucProfile
        ucLayoutInPart
        ucAssembly
        ucDetail
        ucSheetMetal
        ucWeldment
        ucTubing
        ucExplode
        ucStudio
        ucMotion
        ucFrameGenerator
    End Enum

    ''' <summary>
    ''' Value type of a dynamic attribute (an attribute kept in a named attribute set).
    ''' </summary>
    Public Enum UNICAD_ATTRIBUTE_TYPE
        uadUndefined = 0
        STRING_TYPE
        uadInteger
        uadReal
        uadDate
    End Enum

    ''' <summary>
    ''' Document properties that are neither file nor CAD ids: the slave maps each to its own place.
    ''' </summary>
    Public Enum UNICAD_SPECIAL_PROPS
        UNICAD_SPECIAL_PROPS_STATUS = 1
        UNICAD_SPECIAL_PROPS_HARDWARE
        UNICAD_FORMAT
        siCabinetColor
        siCustomerPartNumber
        siPartApprovalDate
        siSpecialPartInstructions
    End Enum

    ''' <summary>
    ''' A colour given to the CAD as its integer value.
    ''' </summary>
    Public Enum UNICAD_COLORS
        NONE
    End Enum

    ' Events of the slave (ICAD): documents come as the CAD's own document objects.
    Public Delegate Sub SelectSetChangedEventHandler()
    Public Delegate Sub AfterActiveDocumentChangeEventHandler(ByVal Document As Object)
    Public Delegate Sub AfterDocumentSaveEventHandler(ByVal Document As Object)
    Public Delegate Sub AfterDocumentOpenEventHandler(ByVal sFullFileName As String)
    Public Delegate Sub AfterCommandRunEventHandler(ByVal CommandID As Integer)
    Public Delegate Sub AfterEnvironmentActivateEventHandler(ByVal Environment As UNICAD_ENVIRONMENTS)
    Public Delegate Sub AfterNewDocumentOpenEventHandler(ByVal Document As Object)
    Public Delegate Sub BeforeDocumentCloseEventHandler(ByVal Document As Object)
    Public Delegate Sub BeforeDocumentSaveEventHandler(ByVal Document As Object)
    Public Delegate Sub BeforeCommandRunEventHandler(ByVal CommandID As Integer)
    Public Delegate Sub BeforeApplicationQuitEventHandler()
    Public Delegate Sub BeforeEnvironmentDeactivateEventHandler(ByVal Environment As UNICAD_ENVIRONMENTS)
    Public Delegate Sub NoCADApplicationEventHandler()
    Public Delegate Sub OnPlacePartUIEventHandler(ByRef Filename As String, ByRef AppendToTitle As String)
    Public Delegate Sub OnFileOpenUIEventHandler(ByRef Filename As String, ByRef AppendToTitle As String)
    Public Delegate Sub BeforeDeleteEventHandler(ByVal Document As Object, ByVal sObjName As String, ByVal ObjType As UNICAD_OBJECT_TYPE)
End Namespace
