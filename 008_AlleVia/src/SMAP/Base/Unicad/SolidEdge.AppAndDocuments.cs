/*
 * Wraps a Solid Edge application behind the class's CAD interface. It attaches to a running
 * instance or starts a new one through COM and keeps the handle in the shared oApp field.
 * Document, coordinate-system, camera and variable requests are then routed through that handle. A
 * connect or create call has to succeed first; until then the oApp-guarded methods return null,
 * false, empty strings or do nothing. The open, save and close calls save the application's
 * DisplayAlerts setting, set it from the caller's flag and restore it afterwards, and failures
 * inside methods are usually caught and turned into those same neutral results.
 */
using System;
using System.Windows.Forms;
using System.Linq;
using AlleVia.Common;
using AlleVia.Common.Streams;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using SolidEdge.Draft.Interop;
using SolidEdge.Assembly.Interop;
using System.Drawing;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using static AlleVia.SMAP.Base.FileServer;

namespace AlleVia.SMAP.Base.Unicad
{
    public partial class SolidEdge : ICAD, IDisposable
    {
        #region "Create/Connect/Disconnect/Release Application"
        /// <summary>
        /// Releases the COM handle, unhooks events and clears the field, so afterwards the
        /// oApp-guarded methods in the class do nothing until a connect or create call runs again.
        /// </summary>
        public void DisconnectCADApplication()
        {
            if (oApp != null)
            {
                General.ReleaseComObject(oApp, false);
            }
            disconnectEvents();
            oApp = null;
        }
        /// <summary>
        /// Reuses a live handle when it can and otherwise attaches to an instance that is already
        /// running; it never starts one. Returns true when connected; on failure it returns false
        /// and raises NoCADApplication only when ErrEvent is true.
        /// </summary>
        public bool ConnectToCADApplication(bool ErrEvent = true)
        {
            bool functionReturnValue = false;
            try
            {
                if (oApp != null)
                {
                    try
                    {                        
                        // Reading a property serves as a liveness probe: if the application
                        // process has gone away, the COM call throws and the catch below drops the
                        // stale handle so a fresh attach can follow.
                        bool b1 = oApp.Visible;
                        return true;
                    }
                    catch (Exception ex)
                    {
                        // Events are unhooked and the dead wrapper released before oApp is
                        // cleared, then execution falls through to GetObject.
                        disconnectEvents();
                        General.ReleaseComObject(oApp, false);
                        oApp = null;
                    }
                }
                // GetObject with a null path asks for the running instance registered under the
                // ProgID and throws when none is running, which lands in the outer catch. The
                // global:: prefix is required because inside this class the name SolidEdge refers
                // to the class itself, not to the interop namespace.
                oApp = (global::SolidEdge.Framework.Interop.Application)(Interaction.GetObject(null, "SolidEdge.Application")); //process instance
                if (oApp == null)
                {
                    functionReturnValue = false;
                    if (ErrEvent)
                    {
                        NoCADApplication?.Invoke();
                    }
                }
                else
                {
                    // Events are hooked only after a non-null handle has been stored.
                    ConnectEvents();
                    return true;
                }
            }
            catch (Exception ex)
            {
                functionReturnValue = false;
                if (ErrEvent)
                {
                    NoCADApplication?.Invoke();
                }
            }
            // Reached only on failure: both the null result and a thrown exception leave false
            // here.
            return functionReturnValue;
        }
        /// <summary>
        /// Adopts an application object supplied by the caller instead of looking one up. If the
        /// cast fails, the exception occurs before the assignment, so oApp keeps its previous value
        /// and false is returned; this path raises no NoCADApplication event.
        /// </summary>
        public bool ConnectToCADApplication(object oAppObject)
        {
            try
            {
                oApp = ((global::SolidEdge.Framework.Interop.Application)(oAppObject));
                ConnectEvents();
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        /// <summary>
        /// Starts a new application instance through CreateObject instead of attaching to a running
        /// one. Unlike ConnectToCADApplication there is no flag to suppress NoCADApplication: every
        /// failure, null or thrown, raises it and returns false.
        /// </summary>
        public bool CreateCADApplication(bool runAsProcess = false)
        {
            bool functionReturnValue = false;
            try
            {
                // before creating - ensure references to oApp are killed
                if (oApp != null)
                {
                    disconnectEvents();
                    General.ReleaseComObject(oApp, false);
                    oApp = null;
                }
                // CreateObject launches a new instance registered under the ProgID; if creation
                // throws, the catch below handles it.
                oApp = (global::SolidEdge.Framework.Interop.Application)(Interaction.CreateObject("SolidEdge.Application", ""));
                if (oApp == null)
                {
                    functionReturnValue = false;
                    NoCADApplication?.Invoke();
                }
                else
                {
                    ConnectEvents();
                    functionReturnValue = true;
                }

                
            }
            catch (Exception ex)
            {
                functionReturnValue = false;
                NoCADApplication?.Invoke();
            }
            return functionReturnValue;
        }
        /// <summary>
        /// Asks the application to quit, with DisplayAlerts taken from the caller's flag. Any
        /// exception is swallowed, so the caller gets no signal of failure.
        /// </summary>
        public void CloseCADApplication(bool bDisplayWarnings = false)
        {
            try
            {
                if (oApp != null)
                {
                    oApp.DisplayAlerts = bDisplayWarnings;
                    oApp.Quit();
                    // The field is cleared first; the General.Delay pause, forced collection and
                    // WaitForPendingFinalizers then give the runtime a chance to finalize
                    // remaining wrappers that still reference the quitting process.
                    oApp = null;
                    General.Delay(1000);
                    GC.Collect();
                    GC.WaitForPendingFinalizers();
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Brings the application forward; errors, including those from a dead process, are
        /// ignored.
        /// </summary>
        public void CADAppActivate()
        {
            try
            {
                if (oApp != null)
                {
                    oApp.Activate();
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Activates a document through late binding, so any document type exposing Activate works
        /// without a cast. DoEvents pumps the message queue so the activation is processed before
        /// true is returned; any failure, including a null or non-document argument, returns false.
        /// </summary>
        public bool TopLevelDocWindowActivate(object oDoc)
        {
            try
            {
                //activate the document late bound
                ((dynamic)oDoc).Activate();
                System.Windows.Forms.Application.DoEvents();
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
        #endregion

        #region "Object Methods"
        /// <summary>
        /// Gets the object's numeric type code from SEObjectFunctions and maps it to the UniCAD
        /// enum.
        /// </summary>
        public UNICAD_OBJECT_TYPE CADToUniCADObjectTypeConvertor(object oObject)
        {
            return locCADToUniCADObjectTypeConvertor(SEObjectFunctions.GetObjectType(oObject));
        }
        /// <summary>
        /// Second spelling of the method above that simply forwards to it, so both names behave
        /// identically.
        /// </summary>
        public UNICAD_OBJECT_TYPE CADToUnicadObjectTypeConvertor(object oObject)
        {
            return CADToUniCADObjectTypeConvertor(oObject);
        }
        /// <summary>
        /// Maps raw type codes into three UniCAD groups: four codes become OCCURRENCE, eight become
        /// FEATURE and one becomes UCOT_CS. Any other code yields uNOTVALID.
        /// </summary>
        private UNICAD_OBJECT_TYPE locCADToUniCADObjectTypeConvertor(int objType)
        {
            switch (objType)
            {
                case -1879909117:
                case -1879909116:
                case -1020639365:
                case -768828720:
                    return UNICAD_OBJECT_TYPE.OCCURRENCE;
                case -1871757644:
                case -848873917:
                case 462094706:
                case 462094710:
                case 462094714:
                case 462094718:
                case 462094722:
                case 462094738:
                    return UNICAD_OBJECT_TYPE.FEATURE;
                case 1189339109:
                    return UNICAD_OBJECT_TYPE.UCOT_CS;
            }
            return UNICAD_OBJECT_TYPE.uNOTVALID;
        }
        #endregion

        #region "Document Methods"
        /// <summary>
        /// Issues a fixed command number through StartCommand; without an application nothing
        /// happens, and errors are ignored.
        /// </summary>
        public void RefreshActiveDocumentWindow()
        {
            try
            {
                if (oApp != null)
                {
                    oApp.StartCommand((SolidEdgeCommandConstants)32876);
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Takes the first window of the active document, because the Windows collection is
        /// 1-based, and fits its view. The ActiveDocument check skips the call when no document is
        /// open, and any error is ignored.
        /// </summary>
        public void FitActiveDocumentWindow()
        {
            try
            {
                if (oApp != null && oApp.ActiveDocument != null)
                {
                    //activate the window and fit
                    Window oWin = (Window)((SolidEdgeDocument)oApp.ActiveDocument).Windows.Item(1);
                    oWin.View.Fit();
                    oWin = null;
                }
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Finds the open document whose path matches the given name and returns its COM object.
        /// Returns null when there is no application, no name, no open documents or no match. Both
        /// sides are compared as UNC paths with doubled backslashes collapsed and case ignored, and
        /// documents whose Path is empty are skipped.
        /// </summary>
        public object GetDocumentCOMObjectByFullName(string sDocFullName)
        {
            //document must be open in the app, we can't dig it out by sfp
            try
            {
                //make sure app is available
                if (oApp == null)
                {
                    return null;
                }
                //avoid rest if no doc passed
                if (string.IsNullOrEmpty(sDocFullName))
                {
                    return null;
                }
                //no open documents
                if (oApp.Documents.Count == 0)
                {
                    return null;
                }
                //make sure UNC path is in use
                try
                {
                    // If the UNC conversion throws, the name is compared exactly as passed.
                    sDocFullName = GetUNC(sDocFullName);
                }
                catch (Exception ex)
                {
                }
                //Avoid Wrong converting from UNC to sfp (SE converting to local sfp instead of UNC) and calling to GetObjectByFullName will throw exception
                //test active doc first
                try
                {
                    // The active document is tested before the loop, so the common case needs one
                    // comparison. Example: a caller's \\host\share\A.PAR and an active document
                    // converting to \\host\share\a.par both collapse to \host\share\... and match
                    // because case is ignored.
                    if (!string.IsNullOrEmpty(((SolidEdgeDocument)ActiveDocument).Path))
                    {
                        //UNC comparison
                        if (string.Compare(GetUNC(GetFileNameWithoutFamily(((SolidEdgeDocument)oApp.ActiveDocument).FullName)).Replace(@"\\", @"\"), sDocFullName.Replace(@"\\", @"\"), true) == 0)
                        {
                            return oApp.ActiveDocument;
                        }
                    }
                }
                catch (Exception ex)
                {
                }
                //not Active document -> Loop over other documents
                for (int i = oApp.Documents.Count; i >= 1; i += -1)
                {
                    // Documents are visited from Count down to 1 because the collection is
                    // 1-based; an exception while reading one document is caught here and only
                    // skips that document.
                    try
                    {
                        //UNC comparison
                        if (!string.IsNullOrEmpty(((SolidEdgeDocument)oApp.Documents.Item(i)).Path))
                        {
                            //UNC comparison
                            if (string.Compare(GetUNC(GetFileNameWithoutFamily(((SolidEdgeDocument)oApp.Documents.Item(i)).FullName)).Replace(@"\\", @"\"), sDocFullName.Replace(@"\\", @"\"), true) == 0)
                            {
                                return oApp.Documents.Item(i);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                    }
                }
            }
            catch (Exception ex)
            {
            }
            //none found
            return null;
        }
        /// <summary>
        /// These six window methods pass straight through to SEObjectFunctions without checking
        /// oApp or catching errors, so any exception there reaches the caller.
        /// </summary>
        public short GetDocumentWindowState(object oDoc)
        {
            return SEObjectFunctions.GetDocumentWindowState(oDoc);
        }
        public void SetDocumentWindowState(object oDoc, short State)
        {
            SEObjectFunctions.SetDocumentWindowState(oDoc, State);
        }
        public Size GetDocumentWindowSize(object oDoc)
        {
            return SEObjectFunctions.GetDocumentWindowSize(oDoc);
        }
        public void SetDocumentWindowSize(object oDoc, Size Size)
        {
            SEObjectFunctions.SetDocumentWindowSize(oDoc, Size);
        }
        public Point GetDocumentWindowPosition(object oDoc)
        {
            return SEObjectFunctions.GetDocumentWindowPosition(oDoc);
        }
        public void SetDocumentWindowPosition(object oDoc, Point Position)
        {
            SEObjectFunctions.SetDocumentWindowPosition(oDoc, Position);
        }
        /// <summary>
        /// Maps the UniCAD type to an application ProgID and adds a new document through the
        /// Documents collection. Types other than the four listed leave sARG_TYPE null, and it is
        /// passed on unchanged. Returns null without an application or when Add throws.
        /// </summary>
        public object CreateNewTopLevelDocument(UNICAD_OBJECT_TYPE DocType, string sTemplate = "")
        {
            string sARG_TYPE = null;
            try
            {
                if (oApp != null)
                {
                    switch (DocType)
                    {
                        case UNICAD_OBJECT_TYPE.uPART:
                            sARG_TYPE = "SolidEdge.PartDocument";
                            break;
                        case UNICAD_OBJECT_TYPE.uDRAFT:
                            sARG_TYPE = "SolidEdge.DraftDocument";
                            break;
                        case UNICAD_OBJECT_TYPE.UOT_ASSEMBLY:
                            sARG_TYPE = "SolidEdge.AssemblyDocument";
                            break;
                        case UNICAD_OBJECT_TYPE.uPART_SHEETMETAL:
                            sARG_TYPE = "SolidEdge.SheetMetalDocument";
                            break;
                        default:
                            break;
                    }
                    //this takes a template path +file name for SEED
                    if (sTemplate.Length == 0)
                    {
                        // An empty template becomes null, so Add is given null instead of an empty
                        // path. A null sTemplate makes the Length check throw, which is caught and
                        // returns null.
                        sTemplate = null;
                    }
                    return oApp.Documents.Add(sARG_TYPE, sTemplate);
                }
            }
            catch (Exception ex)
            {
            }
            return null;
        }
        /// <summary>
        /// Opens a file into the application's Documents collection with alerts suppressed, and
        /// restores the previous DisplayAlerts value when the open succeeds. Returns null when
        /// there is no application or the open throws.
        /// </summary>
        public object OpenTopLevelDocument(string FileName, bool OpenAsHidden = false, UNICAD_ADD_DOCUMENT_ERRORS ErrCode = UNICAD_ADD_DOCUMENT_ERRORS.NONE)
        {
            try
            {
                object oDoc = null;
                if (oApp != null)
                {
                    bool b1 = oApp.DisplayAlerts;
                    oApp.DisplayAlerts = false;
                    //this opens it adding it to oApp.Documents collection
                    if (OpenAsHidden || !this.oApp.Visible)
                    {
                        // The extra argument is passed whenever the caller asks for hidden opening
                        // or the application itself is not visible.
                        oDoc = oApp.Documents.Open(FileName, 8);
                    }
                    else
                    {
                        oDoc = oApp.Documents.Open(FileName);
                    }
                    oApp.DisplayAlerts = b1;
                }
                return oDoc;
            }
            catch (Exception ex)
            {
                // On failure DisplayAlerts is set to true, not to the value saved above.
                oApp.DisplayAlerts = true;
                return null;
            }
        }
        /// <summary>
        /// Starts an application command by its numeric id. Only COMException is caught, and it is
        /// written to the event log under the Unicad source; other exception types reach the
        /// caller.
        /// </summary>
        public void StartCommand(int Command)
        {
            try
            {
                if (oApp != null)
                { 
                    oApp.StartCommand((SolidEdgeCommandConstants)Command);
                }
            }
            catch (COMException ex)
            {
                SMAP.Base.EventLog.Log(ex.Message, SMAP.Base.EventLog.EventSource.Unicad, EventLogEntryType.Error, 1, 0);
            }
        }
        /// <summary>
        /// Both name getters return an empty string when no application is connected, without
        /// looking at oDoc.
        /// </summary>
        public string GetDocumentFullName(object oDoc)
        {
            if (oApp != null)
            {
                return SEObjectFunctions.GetObjectFullName(oDoc);
            }
            return "";
        }
        public string GetDocumentName(object oDoc)
        {
            if (oApp != null)
            {
                return SEObjectFunctions.GetObjectName(oDoc);
            }
            return "";
        }

        #endregion
        #region "General Document Methods"
        /// <summary>
        /// Saves the document that the argument resolves to through GetObjectDocument. The type
        /// tests are checked in order and the first match is saved. The finally block restores
        /// DisplayAlerts even when saving throws. bDisplayAlerts starts as true, so if reading the
        /// setting fails, alerts end up switched on.
        /// </summary>
        public bool SaveDocument(object oDoc, bool bWarnings)
        {
            bool bDisplayAlerts = true;
            try
            {
                if (oApp != null)
                {
                    // A forced collection runs before the save.
                    GC.Collect();
                    bDisplayAlerts = oApp.DisplayAlerts;
                    oApp.DisplayAlerts = bWarnings;
                    //get the document
                    object oMyDoc = SEObjectFunctions.GetObjectDocument(oDoc);
                    //
                    if (oMyDoc is AssemblyDocument)
                    {
                        ((AssemblyDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                    {
                        ((global::SolidEdge.Assembly.Interop.AssemblyDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is PartDocument)
                    {
                        ((PartDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.PartDocument)
                    {
                        ((global::SolidEdge.Part.Interop.PartDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is DraftDocument)
                    {
                        ((DraftDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is SheetMetalDocument)
                    {
                        ((SheetMetalDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.SheetMetalDocument)
                    {
                        ((global::SolidEdge.Part.Interop.SheetMetalDocument)oMyDoc).Save();
                    }
                    else if (oMyDoc is WeldmentDocument)
                    {
                        ((WeldmentDocument)oMyDoc).Save();
                    }
                    // True is returned when no exception occurred; the finally block restores the
                    // alert setting on the way out.
                    return true;

                }
            }
            catch (Exception ex)
            {
            }
            finally
            {
                if (oApp != null)
                {
                    oApp.DisplayAlerts = bDisplayAlerts;
                }
            }
            return false;
        }
        /// <summary>
        /// Follows the same flow as SaveDocument but calls SaveCopyAs with sName on the resolved
        /// document. This variant also waits for pending finalizers after the forced collection.
        /// </summary>
        public bool SaveCopyAs(object oDoc, string sName, bool bWarnings)
        {
            bool bDisplayAlerts = true;
            try
            {
                if (oApp != null)
                {
                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    bDisplayAlerts = oApp.DisplayAlerts;
                    oApp.DisplayAlerts = bWarnings;
                    //get the document
                    object oMyDoc = SEObjectFunctions.GetObjectDocument(oDoc);
                    //
                    if (oMyDoc is AssemblyDocument)
                    {
                        ((AssemblyDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                    {
                        ((global::SolidEdge.Assembly.Interop.AssemblyDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is PartDocument)
                    {
                        ((PartDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.PartDocument)
                    {
                        ((global::SolidEdge.Part.Interop.PartDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is DraftDocument)
                    {
                        ((DraftDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is SheetMetalDocument)
                    {
                        ((SheetMetalDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.SheetMetalDocument)
                    {
                        ((global::SolidEdge.Part.Interop.SheetMetalDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    else if (oMyDoc is WeldmentDocument)
                    {
                        ((WeldmentDocument)oMyDoc).SaveCopyAs(sName);
                    }
                    return true;

                }
            }
            catch (Exception ex)
            {
            }
            finally
            {
                if (oApp != null)
                {
                    oApp.DisplayAlerts = bDisplayAlerts;
                }
            }
            return false;
        }
        /// <summary>
        /// Saves the active document through SEObjectFunctions.ActDocSave, passing bUseStartCommand
        /// on, and returns its result. False is returned when there is no application or an
        /// exception occurs.
        /// </summary>
        public bool SaveActiveDocument(bool bWarnings, bool bUseStartCommand = true)
        {
            bool bSaved = false;
            try
            {
                if (oApp != null)
                {
                    GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    bool bDisplayAlerts = oApp.DisplayAlerts;
                    oApp.DisplayAlerts = bWarnings;
                    bSaved = SEObjectFunctions.ActDocSave(oApp, bUseStartCommand);
                    oApp.DisplayAlerts = bDisplayAlerts;
                }
            }
            catch (Exception ex)
            {
            }
            return bSaved;
        }
        /// <summary>
        /// Follows the same flow as SaveDocument but calls SaveAs with sName. Type.Missing fills
        /// the eight remaining optional COM parameters, so the application uses its own defaults
        /// for them.
        /// </summary>
        public bool SaveDocumentAs(object oDoc, string sName, bool bWarnings)
        {
            bool bDisplayAlerts = true;
            try
            {
                if (oApp != null)
                {
                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    bDisplayAlerts = oApp.DisplayAlerts;
                    oApp.DisplayAlerts = bWarnings;
                    //get the document
                    object oMyDoc = SEObjectFunctions.GetObjectDocument(oDoc);
                    //
                    if (oMyDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                    {
                        ((global::SolidEdge.Assembly.Interop.AssemblyDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Assembly.Interop.AssemblyDocument)
                    {
                        ((global::SolidEdge.Assembly.Interop.AssemblyDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.PartDocument)
                    {
                        ((global::SolidEdge.Part.Interop.PartDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.PartDocument)
                    {
                        ((global::SolidEdge.Part.Interop.PartDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Draft.Interop.DraftDocument)
                    {
                        ((global::SolidEdge.Draft.Interop.DraftDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.SheetMetalDocument)
                    {
                        ((global::SolidEdge.Part.Interop.SheetMetalDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.SheetMetalDocument)
                    {
                        ((global::SolidEdge.Part.Interop.SheetMetalDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.WeldmentDocument)
                    {
                        ((global::SolidEdge.Part.Interop.WeldmentDocument)oMyDoc).SaveAs(sName, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing); //saves
                    }
                    return true;
                }
            }
            catch (Exception ex)
            {
            }
            finally
            {
                if (oApp != null)
                {
                    oApp.DisplayAlerts = bDisplayAlerts;
                }
            }
            return false;
        }
        /// <summary>
        /// Closes a document with or without saving under the caller's alert setting, then releases
        /// the COM object that was passed in. The collections before and after give the runtime a
        /// chance to finalize wrappers for the closed document. Errors are swallowed, so the caller
        /// cannot tell whether the close succeeded.
        /// </summary>
        public void CloseTopLevelDocument(object oDoc, bool bWarnings = true, bool bSaveChanges = false)
        {
            try
            {
                if (oApp != null)
                {
                    bool bDisplayAlerts = oApp.DisplayAlerts;
                    oApp.DisplayAlerts = bWarnings;
                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)(oDoc)).Close(bSaveChanges);
                    oApp.DisplayAlerts = bDisplayAlerts;
                    General.ReleaseComObject(oDoc, true);
                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                }
            }
            catch (Exception ex)
            {
            }
        }
        #endregion
        #region "UCS Methods"
        /// <summary>
        /// Sets position and rotation of one coordinate system, chosen by a 1-based Index or, when
        /// Index is zero or negative, by looking up sName. Example: Index 0 with a name the lookup
        /// resolves to 3 reorients Item(3). Returns false when oDoc is null, no positive index is
        /// found or an exception occurs.
        /// </summary>
        public bool SetGeomCSCoordinates(object oDoc, string sName, int Index, double X, double Y, double Z, double RX, double RY, double RZ)
        {
            bool bFound = false;
            bFound = false;
            try
            {
                if (oDoc != null)
                {
                    if (Index <= 0)
                    {
                        Index = GetGeomCSIndexByName(oDoc, sName);
                    }
                    if (Index > 0)
                    {
                        // The collection is fetched twice, once for the type test and once for the
                        // call.
                        if (SEObjectFunctions.GetDocumentCoordinateSystems(oDoc) is global::SolidEdge.Part.Interop.CoordinateSystems)
                        {
                            ((global::SolidEdge.Part.Interop.CoordinateSystems)(SEObjectFunctions.GetDocumentCoordinateSystems(oDoc))).Item(Index).SetOrientation(X, Y, Z, RX, RY, RZ);
                        }
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
            }
            return bFound;
        }
        /// <summary>
        /// Adds a coordinate system, names it and returns its 1-based index. Returns -1 when oDoc
        /// is null, the document yields no Part coordinate-system collection, or an exception
        /// occurs.
        /// </summary>
        public int CreateGeomCS(object oDoc, string sName, double X, double Y, double Z, double RX, double RY, double RZ)
        {
            int iNewCSIndex = 0;
            object oMyDoc = null;
            iNewCSIndex = -1;
            try
            {
                if (oDoc != null)
                {
                    oMyDoc = SEObjectFunctions.GetDocumentCoordinateSystems(oDoc);
                    if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                    {
                        ((global::SolidEdge.Part.Interop.CoordinateSystem)(((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Add(X, Y, Z, RX, RY, RZ))).Name = sName;
                        // The new index is read as Count after Add, which relies on Add appending
                        // at the end: with two existing entries, Add makes Count 3 and 3 is
                        // returned.
                        iNewCSIndex = ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Count;
                    }
                    else if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                    {
                        ((global::SolidEdge.Part.Interop.CoordinateSystem)(((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Add(X, Y, Z, RX, RY, RZ))).Name = sName;
                        iNewCSIndex = ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Count;

                    }

                }
            }
            catch (Exception ex)
            {

            }
            return iNewCSIndex;
        }
        /// <summary>
        /// Deletes one coordinate system chosen the same way as in SetGeomCSCoordinates: by a
        /// positive Index, or else by name. Returns false when oDoc is null, no positive index is
        /// found or the delete throws.
        /// </summary>
        public bool DeleteGeomCS(object oDoc, string sName, int Index)
        {
            bool bFound = false;
            bFound = false;
            try
            {
                if (oDoc != null)
                {
                    if (Index <= 0)
                    {
                        Index = GetGeomCSIndexByName(oDoc, sName);
                    }
                    if (Index > 0)
                    {
                        // The collection is resolved only after a positive index is known.
                        object oMyDoc = SEObjectFunctions.GetDocumentCoordinateSystems(oDoc);
                        if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                        {
                            ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Delete();
                        }
                        else if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                        {
                            ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Delete();
                        }
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
            }
            return bFound;
        }
        /// <summary>
        /// Returns the Name of a coordinate-system object, or an empty string for other objects and
        /// on any error.
        /// </summary>
        public string GetGeomCSName(object oCSObject)
        {
            try
            {
                if (oCSObject is global::SolidEdge.Part.Interop.CoordinateSystem)
                {
                    return ((global::SolidEdge.Part.Interop.CoordinateSystem)(oCSObject)).Name;

                }
                else if (oCSObject is global::SolidEdge.Part.Interop.CoordinateSystems)
                {
                    return ((global::SolidEdge.Part.Interop.CoordinateSystem)(oCSObject)).Name;

                }
            }
            catch (Exception ex)
            {
            }
            return "";
        }
        /// <summary>
        /// Reads the Visible flag of the entry at Index. There is no name lookup here, so Index
        /// must already be a valid 1-based position. Errors and documents without a Part
        /// coordinate-system collection return false, which looks the same as a hidden entry.
        /// </summary>
        public bool GetGeomCSVisibility(object oParentDoc, int Index)
        {
            try
            {
                object oMyDoc = SEObjectFunctions.GetDocumentCoordinateSystems(oParentDoc);
                if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                {
                    return ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Visible;
                }
                else if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                {
                    return ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Visible;
                }
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        /// <summary>
        /// Sets Visible and returns false on any error.
        /// </summary>
        public bool SetGeomCSVisibility(object oParentDoc, int Index, bool Value)
        {
            try
            {
                object oMyDoc = SEObjectFunctions.GetDocumentCoordinateSystems(oParentDoc);
                if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                {
                    ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Visible = Value;
                    // Reading the flag back after the assignment reports whether the application
                    // actually took the value.
                    return (((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Visible == Value);
                }
                else if (oMyDoc is global::SolidEdge.Part.Interop.CoordinateSystems)
                {
                    ((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Visible = Value;
                    return (((global::SolidEdge.Part.Interop.CoordinateSystems)(oMyDoc)).Item(Index).Visible == Value);
                }
                return true;
            }
            catch (Exception ex)
            {
            }
            return false;
        }
        #endregion
        #region "Camera Methods"
        /// <summary>
        /// Copies the active window's camera into the eleven ref arguments through View.GetCamera.
        /// There is no try/catch, so a missing active window or a COM error reaches the caller;
        /// false is returned only when no application is connected.
        /// </summary>
        public bool GetCamera(ref double xE, ref double yE, ref double zE, ref double xT, ref double yT, ref double zT, ref double UpX, ref double UpY, ref double UpZ, ref bool bPerspective, ref double Scale)
        {
            if (oApp != null)
            {
                Window oWin = (global::SolidEdge.Framework.Interop.Window)(this.oApp.ActiveWindow);
                oWin.View.GetCamera(ref xE, ref yE, ref zE, ref xT, ref yT, ref zT, ref UpX, ref UpY, ref UpZ, ref bPerspective, ref Scale);
                return true;
            }
            return false;
        }
        /// <summary>
        /// Applies the eleven camera values to the active window's view, with the same failure
        /// behaviour as GetCamera.
        /// </summary>
        public bool SetCamera(double xE, double yE, double zE, double xT, double yT, double zT, double UpX, double UpY, double UpZ, bool bPerspective, double Scale)
        {
            if (oApp != null)
            {
                global::SolidEdge.Framework.Interop.Window oWin = (global::SolidEdge.Framework.Interop.Window)(this.oApp.ActiveWindow);
                oWin.View.SetCamera(xE, yE, zE, xT, yT, zT, UpX, UpY, UpZ, bPerspective, Scale);
                return true;
            }
            return false;
        }
        #endregion

        #region "Misc Methods"
        /// <summary>
        /// Maps the application's document type constant to the UniCAD type; the Sync constants
        /// fold into the same UniCAD type as their plain counterparts. A null document, an unlisted
        /// constant or an error gives uNOTVALID.
        /// </summary>
        public UNICAD_OBJECT_TYPE GetDocumentType(object oDoc)
        {
            try
            {
                if (oDoc != null)
                {
                    switch (SEObjectFunctions.GetDocumentType(oDoc))
                    {
                        case DocumentTypeConstants.igAssemblyDocument:
                        case DocumentTypeConstants.igSyncAssemblyDocument:
                            return UNICAD_OBJECT_TYPE.UOT_ASSEMBLY;
                        case DocumentTypeConstants.igPartDocument:
                        case DocumentTypeConstants.igSyncPartDocument:
                            return UNICAD_OBJECT_TYPE.uPART;
                        case DocumentTypeConstants.igDraftDocument:
                            return UNICAD_OBJECT_TYPE.uDRAFT;
                        case DocumentTypeConstants.igSheetMetalDocument:
                        case DocumentTypeConstants.igSyncSheetMetalDocument:
                            return UNICAD_OBJECT_TYPE.uPART_SHEETMETAL;
                        case DocumentTypeConstants.igWeldmentDocument:
                            return UNICAD_OBJECT_TYPE.uPART_WELDMENT;
                        case DocumentTypeConstants.igWeldmentAssemblyDocument:
                            return UNICAD_OBJECT_TYPE.uASSEMBLY_WELDMENT;
                    }
                }
            }
            catch (Exception ex)
            {
            }
            return UNICAD_OBJECT_TYPE.uNOTVALID;
        }
        /// <summary>
        /// Classifies a file by its extension alone, without opening it. No extension maps to
        /// uASSEMBLY_WELDMENT, unlike the object overload, and unknown extensions or any exception
        /// give uNOTVALID.
        /// </summary>
        public UNICAD_OBJECT_TYPE GetDocumentType(string sDocFullName)
        {
            string sQuickType = null;
            try
            {
                // A leading dot is stripped and the rest upper-cased, so ".par", "par" and ".PAR"
                // all become "PAR" and give uPART.
                sQuickType = GetExtensionName(sDocFullName).TrimStart('.').ToUpper();

                switch (sQuickType)
                {
                    case "ASM":
                        return UNICAD_OBJECT_TYPE.UOT_ASSEMBLY;

                    case "PAR":
                        return UNICAD_OBJECT_TYPE.uPART;

                    case "DFT":
                        return UNICAD_OBJECT_TYPE.uDRAFT;

                    case "PSM":
                        return UNICAD_OBJECT_TYPE.uPART_SHEETMETAL;

                    case "PWD":
                        return UNICAD_OBJECT_TYPE.uPART_WELDMENT;
                }

            }
            catch (Exception ex)
            {
            }
            return UNICAD_OBJECT_TYPE.uNOTVALID;
        }

        /// <summary>
        /// Passes straight through, so errors reach the caller; the setter below swallows them
        /// instead.
        /// </summary>
        public bool GetDocumentDirtyState(object oDoc)
        {
            return SEObjectFunctions.GetObjectDirty(oDoc);
        }
        public void SetDocumentDirtyState(object oDoc, bool Value)
        {
            try
            {
                SEObjectFunctions.SetObjectDirty(oDoc, Value);
            }
            catch (Exception ex)
            {
            }
        }
        /// <summary>
        /// Resolves the named variable through the document's Variables.Translate and copies its
        /// stored value, formula, exposed name and unit class into a new CADVariable. It then adds
        /// a display value and unit, plus the application's own value text with units. Any failure,
        /// including a name Translate cannot resolve or a result that is not a variable, returns
        /// null.
        /// </summary>
        public CADVariable GetVariable(object oDoc, string sName)
        {
            variable oVar = null;
            try
            {
                oVar = (variable)SEObjectFunctions.GetDocumentVariables(oDoc).Translate(sName);
                // UnitClass comes from locGetUnitClassByUnitsType and drives the display
                // conversion below.
                CADVariable oResult = new CADVariable() { Value = oVar.Value, Formula = oVar.Formula, ExposeName = oVar.ExposeName, UnitClass = (int)locGetUnitClassByUnitsType(oVar.UnitsType) };
                //convert the stored value into the value shown to the user
                double dDisplayValue = 0;
                string sDisplayUnit = "";
                ConvertVariableValueToDisplayValue(oResult.UnitClass, oResult.Value, ref dDisplayValue, ref sDisplayUnit);
                string sValueWithUnit;
                // GetValue supplies the value already formatted with units by the application,
                // kept alongside the converted display value.
                oVar.GetValue(out sValueWithUnit);
                oResult.ActualDisplayUnit = sDisplayUnit;
                oResult.ActualDisplayValue = dDisplayValue;
                oResult.ActualDisplayValueWithUnit = sValueWithUnit;
                return oResult;
            }
            catch
            {
                return null;
            }
        }
        public bool SetVariable(object oDoc, string VariableName, string sValue, string sUnit)
        {
            // The unit text is converted before editing. When the local language is Chinese but
            // the CAD installation is not, the unit is translated back from the local language;
            // otherwise it is translated into the installation's language. These calls sit outside
            // the try blocks, so their exceptions reach the caller.
            if (CADAppInstallLanguge != Language.zh_cn && LocalLRS.Lang == Language.zh_cn)
            {
                sUnit = UnitMan.TranslateUnitBack(sUnit, LocalLRS.Lang);
            }
            else
            {
                sUnit = UnitMan.TranslateUnit(sUnit, this.CADAppInstallLanguge);
            }
            // Without a Variables collection the method returns false without editing.
            Variables vars = SEObjectFunctions.GetDocumentVariables(oDoc);
            if (vars != null)
            {
                // The first attempt sends value and unit joined by a space; sValue "25" and sUnit
                // "mm" give "25 mm".
                try
                {
                    //the set method withOUT units errors out for variables that have units
                    vars.Edit(VariableName, sValue + " " + sUnit);
                }
                catch (Exception ex)
                {
                    // If that throws, the value is retried alone, with null sent as an empty
                    // string. False is returned only when both attempts throw.
                    try
                    {
                        //try 2nd for relationship mismatch errors                            
                        vars.Edit(VariableName, sValue == null ? "" : sValue);
                    }
                    catch
                    {
                        return false;
                    }
                }

                //return true as if no error it worked
                return true;
            }
            return false;
        }
        #endregion
    }
}
