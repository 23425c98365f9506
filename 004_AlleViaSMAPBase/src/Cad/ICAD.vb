Namespace Unicad
    ''' <summary>
    ''' The CAD-specific slave that PDMCad.CADMaster and its document wrappers drive. Documents,
    ''' occurrences and other objects pass through it as the CAD's own objects.
    ''' </summary>
    Public Interface ICAD
        Inherits IDisposable

        ''' <summary>
        ''' Every event here uses a delegate from UnicadTypes. SelectSetChanged has no arguments, so
        ''' a handler that needs the new selection must read it back through members such as
        ''' SelectSetCount and SelectSetGetItem.
        ''' </summary>
        Event SelectSetChanged As SelectSetChangedEventHandler
        Event AfterActiveDocumentChange As AfterActiveDocumentChangeEventHandler
        Event AfterDocumentSave As AfterDocumentSaveEventHandler
        Event AfterCommandRun As AfterCommandRunEventHandler
        ''' <summary>
        ''' AfterEnvironmentActivate and BeforeEnvironmentDeactivate both pass a UNICAD_ENVIRONMENTS
        ''' value. That value is 0 (UNICAD_ENVIRONMENT_nothings) when no environment applies, and
        ''' ucUnknown otherwise marks one the enum does not name.
        ''' </summary>
        Event AfterEnvironmentActivate As AfterEnvironmentActivateEventHandler
        Event AfterNewDocumentOpen As AfterNewDocumentOpenEventHandler
        Event BeforeDocumentClose As BeforeDocumentCloseEventHandler
        Event BeforeDocumentSave As BeforeDocumentSaveEventHandler
        Event BeforeCommandRun As BeforeCommandRunEventHandler
        Event BeforeApplicationQuit As BeforeApplicationQuitEventHandler
        Event BeforeEnvironmentDeactivate As BeforeEnvironmentDeactivateEventHandler
        ''' <summary>
        ''' NoCADApplication has no arguments, so a listener learns only that the event fired. Any
        ''' detail has to come from the caller of ConnectToCADApplication or CreateCADApplication.
        ''' </summary>
        Event NoCADApplication As NoCADApplicationEventHandler
        ''' <summary>
        ''' BeforeDelete passes the document, the object's name and its UNICAD_OBJECT_TYPE. A
        ''' listener can therefore tell an OCCURRENCE from a FEATURE or a UCOT_CS coordinate system
        ''' before acting.
        ''' </summary>
        Event BeforeDelete As BeforeDeleteEventHandler

        Function ASM_ActivateOccurrence(ByVal oOcc As Object, ByVal Value As Boolean) As Boolean
        ''' <summary>
        ''' ErrCode is ByRef, so the result comes back twice: the Object return, and the
        ''' UNICAD_ADD_DOCUMENT_ERRORS value left in ErrCode. That value is NONE or REPLACE_FAILED
        ''' (4). oDocOrOcc takes either a document or an occurrence.
        ''' </summary>
        Function ASM_AddOccurrence(ByVal oDocOrOcc As Object, ByVal sOccFile As String, ByVal PreferOpenedDocForPlac As Boolean, ByRef ErrCode As UNICAD_ADD_DOCUMENT_ERRORS) As Object
        Function ASM_AddOccurrenceByGUI(ByVal oDoc As Object, ByVal sOccFile As String, ByVal PreferOpenedDocForPlace As Boolean, ByRef ErrCode As UNICAD_ADD_DOCUMENT_ERRORS) As Object
        ''' <summary>
        ''' X, Y, Z and RX, RY, RZ come in the same order as in CreateGeomCS and
        ''' SetGeomCSCoordinates. Errors come back through ByRef ErrCode, as in ASM_AddOccurrence.
        ''' </summary>
        Function ASM_AddOccurrenceToPosition(ByVal oDocOrOcc As Object, ByVal sOccFile As String, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal RX As Double, ByVal RY As Double, ByVal RZ As Double, ByVal PreferOpenedDocForPlace As Boolean, ByRef ErrCode As UNICAD_ADD_DOCUMENT_ERRORS) As Object
        Function ASM_CheckRelations(ByVal oDoc As Object) As Boolean
        Function ASM_ContainsAssembly(ByVal oDoc As Object) As Boolean
        Function ASM_ContainsPart(ByVal oDoc As Object) As Boolean
        Function ASM_DeleteAllRelations(ByVal oOcc As Object, ByVal bLetGroundAlive As Boolean) As Boolean
        Function ASM_DeleteGroundRelation(ByVal oOcc As Object) As Boolean
        ''' <summary>
        ''' Unlike the other occurrence members, oOcc is passed ByRef here, so an implementation can
        ''' change the caller's own variable, not only the object it refers to.
        ''' </summary>
        Function ASM_DeleteOccurrence(ByRef oOcc As Object) As Boolean
        Function ASM_DeleteRelation(ByVal oOcc As Object, ByVal Index As Integer) As Boolean
        ''' <summary>
        ''' This member and the face-style, material and select-set members address an occurrence by
        ''' a List(Of Object) path rather than by a single object. A caller must build that list,
        ''' not pass one occurrence.
        ''' </summary>
        Function ASM_FitOccurrence(ByVal cObjectPath As List(Of Object)) As Boolean
        Function ASM_GetAllOccurrences(ByVal oDocOrOcc As Object) As Object()
        Function ASM_GetDocumentOccurrencesCount(ByVal oDoc As Object) As Integer
        Function ASM_GetDocumentStringPath(ByVal oStartDoc As Object) As List(Of String)
        Function ASM_GetOccurrenceByIndex(ByVal oInDoc As Object, ByVal index As Integer) As Object
        Function ASM_GetOccurrenceByName(ByVal oInDoc As Object, ByVal sOccName As String) As Object
        Sub ASM_GetOccurrenceByTube(ByVal oTube As Object, ByRef OutDoc As Object, ByRef OutOcc As Object)
        Function ASM_GetOccurrenceDesign(ByVal oOccObj As Object) As Boolean
        Function ASM_GetOccurrenceDocument(ByVal oOcc As Object) As Object
        ''' <summary>
        ''' The two ASM_GetOccurrenceFaceStyle overloads differ only after the path. The Sub fills a
        ''' face name and index; the Function fills R, G, B and Transparency and returns Boolean.
        ''' The setters at 250 and 251 mirror this split.
        ''' </summary>
        Sub ASM_GetOccurrenceFaceStyle(ByVal cCOMOccPath As List(Of Object), ByRef sFaceName As String, ByRef FaceIndex As Integer)
        Function ASM_GetOccurrenceFaceStyle(ByVal cObjectPath As List(Of Object), ByRef R As Double, ByRef G As Double, ByRef B As Double, ByRef Transparency As Double) As Boolean
        Function ASM_GetOccurrenceIndex(ByVal oDoc As Object, ByVal oOcc As Object) As Integer
        Function ASM_GetOccurrenceLocatable(ByVal oOcc As Object) As Boolean
        Function ASM_GetOccurrenceName(ByVal oOcc As Object) As String
        Function ASM_GetOccurrenceReferenceKey(ByVal oOcc As Object) As String
        Function ASM_GetOccurrenceTubeObject(ByVal oOcc As Object) As Object
        Function ASM_GetOccurrenceType(ByVal oOcc As Object) As UNICAD_CAD_OCC_TYPE
        Function ASM_GetOccurrenceVisibility(ByVal oOcc As Object) As Boolean
        Function ASM_GetRelationSupressStatus(ByVal oOccObj As Object, ByVal Index As Integer) As Boolean
        Function ASM_GroundOccurrence(ByVal oOcc As Object, Optional ByVal bDeleteOthers As Boolean = True) As Boolean
        Function ASM_IsOccurrenceGrounded(ByVal oOcc As Object) As Boolean
        Function ASM_Relations3DCount(ByVal oDoc As Object) As Integer
        Function ASM_RenameOccurrence(ByVal oOccObj As Object, ByVal sNewNameWithoutSuffix As String) As String
        ''' <summary>
        ''' Here err is an optional ByVal input that defaults to NONE, so nothing is written back
        ''' through it. The replace result can be read only from the returned Object.
        ''' </summary>
        Function ASM_ReplaceOccurrence(ByVal oOcc As Object, ByVal sNewFile As String, ByVal bReplaceAll As Boolean, Optional ByVal PreferOpenedDocForPlace As Boolean = False, Optional ByVal err As UNICAD_ADD_DOCUMENT_ERRORS = UNICAD_ADD_DOCUMENT_ERRORS.NONE) As Object
        ''' <summary>
        ''' The three select-set adders take a Collection of object paths, one List(Of Object) path,
        ''' or a Collection of top-level occurrences. In each, bReplace defaults to False.
        ''' </summary>
        Function ASM_SelectSetAddOccObjectPathCollection(ByVal oDoc As Object, ByVal cOccObjPaths As Collection, Optional ByVal bReplace As Boolean = False) As Boolean
        Function ASM_SelectSetAddOccurrence(ByVal cObjectPath As List(Of Object), Optional ByVal bReplace As Boolean = False) As Boolean
        Function ASM_SelectSetAddTopOccCollection(ByVal oTopDoc As Object, ByVal cOcc As Collection, Optional ByVal bReplace As Boolean = False) As Boolean
        Sub ASM_SelectSetRemoveOccurrence(ByVal cObjectPath As List(Of Object))
        Function ASM_SetOccurrenceDesign(ByVal oOccObj As Object, ByVal bUseSimplify As Boolean) As Boolean
        Function ASM_SetOccurrenceFaceStyle(ByVal cCOMOccPath As List(Of Object), ByVal sFaceName As String, ByVal FaceIndex As Integer) As Boolean
        Function ASM_SetOccurrenceFaceStyle(ByVal cObjectPath As List(Of Object), ByVal R As Double, ByVal G As Double, ByVal B As Double, ByVal Transparency As Double, ByVal bAlsoForModelDoc As Boolean) As Boolean
        Sub ASM_SetOccurrenceLocatable(ByVal oOcc As Object, ByVal bLocatable As Boolean)
        Function ASM_SetOccurrenceMaterial(ByVal cCOMOccPath As List(Of Object), ByVal sMaterialLibrary As String, ByVal sMaterial As String, ByVal bUpdatePhProps As Boolean) As Boolean
        Sub ASM_SetOccurrenceVisibility(ByVal oOcc As Object, ByVal bValue As Boolean)
        Sub ASM_SetRefrencePlanesVisibility(ByVal oDoc As Object, ByVal bRefPlanesVisible As Boolean)
        Sub ASM_SetRelationSupressStatus(ByVal oOccObj As Object, ByVal Index As Integer, ByVal Value As Boolean)
        Function ASM_TransferOccurrence(ByVal oDoc As Object, ByRef oCOMOccObject As Object, Optional ByVal oSubAsm As Object = Nothing) As Boolean
        ''' <summary>
        ''' UpdateOneDocOnly defaults to True, so a plain ASM_UpdateAll(doc) call uses the
        ''' one-document form.
        ''' </summary>
        Function ASM_UpdateAll(ByVal oDoc As Object, Optional ByVal UpdateOneDocOnly As Boolean = True) As Boolean
        Sub ASM_UpdateAllRelationshipsCommand()
        Sub ASM_UpdatePathfinder(ByVal oDoc As Object)
        ''' <summary>
        ''' The window-state members use different types. ActDocWindowState is Integer, while
        ''' CADAppWindowState, GetDocumentWindowState and SetDocumentWindowState use Short, so
        ''' values moved between them need a conversion.
        ''' </summary>
        Property ActDocWindowState As Integer
        ReadOnly Property ActiveDocument As Object
        ReadOnly Property CADActiveEnvironment As UNICAD_ENVIRONMENTS
        Sub CADAppActivate()
        ReadOnly Property CADAppActiveViewScale As Double
        ReadOnly Property CADAppCOMObject As Object
        Property CADAppDelayCompute As Boolean
        Property CADAppDisplayAlerts As Boolean
        ReadOnly Property CADAppHWnd As Integer
        Function CADAppInstallPath() As String
        Property CADAppInteractive As Boolean
        Property CADAppScreenUpdating As Boolean
        ''' <summary>
        ''' Both timeouts are Integer values and are set together in one call.
        ''' </summary>
        Sub CADAppSetTimeouts(ByVal OLEServerBusyTimeout As Integer, ByVal OLERequestPendingTimeout As Integer)
        Property CADAppStatusBarActive As Integer
        Property CADAppStatusBarDelayUpdate As Boolean
        ReadOnly Property CADAppStatusBarHeight As Integer
        Property CADAppStatusBarPartCount As Integer
        Property CADAppStatusBarPartWidth As Integer
        Property CADAppStatusBarText As String
        Property CADAppStatusBarVisible As Boolean
        ''' <summary>
        ''' The version comes back as an Integer array, not a single number, so callers compare it
        ''' element by element.
        ''' </summary>
        ReadOnly Property CADAppVersion As Integer()
        Property CADAppVisible As Boolean
        Property CADAppWindowHeight As Integer
        Property CADAppWindowState As Short
        Property CADAppWindowWidth As Integer
        ReadOnly Property CADAssemblyFileExtension As String
        ReadOnly Property CADPartFileExtension As String
        ReadOnly Property CADSheetMetalFileExtension As String
        ''' <summary>
        ''' The CAD object is mapped to UNICAD_OBJECT_TYPE, where uNOTVALID (0) is the value for an
        ''' object the enum does not cover.
        ''' </summary>
        Function CADToUnicadObjectTypeConvertor(ByVal oObject As Object) As UNICAD_OBJECT_TYPE
        ReadOnly Property CSPainterFileName As String
        ReadOnly Property CSPainterInstallName As String
        Sub CleanUpTeamCenterProperties(ByVal sFile As String)
        ''' <summary>
        ''' The defaults differ between these close members. CloseCADApplication defaults
        ''' bDisplayWarnings to False, while CloseTopLevelDocument defaults bWarnings to True and
        ''' bSaveChanges to False.
        ''' </summary>
        Sub CloseCADApplication(Optional ByVal bDisplayWarnings As Boolean = False)
        ''' <summary>
        ''' OpenDynamicAttributes (354) takes the same document. Here bWriteChanges chooses whether
        ''' the attribute changes made since then are kept, and the Boolean reports the outcome.
        ''' </summary>
        Function CloseDynamicAttributes(ByVal oDoc As Object, ByVal bWriteChanges As Boolean) As Boolean
        Sub CloseTopLevelDocument(ByVal oDoc As Object, Optional ByVal bWarnings As Boolean = True, Optional ByVal bSaveChanges As Boolean = False)
        Function ConnectToCADApplication(Optional ByVal ErrEvent As Boolean = True) As Boolean
        ''' <summary>
        ''' The inputs match CADVariable.UnitClass and Value, and the ByRef outputs match
        ''' ActualDisplayValue and ActualDisplayUnit. The Boolean tells whether OutVal and sOutUnit
        ''' were filled.
        ''' </summary>
        Function ConvertVariableValueToUserValue(ByVal UnitClass As Integer, ByVal Value As Double, ByRef OutVal As Double, ByRef sOutUnit As String) As Boolean
        Function CopyFile(ByVal SourceFullFileName As String, ByVal DestinationFullFileName As String, ByVal copyAllLinks As Boolean, Optional ByVal overwriteOlderFiles As Boolean = False) As String
        Function CreateCADApplication(Optional ByVal runAsProcess As Boolean = False) As Boolean
        ''' <summary>
        ''' CreateGeomCS returns an Integer. The other GeomCS members address a coordinate system by
        ''' Index, or by name and Index, and GetGeomCSIndexByName turns a name into that Index.
        ''' </summary>
        Function CreateGeomCS(ByVal oDoc As Object, ByVal sName As String, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal RX As Double, ByVal RY As Double, ByVal RZ As Double) As Integer
        Function CreateNewTopLevelDocument(ByVal DocType As UNICAD_OBJECT_TYPE, Optional ByVal sTemplate As String = "") As Object
        ''' <summary>
        ''' Several members come in String/Object overload pairs, with a file name or a document or
        ''' occurrence as the first argument. VB binds by the static type, so a file name held in an
        ''' Object variable reaches the document overload, not the file one.
        ''' </summary>
        Sub DelCustomProperty(ByVal sFileName As String, ByVal PropertyName As String)
        Sub DelCustomProperty(ByVal oDocOrOcc As Object, ByVal PropertyName As String)
        Sub DeleteDocumentUndo(ByVal oDoc As Object)
        Sub DeleteDynamicAttribute(ByVal oDoc As Object, ByVal sAttributeSet As String, Optional ByVal sAttribute As String = "")
        Function DeleteGeomCS(ByVal oDoc As Object, ByVal sName As String, ByVal Index As Integer) As Boolean
        Sub DeleteObject(ByVal oObject As Object)
        Sub FitActiveDocumentWindow()
        ''' <summary>
        ''' Each CADProperty carries PropClass as a CAD_PropClass value (300, 350 or 400) and
        ''' EnumNumber within that class. A combined GetAllProperties list can therefore be split by
        ''' class without a second call.
        ''' </summary>
        Function GetAllCustomProperties(ByVal sFileName As String) As List(Of CADProperty)
        Function GetAllCustomProperties(ByVal oDocOrOcc As Object) As List(Of CADProperty)
        ''' <summary>
        ''' Each key of the SortedDictionary maps to a List(Of String). This matches the library and
        ''' material pair that ASM_SetOccurrenceMaterial takes.
        ''' </summary>
        Function GetAllMaterials() As SortedDictionary(Of String, List(Of String))
        Function GetAllProperties(ByVal sFileName As String) As List(Of CADProperty)
        Function GetAllProperties(ByVal oDocOrOcc As Object) As List(Of CADProperty)
        Function GetAllStandardProperties(ByVal sFileName As String) As List(Of CADProperty)
        Function GetAllStandardProperties(ByVal oDocOrOcc As Object) As List(Of CADProperty)
        Function GetCadIDMaximum() As Integer
        ''' <summary>
        ''' Every camera value is ByRef here: eye, target, up vector, perspective flag and scale.
        ''' SetCamera takes the same eleven values in the same order, so a view read here can be
        ''' passed straight back to restore it.
        ''' </summary>
        Function GetCamera(ByRef xE As Double, ByRef yE As Double, ByRef zE As Double, ByRef xT As Double, ByRef yT As Double, ByRef zT As Double, ByRef UpX As Double, ByRef UpY As Double, ByRef UpZ As Double, ByRef bPerspective As Boolean, ByRef Scale As Double) As Boolean
        Function GetCoordinateSystemCOMObject(ByVal oDoc As Object, ByVal Index As Integer) As Object
        Function GetDocumentCOMObjectByFullName(ByVal sDocFullName As String) As Object
        Function GetDocumentCOMObjectByName(ByVal sName As String) As Object
        Function GetDocumentDirtyState(ByVal oDoc As Object) As Boolean
        Function GetDocumentFaceStyleNames(ByVal oDoc As Object) As ArrayList
        Function GetDocumentFullName(ByVal oDoc As Object) As String
        Function GetDocumentName(ByVal oDoc As Object) As String
        ''' <summary>
        ''' DocumentStatus has five states: NOT_EXIST, plus open or closed crossed with read-only or
        ''' read-write.
        ''' </summary>
        Function GetDocumentRWStatus(ByVal sFile As String) As DocumentStatus
        Function GetDocumentType(ByVal oDoc As Object) As UNICAD_OBJECT_TYPE
        Function GetDocumentType(ByVal sDocFullName As String) As UNICAD_OBJECT_TYPE
        Function GetDocumentWindowPosition(ByVal oDoc As Object) As Point
        Function GetDocumentWindowSize(ByVal oDoc As Object) As Size
        Function GetDocumentWindowState(ByVal oDoc As Object) As Short
        ''' <summary>
        ''' ValueType and Value are filled ByRef, and the Boolean tells whether the attribute was
        ''' found. The CADDynamicAttributes result of GetDynamicAttributes is keyed by Name through
        ''' Dictionary.Add, so two attributes with one name raise ArgumentException.
        ''' </summary>
        Function GetDynamicAttribute(ByVal oDoc As Object, ByVal sAttributeSet As String, ByVal sAttribute As String, ByRef ValueType As UNICAD_ATTRIBUTE_TYPE, ByRef Value As Object) As Boolean
        Function GetDynamicAttributes(ByVal oDoc As Object, ByVal sAttributeSet As String) As CADDynamicAttributes
        Function GetDynamicAttributesCount(ByVal oDoc As Object, ByVal sAttributeSet As String) As Integer
        ''' <summary>
        ''' sPattern defaults to "*".
        ''' </summary>
        Function GetDynamicAttributesNames(ByVal oDoc As Object, Optional ByVal sPattern As String = "*") As List(Of String)
        Function GetGeomCSCount(ByVal oDoc As Object) As Integer
        Function GetGeomCSIndexByName(ByVal oDoc As Object, ByVal sName As String) As Integer
        Function GetGeomCSName(ByVal oCSObject As Object) As String
        Function GetGeomCSNameByIndex(ByVal oDoc As Object, ByVal Index As Integer) As String
        Function GetGeomCSVisibility(ByVal oParentDoc As Object, ByVal Index As Integer) As Boolean
        ''' <summary>
        ''' One UNICAD_OPEN_DOCUMENT_PARAMS flag is read here and written by SetOpenDocumentParams
        ''' as a Boolean. The enum is Flags, but these members each take a single Param.
        ''' </summary>
        Function GetOpenDocumentParams(ByVal Param As UNICAD_OPEN_DOCUMENT_PARAMS) As Boolean
        ''' <summary>
        ''' PropertyName is typed Object, so it can carry a name string or an enum id such as a
        ''' UNICAD_SPECIAL_PROPS value. The file-name overload adds DownloadForRead, which defaults
        ''' to True.
        ''' </summary>
        Function GetProperty(ByVal sFileName As String, ByVal PropertyName As Object, Optional ByVal DownloadForRead As Boolean = True) As String
        Function GetProperty(ByVal oDocOrOcc As Object, ByVal PropertyName As Object) As String
        ''' <summary>
        ''' GetVariable returns a single CADVariable, while GetVariablesByQuery returns an untyped
        ''' Collection. bNoDimension defaults to True, and CADVariable.IsDimension marks dimensions.
        ''' </summary>
        Function GetVariable(ByVal oDoc As Object, ByVal sName As String) As CADVariable
        Function GetVariablesByQuery(ByVal oDoc As Object, ByVal sQuery As String, Optional ByVal bNoDimension As Boolean = True) As Collection
        Function IsDocAssembly(ByVal sFile As String) As Boolean
        Function IsDocDraft(ByVal sFile As String) As Boolean
        Function IsDocOnTeamcenter(ByVal sFile As String) As Boolean
        Function IsDocPart(ByVal sFile As String) As Boolean
        Function IsDocSheetMetal(ByVal sFile As String) As Boolean
        Function IsDocWeldment(ByVal sFile As String) As Boolean
        ReadOnly Property IsSupported As Boolean
        ''' <summary>
        ''' LoadStreamText takes the stream name second. SaveStreamText (361, 362) puts the XML text
        ''' second and the stream name third, so arguments must not be copied across between the
        ''' two.
        ''' </summary>
        Function LoadStreamText(ByVal oDoc As Object, ByVal sStreamName As String) As String
        Function LoadStreamText(ByVal sFileName As String, ByVal sStreamName As String) As String
        Sub OpenDynamicAttributes(ByVal oDoc As Object)
        ''' <summary>
        ''' As with ASM_ReplaceOccurrence, ErrCode is an optional ByVal input here, so the call's
        ''' outcome is read from the returned Object.
        ''' </summary>
        Function OpenTopLevelDocument(ByVal FileName As String, Optional ByVal OpenAsHidden As Boolean = False, Optional ByVal ErrCode As UNICAD_ADD_DOCUMENT_ERRORS = UNICAD_ADD_DOCUMENT_ERRORS.NONE) As Object
        Sub RefreshActiveDocumentWindow()
        ''' <summary>
        ''' bUseStartCommand defaults to True. StartCommand takes its command as a plain Integer.
        ''' </summary>
        Function SaveActiveDocument(ByVal bWarnings As Boolean, Optional ByVal bUseStartCommand As Boolean = True) As Boolean
        Function SaveCopyAs(ByVal oDoc As Object, ByVal sName As String, ByVal bWarnings As Boolean) As Boolean
        Function SaveDocument(ByVal oDoc As Object, ByVal bWarnings As Boolean) As Boolean
        Function SaveDocumentAs(ByVal oDoc As Object, ByVal sName As String, ByVal bWarnings As Boolean) As Boolean
        Function SaveStreamText(ByVal oDoc As Object, ByVal sStreamXMLText As String, ByVal sStreamName As String) As Boolean
        Function SaveStreamText(ByVal sFileName As String, ByVal sStreamXMLText As String, ByVal sStreamName As String) As Boolean
        ''' <summary>
        ''' Unlike the occurrence select-set adders, bReplace has no default here and must be given.
        ''' </summary>
        Function SelectSetAddObject(ByVal oDoc As Object, ByVal oOwner As Object, ByVal oObject As Object, ByVal bReplace As Boolean) As Boolean
        Function SelectSetClear(ByVal oDoc As Object) As Boolean
        Function SelectSetCount(ByVal oDoc As Object) As Integer
        Sub SelectSetDelete(ByVal oDoc As Object)
        ''' <summary>
        ''' This member takes the same optional filters as SelectSetGetItem (bIgnoreParts False,
        ''' bOnlyVisible True). It returns a List(Of ArrayList), one ArrayList per item, where
        ''' SelectSetGetItem returns one ArrayList for one Index.
        ''' </summary>
        Function SelectSetGetAllItems(ByVal oDoc As Object, Optional ByVal bIgnoreParts As Boolean = False, Optional ByVal bOnlyVisible As Boolean = True) As List(Of ArrayList)
        Function SelectSetGetItem(ByVal oDoc As Object, ByVal Index As Integer, Optional ByVal bIgnoreParts As Boolean = False, Optional ByVal bOnlyVisible As Boolean = True) As ArrayList
        Function SetCamera(ByVal xE As Double, ByVal yE As Double, ByVal zE As Double, ByVal xT As Double, ByVal yT As Double, ByVal zT As Double, ByVal UpX As Double, ByVal UpY As Double, ByVal UpZ As Double, ByVal bPerspective As Boolean, ByVal Scale As Double) As Boolean
        Sub SetDocumentDirtyState(ByVal oDoc As Object, ByVal Value As Boolean)
        Sub SetDocumentWindowPosition(ByVal oDoc As Object, ByVal Position As Point)
        Sub SetDocumentWindowSize(ByVal oDoc As Object, ByVal Size As Size)
        Sub SetDocumentWindowState(ByVal oDoc As Object, ByVal State As Short)
        Function SetDynamicAttribute(ByVal oDoc As Object, ByVal sAttributeSet As String, ByVal sAttribute As String, ByVal ValueType As UNICAD_ATTRIBUTE_TYPE, ByVal Value As Object) As Boolean
        Function SetGeomCSCoordinates(ByVal oDoc As Object, ByVal sName As String, ByVal Index As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal RX As Double, ByVal RY As Double, ByVal RZ As Double) As Boolean
        Function SetGeomCSVisibility(ByVal oParentDoc As Object, ByVal Index As Integer, ByVal Value As Boolean) As Boolean
        Function SetLocale(ByVal sFileName As String, ByVal ID As Integer) As Boolean
        Sub SetOpenDocumentParams(ByVal Param As UNICAD_OPEN_DOCUMENT_PARAMS, ByVal Value As Boolean)
        ''' <summary>
        ''' The file-name overload adds DownloadForEdit, which defaults to True. The document
        ''' overload has no such parameter.
        ''' </summary>
        Function SetProperty(ByVal sFileName As String, ByVal PropertyName As Object, ByVal Value As Object, Optional ByVal DownloadForEdit As Boolean = True) As Boolean
        Function SetProperty(ByVal oDocOrOcc As Object, ByVal PropertyName As Object, ByVal sValue As Object) As Boolean
        Sub SetStatus(ByVal CADObject As Object, ByVal status As Integer)
        Function SetVariable(ByVal oDoc As Object, ByVal VariableName As String, ByVal sValue As String, ByVal sUnit As String) As Boolean
        Sub StartCommand(ByVal Command As Integer)
        Function TopLevelDocWindowActivate(ByVal oDoc As Object) As Boolean
        ''' <summary>
        ''' The properties come from an I_PropMan, and bOverWrite is passed with them. The Boolean
        ''' reports the outcome.
        ''' </summary>
        Function WritePropManToDoc(ByVal oDocOrOcc As Object, ByVal oPropMan As I_PropMan, ByVal bOverWrite As Boolean) As Boolean
    End Interface
End Namespace
