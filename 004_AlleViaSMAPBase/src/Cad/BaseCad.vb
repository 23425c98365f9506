Imports AlleVia.Common.Streams
Imports AlleVia.SMAP.Base.Cad
Imports System.Collections.Specialized
Imports AlleVia.SMAP.Base.Unicad

Namespace Cad
    ''' <summary>
    ''' Every member is Overridable and returns a neutral default: False, "", -1, an empty array or
    ''' collection, or the type's default value where the body has no Return. A connector overrides
    ''' only what its CAD supports. Each event has a public on... method that raises it, because
    ''' Visual Basic allows RaiseEvent only inside the class that declares the event. Derived
    ''' connectors and other callers must go through these methods to notify listeners.
    ''' </summary>
    Public Class BaseCad
        Implements ICadEvents, IBaseCAD

        ' Events of CADs Support
        ''' <summary>
        ''' BeforeDocSave event occurs before the document file save. The document file name is passed as a parameter to the event handler.
        ''' It is possible to abort the saving process by throwing the CancelException.
        ''' </summary>
        Public Event BeforeDocSave(ByVal sPath As String) Implements ICadEvents.BeforeDocSave
        ''' <summary>
        ''' AfterDocSave event occurs after the document file has been saved. 
        ''' </summary>
        Public Event AfterDocSave() Implements ICadEvents.AfterDocSave
        ''' <summary>
        ''' AfterDocOpen event occurs after the document file has been opened. 
        ''' </summary>
        Public Event AfterDocOpen(ByVal sPath As String) Implements ICadEvents.AfterDocOpen
        ''' <summary>
        ''' AfterNewDocumentOpen event occurs when the new Part, Assembly or Drawing is opened. 
        ''' </summary>
        Public Event AfterNewDocumentOpen() Implements ICadEvents.AfterNewDocumentOpen
        ''' <summary>
        ''' AfterCommandRun event occurs when any command has been run.
        ''' </summary>
        ''' <param name="iCmndID">The command identification number is passed as the parameter. The type member of the CommandIDs enumerator contains the command IDs.</param>
        Public Event AfterCommandRun(ByVal iCmndID As Long) Implements ICadEvents.AfterCommandRun
        ''' <summary>
        ''' BeforeCommandRun event occurs before any command is run.
        ''' </summary>
        ''' <param name="iCmndID">The CMD ID is passed as the parameter. The type member of the CommandIDs enumerator contains the command IDs.</param>
        Public Event BeforeCommandRun(ByVal iCmndID As Long) Implements ICadEvents.BeforeCommandRun
        ''' <summary>
        ''' OnFileOpenUI event occurs when the file open dialog is shown.
        ''' </summary>
        ''' <param name="sFileName">The file name is transferred to the event handler as the first parameter. 
        ''' It is possible to change the extension here by assigning a new extension to the Filename argument of the Event  .</param>
        ''' <param name="sAppendTitle">If the string is assigned to the sAppendTitle parameter in the event handler, it appends to the default title of the open file dialog box.</param>
        Public Event OnFileOpenUI(ByRef sFileName As String, ByRef sAppendTitle As String) Implements ICadEvents.OnFileOpenUI
        ''' <summary>
        ''' OnFileSaveAsUI event occurs when the file save as dialog is shown.
        ''' </summary>
        ''' <param name="sFileName">The file name is transferred to the event handler. 
        ''' It is possible to change the extension here by assigning a new extension to the Filename argument of the Event  .
        ''' </param>
        ''' <param name="sAppendTitle">If the string is assigned to the sAppendTitle parameter in the event handler, it appends to the default title of the save as dialog box.</param>
        Public Event OnFileSaveAsUI(ByRef sFileName As String, ByRef sAppendTitle As String) Implements ICadEvents.OnFileSaveAsUI
        ''' <summary>
        ''' OnPlacePartUI event occurs when the place part dialog is shown.
        ''' </summary>
        ''' <param name="sFileName">The file name is transferred to the event handler.
        ''' It is possible to change the extension here by assigning a new extension to the Filename argument of the Event  .
        ''' </param>
        ''' <param name="sAppendTitle">If the string is assigned to the sAppendTitle parameter in the event handler, it appends to the default title of the place part dialog box.
        ''' </param>
        Public Event OnPlacePartUI(ByRef sFileName As String, ByRef sAppendTitle As String) Implements ICadEvents.OnPlacePartUI
        ''' <summary>
        ''' OnFileNewUI event occurs when the file new dialog is shown.
        ''' </summary>
        ''' <param name="sFileName">The file name is transferred to the event handler. Therefore it is possible to change the template in SMAP.
        ''' For example, change the template when the file is being opened in case of using different templates for different parts in a family.
        ''' </param>
        ''' <param name="sAppendTitle">If the string is assigned to the sAppendTitle parameter in the event handler, it appends to the default title of the new file dialog box.
        ''' </param>
        Public Event OnFileNewUI(ByRef sFileName As String, ByRef sAppendTitle As String) Implements ICadEvents.OnFileNewUI
        ''' <summary>
        ''' OnFileNewUIDoc event occurs when the file new dialog is shown for the special document type.
        ''' </summary>
        ''' <param name="nDocType">The document type is transferred to SMAP. Therefore it is possible to update template directory for the specific document. 
        ''' For example, assign theTemplateFolder property in the handler of the OnFileNewUI event if the Assembly file is created.
        ''' </param>
        ''' <param name="sFileName">The file name is transferred to the event handler. Therefore it is possible to change the template in SMAP.
        ''' For example, change the template when the file is being opened in case of using different templates for different parts in a family.
        ''' </param>
        ''' <param name="sAppendTitle">If the string is assigned to the sAppendTitle parameter in the event handler, it appends to the default title of the new file dialog box.
        ''' </param>
        Public Event OnFileNewUIDoc(ByVal nDocType As CAD_Doc_Type, ByRef sFileName As String, ByRef sAppendTitle As String) Implements ICadEvents.OnFileNewUIDoc
        ''' <summary>
        ''' OnCreateInPlacePartUI event occurs when the create in-place part dialog is shown.
        ''' </summary>
        ''' <param name="sFileName">The file name is transferred to the event handler. 
        ''' It is possible to change template in SMAP. For example, change the template when the part is being created in-place in case of using different templates for different parts in a
        '''  assembly or family.
        ''' </param>
        ''' <param name="sAppendTitle">If the string is assigned to the sAppendTitle parameter in the event handler, it appends to the default title of create in-place part dialog box.
        ''' </param>
        Public Event OnCreateInPlacePartUI(ByRef sFileName As String, ByRef sAppendTitle As String, ByRef sTemplate As String) Implements ICadEvents.OnCreateInPlacePartUI
        ''' <summary>
        ''' AfterActiveDocumentChange event occurs when an active document has been changed.
        ''' </summary>
        Public Event AfterActiveDocumentChange() Implements ICadEvents.AfterActiveDocumentChange
        ''' <summary>
        ''' BeforeDocumentClose event occurs before the drawing file is closed.
        ''' </summary>
        Public Event BeforeDocumentClose(ByVal sPath As String) Implements ICadEvents.BeforeDocumentClose
        ''' <summary>
        ''' AfterDocumentClose event occurs when the document file has been closed.
        ''' </summary>
        ''' <param name="sPath">The File name is passed to the event handler as the first parameter.</param>
        Public Event AfterDocumentClose(ByVal sPath As String) Implements ICadEvents.AfterDocumentClose
        ''' <summary>
        ''' BeforePeerVars event occurs before the unifying variables/parameters transfer starts. The transfer process can be cancelled here by throwing the CancelException.
        ''' </summary>
        Public Event BeforePeerVars(ByVal sPath As String) Implements ICadEvents.BeforePeerVars

        ''' <summary>
        ''' These three events are not members of ICadEvents. A listener needs a BaseCad-typed
        ''' reference, not an ICadEvents one, to attach to them.
        ''' </summary>
        Public Event BeforeInPlaceEdit(ByVal filename As String) 'PLACARD-94
        Public Event AfterInPlaceEdit(ByVal filename As String)
        Public Event BeforeUpdateAllLinks(ByVal filename As String) 'PLACARD-910

        ''' <summary>
        ''' BeforeQuit event occurs before the CAD application close. 
        ''' </summary>
        Public Event BeforeQuit() Implements ICadEvents.BeforeQuit
        ''' <summary>
        ''' AfterDrawingViewUpdate event occurs when the specific model link has been updated in the Drawing.
        ''' </summary>
        Private Event AfterDrawingViewUpdate(ByVal sDocument As String, ByVal sModelLinkFileName As String) Implements ICadEvents.OnAfterDrawingViewUpdate

        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforeInPlaceEdit event occurs.
        ''' </summary>
        Public Sub onBeforeInPlaceEdit(ByVal filename As String) 'PLACARD-94
            RaiseEvent BeforeInPlaceEdit(filename)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterInPlaceEdit event occurs.
        ''' </summary>
        Public Sub onAfterInPlaceEdit(ByVal filename As String)
            RaiseEvent AfterInPlaceEdit(filename)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforeUpdateAllLinks event occurs.
        ''' </summary>
        Public Sub onBeforeUpdateAllLinks(ByVal filename As String) 'PLACARD-910
            RaiseEvent BeforeUpdateAllLinks(filename)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterCommandRun event occurs.
        ''' </summary>
        Public Sub onAfterCommandRun(ByVal theCommandID As Integer)
            ' The Integer command ID widens to the event's Long parameter without loss.
            RaiseEvent AfterCommandRun(theCommandID)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterDocSave event occurs.
        ''' </summary>
        Public Sub onAfterDocSave()
            RaiseEvent AfterDocSave()
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnAfterDocOpen event occurs.
        ''' </summary>
        Public Sub onAfterDocOpen(ByVal sPath As String)
            RaiseEvent AfterDocOpen(sPath)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterNewDocumentOpen event occurs.
        ''' </summary>
        Public Sub onAfterNewDocumentOpen()
            RaiseEvent AfterNewDocumentOpen()
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforeCommandRun event occurs.
        ''' </summary>
        Public Sub onBeforeCommandRun(ByVal theCommandID As Integer)
            ' The Integer command ID widens to Long as in onAfterCommandRun.
            RaiseEvent BeforeCommandRun(theCommandID)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforeDocSave event occurs.
        ''' </summary>
        Public Sub onBeforeDocSave(ByVal sPath As String)
            ' An exception thrown by a handler passes out of RaiseEvent to the caller of this
            ' method. CancelException is one such exception. Handlers attached after the throwing
            ' one do not run, so the order in which handlers were attached matters.
            RaiseEvent BeforeDocSave(sPath)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnCreateInPlacePartUI event occurs.
        ''' </summary>
        Public Sub onOnCreateInPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String, ByRef template As String)
            ' All three arguments, including template, are passed by reference, so a handler can
            ' replace the template the caller then uses.
            RaiseEvent OnCreateInPlacePartUI(Filename, AppendToTitle, template)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnFileNewUI event occurs.
        ''' </summary>
        Public Sub onOnFileNewUI(ByRef Filename As String, ByRef AppendToTitle As String)
            ' As in onOnFileOpenUI, handler changes to Filename and AppendToTitle flow back to the
            ' caller.
            RaiseEvent OnFileNewUI(Filename, AppendToTitle)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnFileNewUIDoc event occurs.
        ''' </summary>
        Public Sub onOnFileNewUIDoc(ByVal DocumentType As CAD_Doc_Type, ByRef Filename As String, ByRef AppendToTitle As String)
            ' DocumentType goes by value, so a handler cannot change it. Filename and
            ' AppendToTitle flow back to the caller as in onOnFileOpenUI.
            RaiseEvent OnFileNewUIDoc(DocumentType, Filename, AppendToTitle)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnFileOpenUI event occurs.
        ''' </summary>
        Public Sub onOnFileOpenUI(ByRef Filename As String, ByRef AppendToTitle As String)
            ' Filename and AppendToTitle reach the handlers by reference, so a value a handler
            ' assigns comes back to the caller of this method. With several handlers attached,
            ' each one sees the value the previous handler left.
            RaiseEvent OnFileOpenUI(Filename, AppendToTitle)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnFileSaveAsUI event occurs.
        ''' </summary>
        Public Sub onOnFileSaveAsUI(ByRef Filename As String, ByRef AppendToTitle As String)
            ' As in onOnFileOpenUI, handler changes flow back through the ByRef arguments.
            RaiseEvent OnFileSaveAsUI(Filename, AppendToTitle)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the OnPlacePartUI event occurs.
        ''' </summary>
        Public Sub onOnPlacePartUI(ByRef Filename As String, ByRef AppendToTitle As String)
            ' As in onOnFileOpenUI, handler changes flow back through the ByRef arguments.
            RaiseEvent OnPlacePartUI(Filename, AppendToTitle)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterDrawingViewUpdate event occurs.
        ''' </summary>
        Public Sub onOnAfterDrawingViewUpdate(ByVal sDocument As String, ByVal sModelLinkFileName As String)
            ' AfterDrawingViewUpdate is Private, so listeners can attach only through
            ' ICadEvents.OnAfterDrawingViewUpdate. This public method is the only way outside the
            ' class to raise it.
            RaiseEvent AfterDrawingViewUpdate(sDocument, sModelLinkFileName)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterActiveDocumentChange event occurs.
        ''' </summary>
        Public Sub onAfterActiveDocumentChange()
            RaiseEvent AfterActiveDocumentChange()
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforeDocumentClose event occurs.
        ''' </summary>
        Public Sub onBeforeDocumentClose(ByVal spath As String)
            ' A handler exception propagates to the caller, and later handlers are skipped.
            RaiseEvent BeforeDocumentClose(spath)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the AfterDocumentClose event occurs.
        ''' </summary>
        Public Sub onAfterDocumentClose(ByVal sPath As String)
            RaiseEvent AfterDocumentClose(sPath)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforePeerVars event occurs.
        ''' </summary>
        Public Sub onBeforeTransfer(ByVal sPath As String)
            ' This raises BeforePeerVars, whose name differs from the method's. A cancelling
            ' handler throws out through here in the same way as for BeforeDocSave.
            RaiseEvent BeforePeerVars(sPath)
        End Sub
        ''' <summary>
        ''' OnEvent trigger. It fires when the BeforeQuit event occurs.
        ''' </summary>
        Public Sub onBeforeQuit()
            RaiseEvent BeforeQuit()
        End Sub
#Region " CADs Capabilities "

        ''' <summary>
        ''' Both fields start empty, and q_sColorFile fills them on its first read. Because they are
        ''' Protected, a subclass that writes either one changes what q_sColorFile returns.
        ''' </summary>
        Protected m_sColorFile As String = ""
        Protected m_OrigColorFIle As String = ""
        ''' <summary>
        ''' Assigning Nothing to an enum field gives its zero member. nType returns that value until
        ''' a subclass sets nCadType.
        ''' </summary>
        Protected nCadType As CAD_TYPE = Nothing

        Protected ReadOnly Property q_sColorFile As String
            Get
                ' m_OrigColorFIle doubles as the "already looked up" flag. Once it holds a path,
                ' the file server is not asked again for the life of this instance, so a colour
                ' file that is replaced later is not seen until a new instance is made.
                If String.IsNullOrEmpty(m_OrigColorFIle) Then
                    Dim pathSMAP As String = Settings.SMAPFolder
                    ' The name is fixed as colors.txt inside Settings.SMAPFolder. This class has
                    ' no per-CAD colour file.
                    m_OrigColorFIle = FileServer.BuildPath(pathSMAP, "colors.txt")
                    ' A missing file yields Nothing and clears the stored path, so the next read
                    ' looks the file up again.
                    If Not FileServer.FileExists(m_OrigColorFIle) Then
                        m_OrigColorFIle = ""
                        Return Nothing
                    End If
                    ' Callers get the value DownloadForRead returned, not the path built from
                    ' SMAPFolder.
                    m_sColorFile = FileServer.DownloadForRead(m_OrigColorFIle)
                End If
                Return m_sColorFile
            End Get
        End Property


        ''' <summary>
        ''' The property gets the true if the CAD Library operates with the CAD by means of the Managed API. If this parameter is true, all the operations with the \CAD carried out by SMAP Manager (e.g. Loading, Updating links, etc.) can be cancelled via Cancel function
        ''' </summary>
        Public Overridable Property ManagedMode As Boolean
            Get
                ' The setter discards the value, so the getter stays False even after True is
                ' assigned.
                Return False
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' IsConnected stays False in the base whether or not Connect was called.
        ''' </summary>
        Public Overridable Function IsConnected() As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Function tells CAD to unload computer-exensive assemblies to speed up reading all properties from assembly
        ''' </summary>
        Public Overridable Sub SetDelayCompute(ByVal jak As Boolean)
        End Sub

        ''' <summary>
        ''' With no Return, the base reports False.
        ''' </summary>
        Public Overridable Function GetDelayCompute() As Boolean
        End Function

        Public Overridable Sub RemoveFamilyPartsMembers(ByVal sFileName As String)
        End Sub

        ''' <summary>
        ''' A new empty Collection on each call, so a caller that adds items does not affect later
        ''' calls.
        ''' </summary>
        Public Overridable Function vu_BackgroundSheetSetup() As Collection
            Return New Collection
        End Function

        ''' <summary>
        ''' Returns Nothing, unlike vu_BackgroundSheetSetup, which returns an empty Collection.
        ''' Callers must check for Nothing before enumerating.
        ''' </summary>
        Public Overridable Function ActiveDFTBackgroundSheetSetupInfo(ByVal i As Integer) As Collection
        End Function

        Public Overridable Sub rvmStartRMApp()
        End Sub

        Public Overridable Sub rvmStopRMApp()
        End Sub
        Public Overridable Sub ActDocWindowHide()
        End Sub
        Public Overridable Sub ActDocWindowShow()
        End Sub
        Public Overridable Sub Disconnect()
        End Sub
        ''' <summary>
        ''' Returns False and leaves count and sFiles as the caller passed them.
        ''' </summary>
        Public Overridable Function VuGetFilesTo3DUpdate(ByRef count As Long, ByRef sFiles() As String) As Boolean
        End Function
        ''' <summary>
        ''' Returns Nothing, not an empty Collection.
        ''' </summary>
        Public Overridable Function GetCadDocFilter() As Collection
        End Function
        ''' <summary>
        ''' Returns the zero member of VersionSupport.
        ''' </summary>
        Public Overridable Function IsCADVersionSupported() As VersionSupport
        End Function
        Public Overridable ReadOnly Property nType() As CAD_TYPE Implements IBaseCAD.nType
            Get
                Return nCadType
            End Get
        End Property
        Public Overridable Function GetAssociatedApps(IsMangadePlatform As Boolean) As String()
            ' A zero-length array rather than Nothing, so callers can loop without a check.
            Return {}
        End Function
        Public Overridable ReadOnly Property strExtensions() As String() Implements IBaseCAD.strExtensions
            Get
                ' A zero-length array, so the base claims no extension.
                Return {}
            End Get
        End Property
        Public Overridable Function strFilter(ByVal Options As CAD_Doc_Type) As String Implements IBaseCAD.strFilter
            Return ""
        End Function
        ''' <summary>
        ''' Returns -1 for every file. SetDocStatus discards its value, so a status set through the
        ''' base is never read back.
        ''' </summary>
        Public Overridable Function GetDocStatus(ByVal file As String) As Short
            Return -1
        End Function
        Public Overridable Sub SetDocStatus(file As String, Value As Short)
        End Sub
        Public Overridable Sub UpdateMaterialTable(sMaterial As String)
        End Sub
        Public Overridable Function GetMaterialDensity(sMaterial As String) As Object
        End Function
        ''' <summary>
        ''' Returns False, so the base supports no extension.
        ''' </summary>
        Public Overridable Function IsExtensionSupported(ByVal ext As String) As Boolean Implements IBaseCAD.IsExtensionSupported
        End Function

        ''' <summary>
        ''' Also False, so no extension is denied either. Both checks must be overridden together to
        ''' have any effect.
        ''' </summary>
        Public Overridable Function IsExtensionDenied(ByVal ext As String) As Boolean Implements IBaseCAD.IsExtensionDenied
        End Function

        ''' <summary>
        ''' Returns False for every path.
        ''' </summary>
        Public Overridable Function IsFamilyMember(ByVal fPath As String) As Boolean Implements IBaseCAD.IsFamilyMember
        End Function

#End Region

#Region " Archivate "
        ''' <summary>
        ''' Releases nothing, because this class holds only plain string and enum fields.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>
        ''' Returns False, and pm is left as passed.
        ''' </summary>
        Public Overridable Function close_ReadAllprops(ByRef pm As I_PropMan, ByVal spath As String, ByVal bOnlySupp As Boolean) As Boolean Implements IBaseCAD.close_ReadAllprops
        End Function

        ''' <summary>
        ''' With no Return, the base reports 0.
        ''' </summary>
        Public Overridable Function GetCadIDMaximum() As Integer
        End Function
        ''' <summary>
        ''' Sets up the CAD interface. Should be called after attaching to active CAD window !
        ''' </summary>
        Public Overridable Sub SetUpCADInstance(<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.IUnknown)> ByRef iuCAD As Object)
        End Sub

        Public Overridable Sub ActDocGetRange(ByVal indexModel As Integer, ByRef rng() As Double)
        End Sub
        Public Overridable Sub SelectSetDocGetRange(ByVal SelSetINdex As Integer, ByVal indexModel As Integer, ByRef rng() As Double)
        End Sub
        ''' <summary>
        ''' PrincipalMomentsofInertia is ByVal while the other arrays are ByRef. An override can
        ''' fill that array's elements but cannot hand back a new array, so the caller must pass one
        ''' that is already sized.
        ''' </summary>
        Public Overridable Sub SelectSetDocGetPhProps(ByVal SelSetINdex As Integer, ByVal IndexModel As Integer, ByRef Density As Double, ByRef Accuracy As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity As Array, ByRef CenterOfVolume As Array, ByRef GlobalMomentsofInertia As Array, ByVal PrincipalMomentsofInertia As Array, ByRef PrincipalAxes As Array, ByRef RadiiOfGyration As Array, ByRef RelativeAccuracyAchieved As Double, ByRef Status As Integer)
        End Sub

        ''' <summary>
        ''' Both ActDocSubOccReplace overloads return "", whether the occurrence path is a
        ''' StringCollection or a single string.
        ''' </summary>
        Public Overridable Function ActDocSubOccReplace(ByVal pOccPath As StringCollection, ByVal sNewFileName As String, ByVal bReplaceAll As Boolean) As String
            Return ""
        End Function

        Public Overridable Sub g_SetStatus(ByVal igStatus As Integer, ByVal path As String)
        End Sub
        Public Overridable Function ActDocSubOccReplace(ByVal sOccPath As String, ByVal sNewFileName As String, ByVal bReplaceAll As Boolean) As String
            Return ""
        End Function
        Public Overridable Sub Write_Custom_Prop_SELSET1(ByVal sNAme As String, ByVal Value As String, ByVal index As Integer)
        End Sub

        ''' <summary>
        ''' Goes straight to FileServer, so a connector that does not override this deletes without
        ''' involving the CAD.
        ''' </summary>
        Public Overridable Sub DeleteFile(ByVal sPath As String)
            FileServer.DeleteFile(sPath, True)
        End Sub

        Public Overridable Function isExtNotToImport(ByVal extension As String) As Boolean
        End Function

        Public Overridable Sub RestartCAD()
        End Sub


        Public Overridable Function GetVariable(ByVal sName As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Write-only, and the value is discarded.
        ''' </summary>
        Public Overridable WriteOnly Property FirmName() As String
            Set(ByVal value As String)
            End Set
        End Property

        Public Overridable ReadOnly Property TemplatePath As String
            Get
                Return ("")
            End Get
        End Property

        Public Overridable ReadOnly Property NeedFlexLMLicensing As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' A new empty Collection on each call.
        ''' </summary>
        Public Overridable Function vu_BackgroundSheetNames() As Collection
            Return New Collection
        End Function

        Public Overridable Sub EnsureConnect()
        End Sub

        Public Overridable Sub SetTimeouts(ByVal OLEServerBusyTimeout As Long, ByVal OLERequestPendingTimeout As Long)
        End Sub

        ''' <summary>
        ''' Returns False because the base never connects. ObjectExists and IsConnected also stay
        ''' False.
        ''' </summary>
        Public Overridable Function Connect(Optional ByVal runAsProcess As Boolean = False) As Boolean
        End Function

        Public Overridable Sub ObjectActivate()
        End Sub

        Public Overridable ReadOnly Property LNKTemplate() As String
            Get
                Return ""
            End Get
        End Property
#End Region
#Region " CAD_Properties "
        ''' <summary>
        ''' Only this overload implements IBaseCAD.ReadAllProps. The overload with spath below is
        ''' reachable only through a BaseCad-typed reference.
        ''' </summary>
        Public Overridable Function ReadAllProps(ByRef pm As I_PropMan, ByVal bOnlySupp As Boolean) As Boolean Implements IBaseCAD.ReadAllProps
        End Function

        Public Overridable Function ReadAllProps(ByRef pm As I_PropMan, ByVal spath As String, ByVal bOnlySupported As Boolean) As Boolean
        End Function

        Public Overridable Function ReadHardware(ByVal path As String) As Boolean
            Return False
        End Function

        Public Overridable Sub SetHardware(ByVal path As String, ByVal val As Boolean)
        End Sub

        Public Overridable Sub SetCustomProperty(ByVal sFileName As String, ByVal sPropName As String, ByVal Value As Object, Optional ByVal DownloadForEdit As Boolean = True)
        End Sub

        Public Overridable Function GetCustomProperty(ByVal sFileName As String, ByVal sPropName As String, Optional ByVal DownloadForRead As Boolean = True) As String
            Return ""
        End Function


        Public Overridable Function Locked(ByVal strDFTPath As String) As Boolean
        End Function

        Public Overridable Sub vuUpdateSheet()
        End Sub

        Public Overridable Sub vuUpdatePartsList()
        End Sub

        ''' <summary>
        ''' CADInteractive -> When TRUE, CAD operates interactively with the user. When FALSE it doesn't operate. This property is used when new documents are created, because CAD designs in a different way the documents read as DRAFTs to CORE.
        ''' Example: When CADInteractive property is FALSE, the DRAFT templates do not need to be attached to the document when the "New" command is activated, because CAD does not try to attach the file to the required template.
        ''' </summary>
        Public Overridable Property CADInteractive() As Boolean
            Get

            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the default WinState and the setter discards the value, so the state
        ''' cannot be read back.
        ''' </summary>
        Public Overridable Property CADWindowState() As WinState
            Get
            End Get
            Set(ByVal value As WinState)

            End Set
        End Property

        ''' <summary>
        ''' The setter discards the value, so the getter is always False.
        ''' </summary>
        Public Overridable Property DisplayAllerts() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        'Checks if the CAD instance does exist
        'Return Value : True or False
        Public Overridable ReadOnly Property ObjectExists() As Boolean
            Get
                Return False
            End Get
        End Property

        'Checks the number of documents that are open in the CAD environment
        'Return Value : Integer
        Public Overridable ReadOnly Property DocumentsCount() As Integer
            Get
                Return 0
            End Get
        End Property

        'Gets name of the active document in the CAD environment, when running Unicad.
        'The name should be in the file format. Ex (Part1.ipt';'Assm.iam';'Drawing.idw' )
        'Return Type : String
        Public Overridable ReadOnly Property ActDocName() As String
            Get
                Return ""
            End Get
        End Property
        Public Overridable ReadOnly Property ActDocCreatedVersion As String
            Get
                Return ""
            End Get
        End Property
        Public Overridable ReadOnly Property ActDocLastSavedVersion As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property ActDocFullName() As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable ReadOnly Property ActDocExists() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property ActDocExtension() As String
            Get
                Return ""
            End Get
        End Property
        'Gets the active sheet name of the active document in the CAD
        Public Overridable ReadOnly Property ActSheetName() As String
            Get
                Return ""
            End Get
        End Property


        ''' <summary>
        ''' Counts in this class return -1, while DocumentsCount returns 0. A test such as "&gt; 0"
        ''' treats both alike, but "= 0" does not.
        ''' </summary>
        Public Overridable ReadOnly Property ActDocModelLinksCount() As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overridable ReadOnly Property ActDocBOMsCount() As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overridable ReadOnly Property SelectSetCount() As Integer
            Get
                Return -1
            End Get
        End Property


        Public Overridable ReadOnly Property ActDocCreationLocale() As AlleVia.Common.Language
            Get
                ' Every document is reported as created in English.
                Return AlleVia.Common.Language.English
            End Get
        End Property
        Public Overridable Function GetDefaultPropForGeneration() As Integer
            Return 5 '      pf_ComboLevel
        End Function

        Public Overridable Function GetCADStartID() As Integer
            Return 8 '      'PROP_####_USER_DN_TITLE = 800000861 (for example)
        End Function

        Public Overridable Function GetVIRTStartID() As Integer 'READ and MAP Virtual names for CAD System Properties - Typically for Property Names
            ' Virtual IDs start right after the CAD ID range. For example, with GetCADStartID at 8
            ' and a maximum of 40, they start at 48. The maximum is read from
            ' SMAP.Base.General.CADMan, not from Me, so overriding GetCadIDMaximum on this
            ' instance changes the result only through CADMan.
            Return GetCADStartID() + SMAP.Base.General.CADMan.GetCadIDMaximum()
        End Function

        Public Overridable ReadOnly Property ActDocDensityPropertyName As String
            Get
                Return ""
            End Get
        End Property

#End Region

#Region " Selection Sets "
        Public Overridable Function GetCustomProp(ByVal Name As String) As String
            Return ""
        End Function
        Public Overridable Sub SetCustomProp(ByVal Name As String, ByVal Value As String)
        End Sub
        Public Overridable ReadOnly Property ActSectionType() As String
            Get
                Return ""
            End Get
        End Property

        Public Overridable Property ActDocDirty() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property
        ''' <summary>
        ''' A function to show or hide the edge bar. EdgeBar visibility.
        ''' </summary>
        Public Overridable Property EdgeBarVisible() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property
        'Gets the selection set state when running in the CAD
        'True - If Read only
        'False - If not read only
        Public Overridable ReadOnly Property ActDocReadOnly() As Boolean
            Get
                Return False
            End Get
        End Property

        'Passes name of the occurrence for the SelectSet's (user selected set) index supplied
        'Return Type : String
        Public Overridable Function SelectSetOccName(ByVal Index As Integer) As String
            Return ""
        End Function
        ''' <summary>
        ''' Returns False and leaves cnt unchanged.
        ''' </summary>
        Public Overridable Function CheckSelectSetFile(ByVal checkOptions As CheckSelectSetMode, ByRef cnt As Integer) As Boolean
        End Function

#End Region
#Region " Drawings "
        ''' <summary>
        ''' Returns False, reporting the save as not done.
        ''' </summary>
        Public Overridable Function ActDocSave(ByVal eDisplayAlerts As DisplayAlerts) As Boolean
        End Function

        Public Overridable Sub ActDocSaveAs(ByVal sFileName As String, ByVal eDisplayAlerts As DisplayAlerts)
        End Sub

        Public Overridable Sub ActDocClose(ByVal bSaveChanges As Boolean, ByVal eDisplayAlerts As DisplayAlerts)
        End Sub
        Public Overridable Sub ActDocSavePropertySet()
        End Sub

        Public Overridable Sub DocumentSavePropertySet(ByVal Index As Integer)
        End Sub
        Public Overridable Function GetFileExtension(ByVal sTypeOfFile As CAD_Doc_Type) As String
            Return ""
        End Function
        Public Overridable Function IsDraft(ByVal sFileName As String) As Boolean
            Return False
        End Function
        Public Overridable Function IsAssembly(ByVal sFileName As String) As Boolean
            Return False
        End Function
        ''' <summary>
        ''' Returns the zero member of CAD_Doc_Type, the same value the parameterless overload
        ''' returns.
        ''' </summary>
        Public Overridable Function DocumentType(ByVal Index As Integer) As CAD_Doc_Type
        End Function
        Public Overridable Function DocumentType() As CAD_Doc_Type
            Return 0
        End Function
        ''' <summary>
        ''' ErrCode is ByVal here, so unlike pf_Place this method cannot report an error code back.
        ''' </summary>
        Public Overridable Sub pf_PlaceVarPar_to_ASM(ByVal filepath As String, ByVal Variable As String, ByVal Value As String, ByVal Unit As String, ByVal simplify As Boolean, Optional ByVal ErrCode As UNICAD_ADD_DOCUMENT_ERRORS = UNICAD_ADD_DOCUMENT_ERRORS.NONE)
        End Sub

        Public Overridable Function GetEnvironmentStrings() As String()
            Return {}
        End Function

        Public Overridable Function IsActiveDocSupported() As Boolean
            Return False
        End Function

        Public Overridable Function IsAssemblyOpen() As Boolean
            Return False
        End Function
        Public Overridable Function OccurrenceCount(ByVal occurrenceIndex As Integer) As Integer
            Return -1
        End Function
        Public Overridable Sub ModifyActDoc(ByVal sVariable As String, ByVal sValue As String, ByVal sUnit As String)
        End Sub


        ''' <summary>
        ''' Brings the previous model to the open state.
        ''' </summary>
        ''' <param name="Index">Model number to be activated. The index counts from 1. 
        ''' Integer variable can be used to activate model, selected by a user. 
        ''' Cardinal is used to activate new model, if a new model file is created.
        ''' </param>
        Public Overridable Sub DocumentActivate(ByVal Index As Integer)
        End Sub
        Public Overridable Sub DocumentActivate(sFileName As String)
        End Sub

        ''' <summary>
        ''' This is the open used when a connector does not override it. Spreadsheets and DOC files
        ''' go to their own applications, and anything else goes to StartProcess with the path as
        ''' the program. All exceptions are dropped, so the caller gets no sign of a failed open.
        ''' </summary>
        Public Overridable Sub DocumentOpen(sFileName As String, bSkipExtChecking As Boolean, AssociatedAppIndex As Integer)
            Try
                ' The extension is upper-cased before comparing, so "a.xlsx" and "a.XLSX" take the
                ' same branch. Only XLS, XLSX and DOC have a dedicated application here, and every
                ' other extension falls through to the generic open below.
                If UCase(FileServer.GetExtensionName(sFileName)) = "XLS" Or UCase(FileServer.GetExtensionName(sFileName)) = "XLSX" Then
                    ' The path is wrapped in double quotes so that a path containing spaces
                    ' reaches Excel as one argument. Winword gets the same treatment below.
                    FileUtils.StartProcess("Excel.exe", """" & sFileName & """")
                    Utils.WaitFor("Excel", 0)
                    ' Exit Sub runs only after both the start and the wait have returned without
                    ' an exception.
                    Exit Sub
                ElseIf UCase(FileServer.GetExtensionName(sFileName)) = "DOC" Then
                    FileUtils.StartProcess("Winword.exe", """" & sFileName & """")
                    Utils.WaitFor("Winword", 0)
                    Exit Sub
                End If
            Catch ex As Exception
            End Try
            Try
                ' The document path itself is handed to StartProcess with an empty argument
                ' string. A failure here is also swallowed.
                FileUtils.StartProcess(sFileName, "")
            Catch ex2 As Exception
            End Try
        End Sub

        Public Overridable Sub SetDocumentOpenParam(param As Unicad.UNICAD_OPEN_DOCUMENT_PARAMS, AssociatedAppIndex As Integer)
        End Sub
        Public Overridable Sub SetDocumentOpenParams(params As IDictionary(Of Unicad.UNICAD_OPEN_DOCUMENT_PARAMS, Boolean), appIdx As Integer)
        End Sub

        ''' <summary>
        ''' Closes the model.
        ''' </summary>
        ''' <param name="Index">Model number to be closed. The index counts from 1. 
        ''' Integer variable can be used to close model, selected by a user. 
        ''' </param>
        ''' <param name="bSaveChanges">There are three ways to close a model:
        ''' 1. True - modifications are saved to the closing model; 
        ''' 2. False - modifications are discarded; 
        ''' 3. If the closing model contains any modifications, Confirm dialog is invoked asking the user for the operation to be performed.
        ''' </param>
        Public Overridable Sub DocumentClose(ByVal Index As Integer, ByVal bSaveChanges As Boolean)
        End Sub
        Public Overridable Sub DocumentClose(sFileName As String, bSaveChanges As Boolean)
        End Sub
        ''' <summary>
        ''' The family info comes back as the text "0", not an empty string.
        ''' </summary>
        Public Overridable Function DocFamilyInfo(sFileName As String) As String
            Return "0"
        End Function

        Public Overridable Sub Quit()
        End Sub

        Public Overridable Sub orgActivateBackgrounds(ByVal sBackgroundName As String)
        End Sub


        Public Overridable Sub orgActivateWorking(ByVal sWorkingName As String)
        End Sub


        Public Overridable Sub orgFillTextBoxes(ByRef clMainNames As Microsoft.VisualBasic.Collection, ByVal bUseArchive As Boolean, ByVal Rows As Integer, ByVal clArchNames As Microsoft.VisualBasic.Collection, ByRef clArchive As Collection, ByVal bDoNotFillExt As Boolean, ByVal bAscendingOrder As Boolean, ByVal strOldVersion1 As String, ByVal strOldVersion3 As String)
        End Sub

        ''' <summary>
        ''' A new empty Collection for any document index.
        ''' </summary>
        Public Overridable Function ActiveDFTGetBackgroundsNames(IndexDoc As Integer) As Microsoft.VisualBasic.Collection
            Return New Microsoft.VisualBasic.Collection
        End Function


        Public Overridable Function orgGetCurrentBackgroundName() As String
            Return ""
        End Function
        ''' <summary>
        ''' Returns 0 for any unit and value.
        ''' </summary>
        Public Overridable Function ActDocConvertToSI(ByVal eUnit As ConversionUnits, ByVal sValue As String) As Double
        End Function

        Public Overridable Function ActDocConvertFromSI(ByVal eUnit As ConversionUnits, ByVal Value As Double) As String
            Return ""
        End Function

        Public Overridable Sub ActDocSetCustomPropByName(ByVal sName As String, ByVal sValue As String)
        End Sub

        Public Overridable Function ActDocGetCustomPropByName(ByVal sName As String) As String
            Return ""
        End Function
        Public Overridable Sub ActDocDeleteCustomPropByName(ByVal sName As String)
        End Sub
        Public Overridable Function pf_Place(ByVal co As String, ByVal Embed As Boolean, ByVal simplify As Boolean, ByRef ErrCode As UNICAD_ADD_DOCUMENT_ERRORS) As Integer
            ' Returns -1 and leaves ErrCode as the caller passed it.
            Return -1
        End Function


        ''' <summary>
        ''' Same as the overload without sColorFolder: -1, with ErrCode unchanged.
        ''' </summary>
        Public Overridable Function pf_Place(ByVal co As String, ByVal Embed As Boolean, ByVal simplify As Boolean, ByVal sColorFolder As String, ByRef ErrCode As UNICAD_ADD_DOCUMENT_ERRORS) As Integer
            Return -1
        End Function

        Public Overridable Sub orgScanTemplate(ByRef clBackgrounds As Microsoft.VisualBasic.Collection)
        End Sub
        Public Overridable Function orgTranslateBackgroundName(ByVal clBackground As Microsoft.VisualBasic.Collection) As String
            Return ""
        End Function


        Public Overridable Sub orgCreateTextBoxes(ByVal clMainNames As Microsoft.VisualBasic.Collection, ByVal bUseArchive As Boolean, ByVal strOldVersion1 As String, ByVal strOldVersion2 As String, Optional ByVal Rows As Integer = 5, Optional ByVal clArchiveNames As Microsoft.VisualBasic.Collection = Nothing)
        End Sub

        Public Overridable Function ActiveDFTGetActBackgroundsNames() As Microsoft.VisualBasic.Collection
            Return New Microsoft.VisualBasic.Collection
        End Function
        Public Overridable Function ActiveDFTGetActWorkingsNames() As Microsoft.VisualBasic.Collection
            Return New Microsoft.VisualBasic.Collection
        End Function
        Public Overridable Function ActiveDFTGetSheetSetup(ByVal sWorkingName As String) As String
            Return ""
        End Function
        Public Overridable Sub InheritFileStatus(ByVal sPath As String)
        End Sub

#End Region
#Region " XI_extension"
        Public Overridable Function CAD_Get_Object() As Boolean
            Return False
        End Function
        Public Overridable Sub CAD_Create_Object()
        End Sub



        Public Overridable Sub cebChangeOccsNames(ByRef clPropsFolders As Microsoft.VisualBasic.Collection, ByRef clPropsNames As Microsoft.VisualBasic.Collection, ByRef clPropsProfiles As Microsoft.VisualBasic.Collection, ByVal StandardLevels As Short, ByVal Userlevels As Short, ByRef clStandardFolders As Microsoft.VisualBasic.Collection)
        End Sub

        Public Overridable Sub cebChangeOccName(ByVal pOccPath As StringCollection, ByRef clPropsFolders As Microsoft.VisualBasic.Collection, ByRef clPropsNames As Microsoft.VisualBasic.Collection, ByRef clPropsProfiles As Microsoft.VisualBasic.Collection, ByVal StandardLevels As Short, ByVal Userlevels As Short, ByRef clStandardFolders As Microsoft.VisualBasic.Collection, ByVal bAllSameOccs As Boolean)
        End Sub

        Public Overridable Sub cebGetAllProperties(ByRef clPropsSetsNames As Microsoft.VisualBasic.Collection, ByRef clPropertyNames As Microsoft.VisualBasic.Collection, ByRef clPropertyValues As Microsoft.VisualBasic.Collection, ByRef clPropTypes As Microsoft.VisualBasic.Collection)
        End Sub
        Public Overridable Function DocumentFullName(ByVal Index As Integer) As String
            Return ""
        End Function
#End Region

#Region " PH_XI_extension"
        ''' <summary>
        ''' Every parameter is ByVal. An override can report only through elements of arrays the
        ''' caller created, and the Double values it computes do not reach the caller.
        ''' </summary>
        Public Overridable Sub SelectSetComputePHProps(ByVal SelSetINdex As Integer, ByVal IndexModel As Integer, ByVal Density As Double, ByVal Accuracy As Double, ByVal Volume As Double, ByVal Area As Double, ByVal Mass As Double, ByVal CenterOfGravity As System.Array, ByVal CenterOfVolume As System.Array, ByVal GlobalMomentsofInertia As System.Array, ByVal PrincipalMomentsofInertia As System.Array, ByVal PrincipalAxes As System.Array, ByVal RadiiOfGyration As System.Array, ByVal RelativeAccuracyAchieved As Double, ByVal status As Integer)
        End Sub


        ''' <summary>
        ''' PrincipalMomentsofInertia is ByVal here, so results reach the caller only through
        ''' elements of the array the caller passed. Density and Accuracy are inputs only.
        ''' </summary>
        Public Overridable Sub ActDocComputePhProps(ByVal IndexModel As Integer, ByVal Density As Double, ByVal Accuracy As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity As Array, ByRef CenterOfVolume As Array, ByRef GlobalMomentsofInertia As Array, ByVal PrincipalMomentsofInertia As Array, ByRef PrincipalAxes As Array, ByRef RadiiOfGyration As Array, ByRef RelativeAccuracyAchieved As Double, ByRef Status As Integer)
        End Sub
        ''' <summary>
        ''' As in ActDocComputePhProps, PrincipalMomentsofInertia must arrive already sized, because
        ''' a replacement array cannot come back.
        ''' </summary>
        Public Overridable Sub ActDocGetPhProps(ByVal IndexModel As Integer, ByRef Density As Double, ByRef Accuracy As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity As Array, ByRef CenterOfVolume As Array, ByRef GlobalMomentsofInertia As Array, ByVal PrincipalMomentsofInertia As Array, ByRef PrincipalAxes As Array, ByRef RadiiOfGyration As Array, ByRef RelativeAccuracyAchieved As Double, ByRef Status As Integer)
        End Sub
        ''' <summary>
        ''' This short form returns only volume, area and mass. IndexModel defaults to 1, matching
        ''' the model numbering from 1 used by DocumentActivate.
        ''' </summary>
        Public Overridable Sub ActDocGetPhProps(ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, Optional ByVal IndexModel As Integer = 1)
        End Sub

        ''' <summary>
        ''' Unlike ActDocComputePhProps, PrincipalMomentsofInertia is ByRef here, so an override may
        ''' return a new array.
        ''' </summary>
        Public Overridable Sub ActDocComputePhPropsW(ByVal IndexWeldmentModel As Integer, ByVal Density As Double, ByVal Accuracy As Double, ByVal BeadDensity As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity As Array, ByRef CenterOfVolume As Array, ByRef GlobalMomentsofInertia As Array, ByRef PrincipalMomentsofInertia As Array, ByRef PrincipalAxes As Array, ByRef RadiiOfGyration As Array, ByRef RelativeAccuracyAchieved As Double, ByRef Status As Integer)
        End Sub
        Public Overridable Sub ActDocPutUserPhProps(ByVal Volume As Double, ByVal Area As Double, ByVal Mass As Double, ByVal CenterOfGravity As Array, ByVal CenterOfVolume As Array, ByVal GlobalMomentsofInertia As Array, ByVal PrincipalMomentsofInertia As Array, ByVal PrincipalAxes As Array, ByVal RadiiOfGyration As Array)
        End Sub
        ''' <summary>
        ''' Returns Nothing, not an empty Collection.
        ''' </summary>
        Public Overridable Function vuGetSheetFileNames() As Microsoft.VisualBasic.Collection
        End Function
#End Region

        ''' <summary>
        ''' The move goes straight to FileServer, and the CAD is not involved.
        ''' </summary>
        Public Overridable Sub im_Move_file(ByVal OldName As String, ByVal NewName As String)
            FileServer.Move(OldName, NewName)
        End Sub

        ''' <summary>
        ''' The copy goes straight to FileServer, and the CAD is not involved.
        ''' </summary>
        Public Overridable Sub im_Copy_file(ByVal OldName As String, ByVal NewName As String)
            FileServer.Copy(OldName, NewName, True)
        End Sub


        Public Overridable Function GetAll_PropertyNames() As Collection
            Dim col As New Microsoft.VisualBasic.Collection
            ' Microsoft.VisualBasic.Collection indexes from 1, so item i holds the Integer i. The
            ' items are numbers, not name strings.
            For i = 1 To 8

                col.Add(i)
            Next
            Return col

        End Function

        Public Overridable Function GetCAD_PropertyNames() As CAD_ID()
            Return {}

        End Function

        Public Shared Function GetCadName(ByVal cid As CAD_ID) As String
            Try
                ' The resource key is the enum member name. Any failure in the lookup returns that
                ' name instead. For a value outside the enum, ToString gives the number as text,
                ' so the fallback is never empty.
                Return LocalLRS.GetStr(cid.ToString())
            Catch
                Return cid.ToString()
            End Try

        End Function
        Public Shared Function GetCadName(ByVal cid As CAD_ID, ByVal lang As AlleVia.Common.Language) As String
            Try
                ' Same fallback as the one-argument overload, with the lookup made for lang.
                Return LocalLRS.GetMulStr(cid.ToString(), lang)
            Catch
                Return cid.ToString()

            End Try
        End Function

        Public Shared Function GetStdName(ByVal fid As FILE_ID) As String
            Try
                ' Same lookup and fallback as GetCadName, keyed by the FILE_ID member name.
                Return LocalLRS.GetStr(fid.ToString())
            Catch
                Return fid.ToString

            End Try
        End Function
        Public Shared Function GetStdName(ByVal fid As FILE_ID, ByVal lang As AlleVia.Common.Language) As String
            Try
                ' Same fallback as the one-argument overload, with the lookup made for lang.
                Return LocalLRS.GetMulStr(fid.ToString(), lang)
            Catch
                Return fid.ToString()
            End Try
        End Function
        Public Overridable Sub close_WriteAllProps(ByVal sPath As String, ByRef pm As I_PropMan, ByVal overwrite As Boolean)
        End Sub

        Public Overridable Sub WriteAllProps(sPath As String, ByRef pm As I_PropMan, ByVal overwrite As Boolean, ByVal SubOCC As Boolean)

        End Sub

        Public Overridable Function Is_Path_Open(ByVal sPath As String) As Boolean
            Return False
        End Function

        Public Overridable Function IsFOA(ByVal sPath As String) As Boolean
            Return False
        End Function

        Public Overridable Function IsFOP(ByVal sPath As String) As Boolean
            Return False
        End Function

#Region " "

        ''' <summary>
        ''' Identity mapping: the name is returned exactly as given.
        ''' </summary>
        Public Overridable Function g_TranslatePFactoryVariableName(ByVal sVarName As String) As String
            Return sVarName
        End Function
        'Funkcja zwraca listê zape³nion¹ indexami usuniêtych zmiennych (prosty ma³y przyk³ad listy u¿ywanej jako typu - List(Of Integer) )
        'PLACARD-2465
        Public Overridable Function g_SupressVariables(Path As String) As List(Of Integer)
            ' A new empty list of indexes on each call.
            Return New List(Of Integer)
        End Function

        ''' <summary>
        ''' Function set a variable value (s_VariableValueSet)
        ''' </summary>
        ''' <returns>True, if the variable has been located in .par/.prt. Otherwise, returns False</returns>
        ''' <remarks></remarks>
        Public Overridable Function g_VariableEdit(sName As String, sValue As String, sUnit As String, uc As UNIT_CLASS, Path As String) As Boolean
            ' The base never locates a variable and always returns False.
            Return False
        End Function
        Public Overridable Sub g_UpdateVariables(Path As String)
        End Sub

        Public Overridable Sub g_AddFamilyMember(sName As String, Path As String)

        End Sub

        Public Overridable Function g_ApplyMaterial(path As String, si As SMAPInfo, pm As I_PropMan) As Boolean

        End Function

        Public Overridable Function g_ApplyMaterials(PathAndMaterial As List(Of (sPath As String, sMaterialName As String, sMaterialTable As String))) As Boolean

        End Function

        ''' <summary>
        ''' Opens files in family table by the CAD
        ''' </summary>
        ''' <param name="path">Family table path </param>
        ''' <param name="OpenVisible">allows to set displaying opened files</param>
        Public Overridable Sub g_DocOpen(path As String, OpenVisible As Boolean)
        End Sub

        Public Overridable Sub g_Fit(path As String)
        End Sub

        Public Overridable Sub g_PutUserPhProps(Volume As Double, Area As Double, Mass As Double, CenterOfGravity() As Double, CenterOfVolume() As Double, GlobalMomentsofInertia() As Double, PrincipalMomentsofInertia() As Double, PrincipalAxes() As Double, RadiiOfGyration() As Double, path As String)
        End Sub

        Public Overridable Sub g_ComputePhProps(IndexModel As Integer, Density As Double, Accuracy As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity() As Double, ByRef CenterOfVolume() As Double, ByRef GlobalMomentsofInertia() As Double, ByRef PrincipalMomentsofInertia() As Double, ByRef PrincipalAxes() As Double, ByRef RadiiOfGyration() As Double, ByRef RelativeAccuracyAchieved As Double, ByRef Status As Integer, path As String)
        End Sub

        ''' <summary>
        ''' PrincipalMomentsofInertia is the only ByVal array, so an override can only write into
        ''' its existing elements.
        ''' </summary>
        Public Overridable Sub g_GetPhProps(IndexModel As Integer, ByRef Density As Double, ByRef Accuracy As Double, ByRef Volume As Double, ByRef Area As Double, ByRef Mass As Double, ByRef CenterOfGravity() As Double, ByRef CenterOfVolume() As Double, ByRef GlobalMomentsofInertia() As Double, ByVal PrincipalMomentsofInertia() As Double, ByRef PrincipalAxes() As Double, ByRef RadiiOfGyration() As Double, ByRef RelativeAccuracyAchieved As Double, ByRef Status As Integer, path As String)
        End Sub

        Public Overridable Sub g_SaveAs(path As String, newname As String, Optional preserveStatus As Boolean = True)
        End Sub

        Public Overridable Function ActDocModelLinkFileName(ByVal Index As Integer) As String
            Return ""
        End Function

        Public Overridable Function gen_IsFeatureOK(index As Integer, ByRef FeatureName As String, Path As String) As Boolean

        End Function

        Public Overridable Function gen_FeaturesCount(Path As String) As Integer

        End Function

        Public Overridable Function GetDocFeatureInfo(Path As String) As String
            Return ""
        End Function

        ''' <summary>
        ''' Returns True for any path and configuration name.
        ''' </summary>
        Public Overridable Function g_SingleConfigurationFile(path As String, configurationName As String) As Boolean
            Return True

        End Function

        Public Overridable Sub gen_SetThreadDesc(sName As String, sValue As String, Path As String)
        End Sub

        ''' <summary>
        ''' Returns Nothing, not an empty dictionary.
        ''' </summary>
        Public Overridable Function g_AutoThreader(Path As String) As Dictionary(Of String, String)
        End Function

        Public Overridable Sub g_SetFamilyMember(sname As String, Path As String)
        End Sub

        Public Overridable Sub g_SetLocale(ID As Long, Path As String)
        End Sub

#Region "Fit_3D"
        ''' <summary>
        ''' The getter returns False and the setter discards the value.
        ''' </summary>
        Public Overridable Property Visible() As Boolean
            Get
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property
        Public Overridable Sub Fit()
        End Sub
#End Region

#End Region

#Region " RM - ReviewMaster"
        ''' <summary>
        ''' Returns False, and Doc and GlogLnkCOll are not touched.
        ''' </summary>
        Public Overridable Function rvmGetMainLinks(ByVal Doc As I_LinkHolder, ByVal bRestartRM As Boolean, ByVal bAbsolutePath As Boolean, ByVal GlogLnkCOll As I_DocArray, Optional ByVal bDamagedLinksFound As Boolean = False, Optional ByVal bRelativeLinkCheck As Boolean = False) As Boolean
            Return False
        End Function

        Public Overridable Function rvmGetMainLinks(ByVal Doc As I_LinkHolder, Optional ByVal bDamagedLinksFound As Boolean = False, Optional ByVal bRelativeLinkCheck As Boolean = False) As Boolean
            Return False
        End Function


        Public Overridable Sub rvmSaveMainLinks(ByVal doc As I_LinkHolder)

        End Sub
        Public Overridable Sub rvmSaveLink(ByVal Doc As I_LinkHolder, ByVal iLink As Integer, ByVal oldLinkName As String)
        End Sub
#End Region

#Region " OCC "
        Public Overridable Sub ActDocRefresh()
        End Sub


        Public Overridable Sub ActDocUpdateModelLink(ByVal ModelLinkIndex As Integer)

        End Sub

        Public Overridable Sub ActDocUpdateBOM(ByVal BOM As Integer)
        End Sub
#End Region

#Region " Selection Objects "
        Public Overridable Sub SelectSetClear(ByVal index As Integer)
        End Sub

#End Region


#Region " HU "
        ''' <summary>
        ''' Returns -1 because the base has no selection.
        ''' </summary>
        Public Overridable Function pfaGetSelectSetOccIndex() As Integer
            Return -1
        End Function
        ''' <summary>
        ''' Returns Nothing, so callers must check before reading the collection.
        ''' </summary>
        Public Overridable Function pfaGetSelectSetOccPath() As Specialized.StringCollection
            Return Nothing
        End Function
#End Region

#Region " DA "
        Public Overridable Sub ActDocOccurrenceReplace(ByVal OccIndex As Integer, ByVal sNewOccFileName As String, ByVal bReplaceAll As Boolean, ByVal bColour As Boolean, ByRef err As Unicad.UNICAD_ADD_DOCUMENT_ERRORS)
        End Sub

        Public Overridable Sub ActDocOccurrenceReplace(ByVal sOccName As String, ByVal sNewOccFileName As String, ByVal bReplaceAll As Boolean, ByVal bColour As Boolean)
        End Sub

        Public Overridable Sub ActDocOccurrenceRecolour(ByVal OccIndex As Integer)
        End Sub

        Public Overridable Sub ActDocOccurrenceRecolour(ByVal sOccName As String)
        End Sub


        Public Overridable Sub g_AddVarDAS(sVariable As String, sName As String, Path As String)

        End Sub

        Public Overridable Sub g_AddVarDynamic(sVariable As String, sDAS As String, sName As String, sValue As String, Path As String)

        End Sub
#End Region

#Region "DO"
        Public Overridable Sub ActDocActualize()
        End Sub
        Public Overridable Sub ViewBackgroundSheets()
        End Sub


        Public Overridable Function ActiveDFTGetModelLinksPath() As List(Of String)
            Return New List(Of String)
        End Function

        Public Overridable Sub ActiveDFTActSectionSheetActivate(ByVal iSheet As Integer)
        End Sub

        Public Overridable Function OccFilename(ByVal index As Integer) As String
            Return ""
        End Function

        Public Overridable Function ActiveDFTActSectionSheetsCount() As Integer
            Return -1
        End Function
        Public Overridable Function ActiveDFTSheetsCount() As Integer
            Return -1
        End Function
        ''' <summary>
        ''' Returns -1 for any sheet index, like the other counts here.
        ''' </summary>
        Public Overridable Function ActiveDFTSheetDrawingViewsCount(ByVal SheetIndex As Integer) As Integer
            Return -1
        End Function
        ''' <summary>
        ''' The base reports every view as up to date, so no view is ever reported stale.
        ''' </summary>
        Public Overridable Function ActiveDFTSheetIsDrawingViewUpToDate(ByVal SheetIndex As Integer, ByVal DrawingViewIndex As Integer) As Boolean
            Return True
        End Function
        Public Overridable Function vuActiveSheetHasBackground(ByVal iSheet As Integer) As Boolean
            Return False
        End Function

        Public Overridable Sub ActiveDocPrint(ByVal strPrinter As String, ByVal iCopies As Integer, ByVal Scale As Integer, ByVal PrintRange As PrintRange, Optional iSheet As Integer = -1, Optional paperSize As Object = Nothing)
        End Sub

        Public Overridable Function vuActiveSheetBackgroundName(ByVal i As Integer) As String
            Return ""
        End Function
        Public Overridable Sub ActiveDFTSetSheetSetup(ByVal sWorkingSheet As String, ByVal sBackgroundSheet As String)
        End Sub

#End Region
#Region " Organize"
        Public Overridable Function pf_CanPlace(ByVal sPath As String, ByVal c As CAD_Doc_Type) As Boolean
            Return False
        End Function
        Public Overridable Function pf_CanReplace(ByVal sPath As String) As Boolean
            Return False
        End Function
        Public Overridable Function pf_CanGenerate() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Returns -1 for any index.
        ''' </summary>
        Public Overridable Function pf_SelectSetOccIndex(ByVal index As Short) As Integer
            Return -1
        End Function
        Public Overridable ReadOnly Property DefaultGenerateProperty As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overridable Sub CancelAction()

        End Sub
        Public Overridable Function IsPart(ByVal sPath As String) As Boolean
            Return False
        End Function

#End Region

        Public Overridable Sub g_UnsupressVariables(Path As String, indexes As List(Of Integer))
            'Do Nothing (Implemented only in Solidworks)
        End Sub
        Public Overridable Function g_AssignDocNumRev(ByRef docnum As String, ByRef revnum As String) As Boolean
            Return False
        End Function
    End Class

End Namespace
