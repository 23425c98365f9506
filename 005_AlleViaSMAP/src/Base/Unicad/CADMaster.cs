/*
 * Wraps a single CAD-specific slave object (ICAD), chosen from the CADType setting, behind one
 * CAD-neutral facade. Construction runs CreateSlave, which builds the slave and registers the
 * message filter unless the CAD is SolidWorks; most properties and methods then forward straight
 * to the slave. Assigning xCADSlave hooks document-close and lost-application events, and setting
 * CADAppEventsHandling to true hooks nine more slave events, which are re-raised as public events
 * after their COM documents are turned into wrappers by GetTopLevelDocument. The Documents
 * hashtable caches those wrappers by COM object: GetTopLevelDocument fills it, a slave document
 * close removes entries, and creating or closing the CAD application replaces it. Dispose releases
 * the slave, revokes the message filter and disposes the static resolver.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AlleVia.SMAP.Base;
using AlleVia.Common.Streams;
using static AlleVia.SMAP.Base.PDMCad;
using AlleVia.SMAP.Base.Streams;
using System.Xml;
using Strings = Microsoft.VisualBasic.Strings;
using AlleVia.SMAP.Base.DotNetMessageFilter;


namespace AlleVia.SMAP.Base.Unicad
{
    public class CADMaster : IDisposable
    {
        /// <summary>
        /// We need the static constructor to be here.
        /// When you operate only with base API without all specific CAD API's - app will
        /// dead here with an exception like this:
        /// "Solidworks.Interop.sldworks.dll could not be found, or one of its dependencies."
        /// </summary>
        static CADMaster()
        {
            libResolver = new NativeResolver();
        }

        /// <summary>
        /// CreateSlave throws if the configured CAD cannot be started or its type cannot be read,
        /// so a failed construction surfaces as that exception and no object is returned.
        /// </summary>
        public CADMaster()
        {
            //Create the CSASM_DocSlave
            //  It is the instance that is connected to the CAD API
            CreateSlave();
        }

        /// <summary>
        /// Static, so a single resolver is shared by every CADMaster in the process; it is created
        /// by the static constructor before the first instance exists or any static member is used.
        /// </summary>
        private static NativeResolver libResolver;

        protected void CreateSlave()
        {
            // Error code: 0 means no failure, 1 means creating the slave for the chosen CAD threw,
            // and 2 means reading or casting the CADType setting threw; each inner catch keeps the
            // failure local so code 1 and code 2 can be told apart.
            int ierr = 0;
            CAD_TYPE ct = CAD_TYPE.UCCT_EMPTY;
            try
            {
                // If reading or casting the setting throws, the outer catch sets code 2, and ct
                // keeps UCCT_EMPTY.
                ct = (CAD_TYPE)BaseSettings.CADType;
                // A type with no case here, such as UCCT_EMPTY, creates no slave and raises no
                // error, so xCADSlave stays null and every forwarding member that uses it will
                // fail later.
                switch (ct)
                {
                    case CAD_TYPE.UCCT_SOLIDEDGE:
                        try
                        {
                            // For example, a setting equal to UCCT_SOLIDEDGE takes this branch;
                            // the slave is assigned through the xCADSlave property, which wires up
                            // its close and lost-application events.
                            createSEInstnce();
                        }
                        catch (Exception)
                        {
                            ierr = 1;
                        }
                        break;
                    case CAD_TYPE.UCCT_SOLIDWORKS:
                        try
                        {
                            // createSWXInstance throws NotSupportedException, which is caught here
                            // and turned into code 1 and the general CAD-master error below.
                            createSWXInstance();
                        }
                        catch (Exception)
                        {
                            ierr = 1;
                        }
                        break;
                    case CAD_TYPE.CAD_INVENTOR:
                        try
                        {
                            createINInstance();
                        }
                        catch (Exception)
                        {
                            ierr = 1;
                        }
                        break;
                }
            }
            catch (Exception)
            {
                ierr = 2;
            }

            // Exceptions are raised only after both try blocks have finished, so the caller gets
            // one of two fixed messages instead of the inner exception; code 1 uses the text
            // looked up under the key "LP.ErrBADCadMaster".
            switch (ierr)
            {
                case 1:
                    throw new Exception(LocalLRS.GetStr("LP.ErrBADCadMaster"));
                case 2:
                    throw new Exception("Cannot find any CAD in system Registry.");
            }

            // The filter is registered for every other type, including UCCT_EMPTY with no slave; a
            // SolidWorks slave that was created successfully skips it.
            if (ct != CAD_TYPE.UCCT_SOLIDWORKS)
            {
                MessageFilter.Register();
            }
        }

        protected void createSEInstnce()
        {
            // Assigning through the property rather than the backing field means the setter
            // detaches any earlier slave and subscribes the handlers for the new one.
            xCADSlave = SolidEdge.Instance;
        }

        protected void createSWXInstance()
        {
            // The SolidWorks slave is not part of this build.
            throw new NotSupportedException("SolidWorks");
        }

        protected void createINInstance()
        {
            // The Inventor slave is not part of this build.
            throw new NotSupportedException("Inventor");
        }

        #region "Implements IDisposable"

        public void Dispose()
        {
            // The public entry always passes true, so the cached wrappers are released as well as
            // the slave.
            Dispose(true);
        }

        protected void Dispose(bool disposing)
        {
            // Only the field is cleared; the wrapper objects themselves are not disposed here.
            if (disposing)
            {
                // Free other state (managed objects).
                xDocuments = null;
            }

            // The slave is released whether or not managed state was freed, and a null slave, left
            // when no CAD type matched, is skipped.
            if (xCADSlave != null)
            {
                xCADSlave.Dispose();
            }

            // The revoke runs even when no filter was registered, as for SolidWorks.
            MessageFilter.Revoke();
            // Because the resolver is static, this disposes the instance shared by all CADMaster
            // objects, not one owned by this instance.
            if (libResolver != null)
                libResolver.Dispose();
        }

        #endregion

        #region "EVENTS predeclaration"
        public delegate void MouseDownInCADEventHandler(int Button, int Shift, double X, double Y, double Z, long KeyPointType, CADObjectBase SelObject);

        public delegate void MouseUpInCADEventHandler(int Button, int Shift, double X, double Y, double Z, long KeyPointType, CADObjectBase SelObject);

        public delegate void MouseMoveInCADEventHandler(int Button, int Shift, double X, double Y, double Z);

        public delegate void KeyUpInCADEventHandler(ref short KeyCode, short Shift);

        public delegate void KeyDownInCADEventHandler(ref short KeyCode, short Shift);

        public delegate void KeyPressInCADEventHandler(ref short KeyAscii);

        public delegate void NoCADApplicationEventHandler();

        /// <summary>
        /// Carries the affected CAD object to the AfterPlace, AfterDelete and AfterReplace
        /// handlers.
        /// </summary>
        public class ObjectChangeEventArgs : EventArgs
        {
            public CADObjectBase Object;

            public ObjectChangeEventArgs(CADObjectBase ChangedObject)
            {
                Object = ChangedObject;
            }
        }

        public delegate void AfterPlaceEventHandler(object Sender, ObjectChangeEventArgs e);

        public delegate void AfterDeleteEventHandler(object Sender, ObjectChangeEventArgs e);

        public delegate void AfterReplaceEventHandler(object Sender, ObjectChangeEventArgs e);

        public delegate void AfterActiveDocumentChangeEventHandler(object Sender, CADDocumentBase Document);

        public delegate void AfterCommandRunEventHandler(object Sender, int CommandID);

        public delegate void AfterEnvironmentActivateEventHandler(object Sender, UNICAD_ENVIRONMENTS Environment);

        public delegate void AfterDocumentSaveEventHandler(object Sender, CADDocumentBase Document);

        public delegate void AfterNewDocumentOpenEventHandler(object Sender, CADDocumentBase Document);

        public delegate void BeforeDocumentCloseEventHandler(object Sender, CADDocumentBase Document);

        public delegate void BeforeDocumentSaveEventHandler(object Sender, CADDocumentBase Document);

        public delegate void BeforeApplicationQuitEventHandler(object Sender);

        public delegate void BeforeWindowDeactivateEventHandler(object Sender, object oWindow);

        public delegate void BeforeEnvironmentDeactivateEventHandler(object Sender, UNICAD_ENVIRONMENTS Environment);

        public delegate void ApplicationWindowStateChangedEventHandler(int hWnd, short WinState);

        public delegate void BeforeCommandRunEventHandler(object Sender, int CommandID);
        #endregion

        #region "PRIVATE AND PROTECTED member variables"
        /// <summary>
        /// Cache of top-level document wrappers: keys are the CAD's COM document objects and values
        /// are CADDocumentBase wrappers; it is replaced with a fresh table in CreateCADApplication
        /// and CloseCADApplication.
        /// </summary>
        protected System.Collections.Hashtable xDocuments = new System.Collections.Hashtable();
        /// <summary>
        /// Backing field for xCADSlave; write it only through that property so event subscriptions
        /// stay paired with the current slave.
        /// </summary>
        private ICAD withEventsField_xCADSlave;
        #endregion
        #region "Events calls"

        /// <summary>
        /// OnPlace, OnDelete and OnReplace are public so other code can raise the object-change
        /// events; each one checks for subscribers first, because raising an event with no handlers
        /// would throw.
        /// </summary>
        public void OnPlace(CADObjectBase Object)
        {
            if (AfterPlace != null)
                AfterPlace(this, new ObjectChangeEventArgs(Object));
        }

        public void OnDelete(CADObjectBase Object)
        {
            if (AfterDelete != null)
                AfterDelete(this, new ObjectChangeEventArgs(Object));
        }

        public void OnReplace(CADObjectBase Object)
        {
            if (AfterReplace != null)
            {
                AfterReplace(this, new ObjectChangeEventArgs(Object));
            }
        }


        private void BeforeApplicationQuitHandler()
        {
            if (BeforeApplicationQuit != null)
                BeforeApplicationQuit(this);
        }

        /// <summary>
        /// The COM document from the slave is resolved through GetTopLevelDocument, so a newly
        /// opened document is wrapped and added to Documents here if it is not cached yet;
        /// subscribers get null when resolution fails.
        /// </summary>
        private void AfterNewDocumentOpenHandler(object COMDocument)
        {

            if (AfterNewDocumentOpen != null)
                AfterNewDocumentOpen(this, GetTopLevelDocument(COMDocument));
        }

        /// <summary>
        /// Dropping the cached wrapper when the CAD closes a document means a later
        /// GetTopLevelDocument for the same COM object builds a fresh wrapper instead of returning
        /// the stale one.
        /// </summary>
        private void xCADSlave_BeforeDocumentClose(object Document)
        {
            if ((Document != null) && Documents.ContainsKey(Document))
            {
                Documents.Remove(Document);
            }
        }
        private void xCADSlave_NoCADApplication()
        {
            if (NoCADApplication != null)
                NoCADApplication();
        }

        /// <summary>
        /// The save and active-document handlers below follow the same pattern: map the COM
        /// document to its cached or newly created wrapper, then forward it with this master as the
        /// sender.
        /// </summary>
        private void AfterActDocChangedHandler(object COMDocument)
        {
            if (AfterActiveDocumentChange != null)
                AfterActiveDocumentChange(this, GetTopLevelDocument(COMDocument));
        }

        private void AfterDocSaveHandler(object COMDocument)
        {
            if (AfterDocumentSave != null)
                AfterDocumentSave(this, GetTopLevelDocument(COMDocument));
        }

        private void BeforeDocSaveHandler(object COMDocument)
        {
            if (BeforeDocumentSave != null)
                BeforeDocumentSave(this, GetTopLevelDocument(COMDocument));
        }

        private void BeforeCommandRunHandler(int CommandID)
        {
            if (BeforeCommandRun != null)
                BeforeCommandRun(this, CommandID);
        }

        private void AfterCommandRunHandler(int CommandID)
        {
            if (AfterCommandRun != null)
                AfterCommandRun(this, CommandID);
        }

        private void AfterEnvironmentActivateHandler(UNICAD_ENVIRONMENTS Environment)
        {
            if (AfterEnvironmentActivate != null)
                AfterEnvironmentActivate(this, Environment);
        }

        private void BeforeEnvironmentDeactivateHandler(UNICAD_ENVIRONMENTS Environment)
        {
            if (BeforeEnvironmentDeactivate != null)
                BeforeEnvironmentDeactivate(this, Environment);
        }

        private void BeforeDocumentCloseHandler(object COMDocument)
        {
        }
        #endregion
        #region "Public Events"

        public event MouseDownInCADEventHandler MouseDownInCAD;

        public event MouseUpInCADEventHandler MouseUpInCAD;

        public event MouseMoveInCADEventHandler MouseMoveInCAD;

        public event KeyUpInCADEventHandler KeyUpInCAD;

        public event KeyDownInCADEventHandler KeyDownInCAD;

        public event KeyPressInCADEventHandler KeyPressInCAD;

        public event NoCADApplicationEventHandler NoCADApplication;
        public event AfterPlaceEventHandler AfterPlace;

        public event AfterDeleteEventHandler AfterDelete;

        public event AfterReplaceEventHandler AfterReplace;

        public event AfterActiveDocumentChangeEventHandler AfterActiveDocumentChange;

        public event AfterCommandRunEventHandler AfterCommandRun;

        public event AfterEnvironmentActivateEventHandler AfterEnvironmentActivate;

        public event AfterDocumentSaveEventHandler AfterDocumentSave;

        public event AfterNewDocumentOpenEventHandler AfterNewDocumentOpen;

        public event BeforeDocumentCloseEventHandler BeforeDocumentClose;

        public event BeforeDocumentSaveEventHandler BeforeDocumentSave;

        public event BeforeApplicationQuitEventHandler BeforeApplicationQuit;

        public event BeforeWindowDeactivateEventHandler BeforeWindowDeactivate;

        public event BeforeEnvironmentDeactivateEventHandler BeforeEnvironmentDeactivate;

        public event ApplicationWindowStateChangedEventHandler ApplicationWindowStateChanged;

        public event BeforeCommandRunEventHandler BeforeCommandRun;
        #endregion
        #region "Public Properties"

        /// <summary>
        /// Returns the live cache rather than a copy, so callers that add or remove entries change
        /// what GetTopLevelDocument finds.
        /// </summary>
        public System.Collections.Hashtable Documents { get { return xDocuments; } }

        public ICAD CADSlave { get { return xCADSlave; } }

        /// <summary>
        /// The setter unsubscribes from the old slave before subscribing to the new one, so
        /// replacing the slave neither leaves the old one calling into this master nor attaches the
        /// handlers twice; only the close and lost-application events are handled here, the rest by
        /// CADAppEventsHandling.
        /// </summary>
        protected ICAD xCADSlave
        {
            get { return withEventsField_xCADSlave; }
            set
            {
                if (withEventsField_xCADSlave != null)
                {
                    withEventsField_xCADSlave.BeforeDocumentClose -= xCADSlave_BeforeDocumentClose;
                    withEventsField_xCADSlave.NoCADApplication -= xCADSlave_NoCADApplication;
                }
                withEventsField_xCADSlave = value;
                if (withEventsField_xCADSlave != null)
                {
                    withEventsField_xCADSlave.BeforeDocumentClose += xCADSlave_BeforeDocumentClose;
                    withEventsField_xCADSlave.NoCADApplication += xCADSlave_NoCADApplication;
                }
            }
        }
        /// <summary>
        /// Reads through CADSlave, which returns the same backing field as xCADSlave.
        /// </summary>
        public int[] CADAppVersion => CADSlave.CADAppVersion;

        public string CADAppInstallPath
        {
            get { return xCADSlave.CADAppInstallPath(); }
        }

        public void CADAppSetSETimeouts(int OLEServerBusyTimeout, int OLERequestPendingTimeout)
        {
            xCADSlave.CADAppSetTimeouts(OLEServerBusyTimeout, OLERequestPendingTimeout);
        }
        /// <summary>
        /// False if the application is trial(and it is expired).
        /// </summary>
        public bool IsCurrentCADSupported
        {
            get
            {
                return xCADSlave.IsSupported;
            }
        }

        public string CADAssemblyFileExtension
        {
            get { return xCADSlave.CADAssemblyFileExtension; }
        }

        public string CADPartFileExtension
        {
            get { return xCADSlave.CADPartFileExtension; }
        }

        public string CADSheetMetalFileExtension
        {
            get { return xCADSlave.CADSheetMetalFileExtension; }
        }
        public string CSPainterFileName
        {
            get { return xCADSlave.CSPainterFileName; }
        }

        public string CSPainterInstallName
        {
            get { return xCADSlave.CSPainterInstallName; }
        }

        public int CADAppHWnd
        {
            get { return xCADSlave.CADAppHWnd; }
        }

        /// <summary>
        /// Gives the enum member name, for example "UCCT_SOLIDEDGE", while CADName gives a display
        /// form such as "SolidEdge".
        /// </summary>
        public static string CADTypeToString
        {
            get { return CADType.ToString(); }
        }

        /// <summary>
        /// Matching is case-insensitive because the input is upper-cased first, so "SolidEdge" and
        /// "solidedge" both map to UCCT_SOLIDEDGE; unrecognized text maps to UCCT_EMPTY, and a null
        /// string throws.
        /// </summary>
        public static CAD_TYPE CADStringToType(string CADString)
        {
            switch (CADString.ToUpper())
            {
                case "EMPTY":
                    return CAD_TYPE.UCCT_EMPTY;
                case "SOLIDEDGE":
                    return CAD_TYPE.UCCT_SOLIDEDGE;
                case "SOLIDWORKS":
                    return CAD_TYPE.UCCT_SOLIDWORKS;
                default:
                    return CAD_TYPE.UCCT_EMPTY;
            }
        }

        /// <summary>
        /// Any enum value without a case here returns an empty string, and so does a failure while
        /// reading the setting.
        /// </summary>
        public static string CADName
        {
            get
            {
                try
                {
                    switch (CADType)
                    {
                        case CAD_TYPE.UCCT_EMPTY:
                            return "Empty";
                        case CAD_TYPE.UCCT_SOLIDEDGE:
                            return "SolidEdge";
                        case CAD_TYPE.UCCT_SOLIDWORKS:
                            return "SolidWorks";
                        default:
                            return "";
                    }
                }
                catch (Exception)
                {
                    return "";
                }

            }
        }

        /// <summary>
        /// Read fresh from BaseSettings on every access; a failed read or cast yields UCCT_EMPTY
        /// instead of throwing.
        /// </summary>
        public static CAD_TYPE CADType
        {
            get
            {
                try
                {
                    return (CAD_TYPE)BaseSettings.CADType;
                }
                catch
                {
                    return CAD_TYPE.UCCT_EMPTY;
                }

            }
        }

        /// <summary>
        /// CADMaster has events handling any more?
        /// By default, events handling is on.
        /// When new instance of CADMaster is created, CADMaster adds events handlers (connects)
        /// to general CAD events with CADAppEventsHandling = True.
        /// In this case CADMaster catches and pumps events from CAD.
        /// CADMaster calls appropriate events handlers in models
        /// which are added to CADMaster.
        /// These events of model in turn must handle appropriate events fired in CAD model.
        /// </summary>
        public bool CADAppEventsHandling
        {
            // Reports the stored flag only; it does not ask the slave whether handlers are
            // attached.
            get { return _bEventsHandling; }
            set
            {
                // The change check keeps the handlers from being added twice when true is set
                // twice, or removed when they were never added.
                if (value != _bEventsHandling)
                {
                    _bEventsHandling = value;
                    // true attaches nine slave events and false detaches the same nine, so the two
                    // lists must stay in step when an event is added or removed.
                    if (value == true)
                    {
                        xCADSlave.AfterActiveDocumentChange += AfterActDocChangedHandler;
                        xCADSlave.AfterDocumentSave += AfterDocSaveHandler;
                        xCADSlave.BeforeDocumentSave += BeforeDocSaveHandler;
                        xCADSlave.AfterCommandRun += AfterCommandRunHandler;
                        xCADSlave.AfterEnvironmentActivate += AfterEnvironmentActivateHandler;
                        xCADSlave.BeforeEnvironmentDeactivate += BeforeEnvironmentDeactivateHandler;
                        xCADSlave.BeforeApplicationQuit += BeforeApplicationQuitHandler;
                        xCADSlave.AfterNewDocumentOpen += AfterNewDocumentOpenHandler;
                        xCADSlave.BeforeCommandRun += BeforeCommandRunHandler;
                    }
                    else
                    {
                        xCADSlave.AfterActiveDocumentChange -= AfterActDocChangedHandler;
                        xCADSlave.AfterDocumentSave -= AfterDocSaveHandler;
                        xCADSlave.BeforeDocumentSave -= BeforeDocSaveHandler;
                        xCADSlave.AfterCommandRun -= AfterCommandRunHandler;
                        xCADSlave.AfterEnvironmentActivate -= AfterEnvironmentActivateHandler;
                        xCADSlave.BeforeEnvironmentDeactivate -= BeforeEnvironmentDeactivateHandler;
                        xCADSlave.BeforeApplicationQuit -= BeforeApplicationQuitHandler;
                        xCADSlave.AfterNewDocumentOpen -= AfterNewDocumentOpenHandler;
                        xCADSlave.BeforeCommandRun -= BeforeCommandRunHandler;
                    }
                }
            }
        }
        protected bool xObjChangeEvAllowed;
        public bool ObjectChangedEventsAllowed
        {
            get { return xObjChangeEvAllowed; }
            set { xObjChangeEvAllowed = value; }
        }
        /// <summary>
        /// Starts false, and nothing shown sets it during construction, so the nine forwarding
        /// handlers are attached only after a caller sets CADAppEventsHandling to true.
        /// </summary>
        protected bool _bEventsHandling;

        public bool CADAppScreenUpdating
        {
            get { return xCADSlave.CADAppScreenUpdating; }
            set { xCADSlave.CADAppScreenUpdating = value; }
        }

        public bool CADAppDelayCompute
        {
            get { return xCADSlave.CADAppDelayCompute; }
            set { xCADSlave.CADAppDelayCompute = value; }
        }

        public bool CADAppInteractive
        {
            get { return xCADSlave.CADAppInteractive; }
            set { xCADSlave.CADAppInteractive = value; }
        }

        public int ActDocWindowState
        {
            get { return xCADSlave.ActDocWindowState; }
            set { xCADSlave.ActDocWindowState = value; }
        }

        public CADDocumentBase ActiveDocument
        {
            // Each read goes through GetTopLevelDocument, so repeated reads return the cached
            // wrapper for the same COM document, and the first read creates and caches it.
            get { return GetTopLevelDocument(xCADSlave.ActiveDocument); }
        }

        public short CADAppWindowState
        {
            get { return xCADSlave.CADAppWindowState; }
            set { xCADSlave.CADAppWindowState = value; }
        }

        public bool CADAppVisible
        {
            get { return xCADSlave.CADAppVisible; }
            set { xCADSlave.CADAppVisible = value; }
        }

        public UNICAD_ENVIRONMENTS CADActiveEnvironment
        {
            get { return xCADSlave.CADActiveEnvironment; }
        }

        public string CADAppStatusBarText
        {
            get { return CADSlave.CADAppStatusBarText; }
            set { xCADSlave.CADAppStatusBarText = value; }
        }

        public int CADAppStatusBarActive
        {
            get { return xCADSlave.CADAppStatusBarActive; }
            set { xCADSlave.CADAppStatusBarActive = value; }
        }

        public bool CADAppStatusBarDelayUpdate
        {
            get { return xCADSlave.CADAppStatusBarDelayUpdate; }
            set { xCADSlave.CADAppStatusBarDelayUpdate = value; }
        }

        public int CADAppStatusBarHeight
        {
            get { return xCADSlave.CADAppStatusBarHeight; }
        }

        public int CADAppStatusBarPartCount
        {
            get { return xCADSlave.CADAppStatusBarPartCount; }
            set { xCADSlave.CADAppStatusBarPartCount = value; }
        }

        public int CADAppStatusBarPartWidth
        {
            get { return xCADSlave.CADAppStatusBarPartWidth; }
            set { xCADSlave.CADAppStatusBarPartWidth = value; }
        }

        public bool CADAppStatusBarVisible
        {
            get { return xCADSlave.CADAppStatusBarVisible; }
            set { xCADSlave.CADAppStatusBarVisible = value; }
        }

        public int CADAppWindowHeight
        {
            get { return xCADSlave.CADAppWindowHeight; }
            set { xCADSlave.CADAppWindowHeight = value; }
        }

        public int CADAppWindowWidth
        {
            get { return xCADSlave.CADAppWindowWidth; }
            set { xCADSlave.CADAppWindowWidth = value; }
        }

        public bool CADAppDisplayAlerts
        {
            get { return xCADSlave.CADAppDisplayAlerts; }
            set { xCADSlave.CADAppDisplayAlerts = value; }
        }

        public object CADAppCOMObject { get { return xCADSlave.CADAppCOMObject; } }

        public double CADAppActiveViewScale => CADSlave.CADAppActiveViewScale;

        public System.Collections.Generic.SortedDictionary<string, System.Collections.Generic.List<string>> GetAllMaterials()
        {
            return xCADSlave.GetAllMaterials();
        }

        /// <summary>
        /// ConnectToCADApplication also serves as the test for whether a CAD main window can own
        /// the form; on any exception the form simply is not shown.
        /// </summary>
        public void ShowModalForm(System.Windows.Forms.Form oFrm, bool TopMostOutOfCAD)
        {
            try
            {
                if (ConnectToCADApplication())
                {
                    // Show is used, so the call returns at once; the CAD window handle is wrapped
                    // so the form stays owned by the CAD main window.
                    oFrm.Show(new WindowWrapper(new IntPtr((long)CADAppHWnd)));
                }
                else
                {
                    // With no CAD to own the form, TopMostOutOfCAD decides whether it floats above
                    // other windows.
                    oFrm.TopMost = TopMostOutOfCAD;
                    oFrm.Show();
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Same ownership logic as ShowModalForm, but it blocks until the form closes and returns
        /// its result.
        /// </summary>
        public System.Windows.Forms.DialogResult ShowDialogModalForm(System.Windows.Forms.Form oFrm, bool TopMostOutOfCAD)
        {
            try
            {
                if (ConnectToCADApplication())
                {
                    return oFrm.ShowDialog(new WindowWrapper(new IntPtr((long)CADAppHWnd)));
                }
                else
                {
                    oFrm.TopMost = TopMostOutOfCAD;
                    return oFrm.ShowDialog();
                }
            }
            catch (Exception)
            {
            }

            // Reached only after an exception, so None tells the caller the dialog failed rather
            // than reporting a user choice.
            return System.Windows.Forms.DialogResult.None;
        }

        /// <summary>
        /// Returns highest id number in current CAD document.
        /// This is value that you have to set to some variable to be able use new ids
        /// without possiblity to override exist ids.
        /// </summary>
        public int GetCadIDMaximum()
        {
            return xCADSlave.GetCadIDMaximum();
        }

        public bool IsDocOnTeamcenter(string sFile)
        {
            return xCADSlave.IsDocOnTeamcenter(sFile);
        }

        public void CleanUpTeamcenterProperties(string sFile)
        {
            xCADSlave.CleanUpTeamCenterProperties(sFile);
        }

        public DocumentStatus GetDocumentRWStatus(string sFile)
        {
            return xCADSlave.GetDocumentRWStatus(sFile);
        }

        public bool IsDocAssembly(string sFile)
        {
            return xCADSlave.IsDocAssembly(sFile);
        }

        public bool IsDocDraft(string sFile)
        {
            return xCADSlave.IsDocDraft(sFile);
        }

        public bool IsDocPart(string sFile)
        {
            return xCADSlave.IsDocPart(sFile);
        }

        public bool IsDocSheetMetal(string sFile)
        {
            return xCADSlave.IsDocSheetMetal(sFile);
        }

        public bool IsDocWeldment(string sFile)
        {
            return xCADSlave.IsDocWeldment(sFile);
        }

        /// <summary>
        /// The slave's active document is read twice, once for the null check and once as the
        /// argument; with no active document nothing is deleted.
        /// </summary>
        public void DeleteActiveDocumentUndo()
        {
            if (xCADSlave.ActiveDocument != null)
                xCADSlave.DeleteDocumentUndo(xCADSlave.ActiveDocument);
        }

        public UNICAD_OBJECT_TYPE GetDocumentType(string sFullName)
        {
            return xCADSlave.GetDocumentType(sFullName);
        }

        public bool GetOpenDocumentParams(UNICAD_OPEN_DOCUMENT_PARAMS Param)
        {
            return xCADSlave.GetOpenDocumentParams(Param);
        }

        public void SetOpenDocumentParams(UNICAD_OPEN_DOCUMENT_PARAMS Param, bool Value)
        {
            xCADSlave.SetOpenDocumentParams(Param, Value);
        }

        public void DeleteObject(object oObject)
        {
            xCADSlave.DeleteObject(oObject);
        }

        public void UpdateAllRelationshipsCommand()
        {
            xCADSlave.ASM_UpdateAllRelationshipsCommand();
        }

        /// <summary>
        /// Clears Dirty on the given document or occurrence, then walks its occurrences: a child
        /// that has occurrences of its own is handled by a recursive call, which clears its flag at
        /// the top, and a leaf is cleared directly, so every node in the tree ends up clean.
        /// </summary>
        public void ASM_CleanAllDirtyObjects(CADAsmDocumentBase oDoc)
        {
            try
            {
                CADOccurrence oOcc = null;
                // Cleared before the children are visited, so if the walk throws partway the
                // parent is already clean while later siblings keep their flag; the exception is
                // swallowed.
                oDoc.Dirty = false;

                foreach (System.Collections.DictionaryEntry oOccurrencesDict in oDoc.Occurrences)
                {
                    oOcc = (CADOccurrence)oOccurrencesDict.Value;
                    if (oOcc.Occurrences.Count > 0)
                    {
                        ASM_CleanAllDirtyObjects(oOcc);
                    }
                    else
                    {
                        oOcc.Dirty = false;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        public void FitActiveDocumentWindow()
        {
            try
            {
                xCADSlave.FitActiveDocumentWindow();
            }
            catch (Exception)
            {
            }
        }

        public void RefreshActiveDocumentWindow()
        {
            try
            {
                xCADSlave.RefreshActiveDocumentWindow();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Dirty flags are cleared only after the slave reports a successful save; part and draft
        /// documents skip the tree walk.
        /// </summary>
        public bool SaveActiveDocument(bool bWarnings, bool bUseStartCommand = true)
        {
            if (xCADSlave.SaveActiveDocument(bWarnings, bUseStartCommand))
            {
                // ActiveDocument resolves through the Documents cache, so this reads the same
                // wrapper whose occurrence tree is then cleaned.
                if (ActiveDocument.Type == UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
                {
                    ASM_CleanAllDirtyObjects((CADAsmDocument)ActiveDocument);
                }

                // Pauses by a fixed 300 units of General.Delay before reporting success, on every
                // successful save.
                General.Delay(300);

                return true;
            }

            return false;
        }

        public bool ConnectToCADApplication()
        {
            bool oRC = xCADSlave.ConnectToCADApplication(true);
            if (oRC == true)
                xCADSlave.BeforeDocumentClose += BeforeDocumentCloseHandler;

            return oRC;
        }

        /// <summary>
        /// The document cache is replaced whatever the result, so no wrapper from an earlier
        /// application session survives.
        /// </summary>
        public bool CreateCADApplication(bool runAsProcess = false)
        {
            bool oRC = xCADSlave.CreateCADApplication(runAsProcess);
            if (oRC == true)
                xCADSlave.BeforeDocumentClose += BeforeDocumentCloseHandler;

            xDocuments = new System.Collections.Hashtable();
            return oRC;
        }

        public void CloseCADApplication(bool bDisplayWarnings = false)
        {
            xCADSlave.CloseCADApplication(bDisplayWarnings);
            // Cached wrappers are dropped after the close, because their COM documents belong to
            // the application that was just closed.
            xDocuments = new System.Collections.Hashtable();
        }

        public void CADAppActivate()
        {
            xCADSlave.CADAppActivate();
        }

        /// <summary>
        /// The lookup by index or name is done by the Occurrences collection itself; what a missing
        /// index or name returns depends on that collection.
        /// </summary>
        public CADOccurrence ASM_GetOccurrence(CADAsmDocumentBase oParentObject, int Index)
        {
            return oParentObject.Occurrences[Index];
        }

        public CADOccurrence ASM_GetOccurrence(CADAsmDocumentBase oParentObject, string sOccurrenceName)
        {
            return oParentObject.Occurrences[sOccurrenceName];
        }

        /// <summary>
        /// Returns the cached wrapper for a COM occurrence when the parent already has one, and
        /// otherwise creates, keys, registers and links a new one; for an existing occurrence
        /// sForceKey is ignored, and any exception yields null.
        /// </summary>
        public CADOccurrence ASM_GetOccurrence(CADAsmDocumentBase oParentObject, object oCOMOccObject, string sForceKey = "")
        {
            CADOccurrence oObj = null;
            try
            {
                if (oCOMOccObject == null)
                    return null;
                //Occurrences - это ключи объектов (key)
                //COMOccObject - это объект, который присутствует в окне активного документа
                oObj = oParentObject.Occurrences.InnerHashTableItemByCADObject(oCOMOccObject);
                if (oObj == null)
                {
                    oObj = new CADOccurrence(oParentObject, oCOMOccObject);
                    // A blank or whitespace-only force key gets a new GUID in "N" form (32 hex
                    // digits, no hyphens); otherwise the trimmed force key is used.
                    if (sForceKey.Trim().Length == 0)
                    {
                        oObj.Key = System.Guid.NewGuid().ToString("N");
                    }
                    else
                    {
                        oObj.Key = sForceKey.Trim();
                    }

                    oParentObject.Occurrences.Add(oObj);
                    // The exact type test means only a parent whose runtime type is CADAsmDocument
                    // becomes the top-level document; any other parent is cast to CADOccurrence
                    // and passes on its own TopLevelDoc, so the top document propagates down the
                    // tree.
                    if (oParentObject.GetType().Equals(typeof(CADAsmDocument)))
                    {
                        oObj.TopLevelDoc = (CADAsmDocument)oParentObject;
                    }
                    else
                    {
                        oObj.TopLevelDoc = ((CADOccurrence)oParentObject).TopLevelDoc;
                    }
                }

                return oObj;
            }
            catch (Exception)
            {
                return null;
            }
        }

        //Note: Part documents can't have occurrences(there are at this time no other CAD system's constructions)
        public CADOccurrence ASM_GetOccurrence(string sOccPath, string sForceKey = "")
        {
            try
            {
                CADOccurrence oOcc = null;
                CADAsmDocumentBase oParentObj = null;
                string[] vArr;

                // The path is split on '|': the first segment names the top-level document and
                // each later segment is an occurrence name inside the previous level; for example
                // "Top.asm|Sub:1|Bolt:2" finds Sub:1 in Top.asm and then Bolt:2 inside Sub:1.
                vArr = sOccPath.Split(Convert.ToChar("|"));
                // A top-level document that is not an assembly fails this cast, and the catch
                // returns null.
                oParentObj = (CADAsmDocument)GetTopLevelDocument(CADSlave.GetDocumentCOMObjectByName(vArr[0]));

                // A missing segment at any level returns null at once; a path with only one
                // segment resolves no occurrence, and the result is null.
                for (int ind = 1; ind <= vArr.Length - 1; ind++)
                {
                    oOcc = ASM_GetOccurrence((CADAsmDocumentBase)oParentObj, Convert.ToString(vArr[ind]));
                    if (oOcc == null)
                        return null;
                    oParentObj = (CADAsmDocumentBase)oOcc;
                }

                // Unlike the COM-object overload, this overload does not trim the force key, and
                // it overwrites the key of an occurrence that already exists.
                if (sForceKey.Length > 0)
                {
                    oOcc.Key = sForceKey;
                }

                return oOcc;
            }
            catch (Exception)
            {
                return null;
            }
        }

        public CADOccurrence ASM_GetOccurrenceByTube(object oTube)
        {
            try
            {
                object oOccCOMObj = default;
                object oTopLevelCOMObj = default;

                xCADSlave.ASM_GetOccurrenceByTube(oTube, ref oTopLevelCOMObj, ref oOccCOMObj);

                // The slave supplies both the top-level COM document and the COM occurrence; they
                // are resolved through the master held in PDMCad rather than through this
                // instance, so that master's Documents cache is used.
                return PDMCad.CADMaster.ASM_GetOccurrence((CADAsmDocumentBase)PDMCad.CADMaster.GetTopLevelDocument(oTopLevelCOMObj), oOccCOMObj, "");
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns 'CADOccurrence' object from 'CADAsmDocumentBase' object by guid.
        /// </summary>
        /// <param name="oParentObject"></param>
        /// <param name="sGuidKey"></param>
        /// <returns></returns>
        public CADOccurrence ASM_GetOccurrenceByGuid(CADAsmDocumentBase oParentObject, string sGuidKey)
        {
            CADOccurrence oTmpOcc = null;
            CADOccurrence oOccFound = null;
            try
            {
                // A null parent falls back to the active document, which must be an assembly; a
                // part fails the cast, and the catch returns null.
                if (oParentObject == null)
                {
                    oParentObject = (CADAsmDocument)ActiveDocument;
                }
                if ((oParentObject != null))
                {
                    if (oParentObject.Occurrences.Count > 0)
                    {
                        // The direct key lookup in this level is tried first, then the search goes
                        // depth-first into each child occurrence in the collection's enumeration
                        // order, returning the first match found.
                        oTmpOcc = oParentObject.Occurrences.InnerHashTableItemByKey(sGuidKey);
                        if (oTmpOcc != null)
                        {
                            return oTmpOcc;
                        }

                        foreach (System.Collections.DictionaryEntry xDict in oParentObject.Occurrences)
                        {
                            if (xDict.Value != null)
                            {
                                oOccFound = ASM_GetOccurrenceByGuid(((CADAsmDocumentBase)xDict.Value), sGuidKey);
                                if (oOccFound != null)
                                {
                                    return oOccFound;
                                }
                            }
                        }
                    }
                }

                return null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the model wrapper the part document already holds for this COM model; otherwise
        /// it builds a new one keyed by a GUID in the default hyphenated form, unlike the "N" form
        /// used for documents and occurrences.
        /// </summary>
        public CADPartModel PAR_GetModel(CADDocumentBase oParentObject, object oCOMModelObject)
        {
            CADPartModel oModel = null;


            try
            {
                // A parent that is not a CADPartDocument fails the cast, and the catch returns
                // null.
                if (((CADPartDocument)oParentObject).Models.ContainsKey(oCOMModelObject))
                {
                    return (CADPartModel)((CADPartDocument)oParentObject).Models.InnerHashTableItemByObject(oCOMModelObject);
                }

                oModel = new CADPartModel((CADPartDocument)oParentObject, oCOMModelObject);
                oModel.Key = System.Guid.NewGuid().ToString();

                return oModel;
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                // Clears only the local variable; the return value was already taken, so the
                // caller still gets the model.
                oModel = null;
            }
        }

        /// <summary>
        /// Reads the text stored under the property name "CSSTREAM" and deserializes it as XML; an
        /// empty or null text gives null, since Strings.Len counts null as 0, and a read or parse
        /// failure gives null as well.
        /// </summary>
        public CSStream LoadCSStream(string sFileName)
        {
            CSStream oCSStream = default;
            string sXMLString = "";

            oCSStream = null;

            try
            {
                sXMLString = xCADSlave.LoadStreamText(sFileName, "CSSTREAM");

                if (Strings.Len(sXMLString) > 0)
                {
                    oCSStream = new CSStream(sFileName);
                    oCSStream.XMLDeserialization(ref sXMLString);
                }
            }
            catch (Exception)
            {
                return null;
            }
            return oCSStream;
        }

        /// <summary>
        /// The stream is serialized to XML and its OuterXml is written under the same "CSSTREAM"
        /// name that LoadCSStream reads; any failure, including a null stream, returns false.
        /// </summary>
        public bool SaveCSStream(string sFileName, CSStream oCSStream)
        {
            System.Xml.XmlDocument xDoc = default;

            try
            {
                xDoc = oCSStream.XMLSerialization();
                xCADSlave.SaveStreamText(sFileName, xDoc.OuterXml, "CSSTREAM");
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Removes the "CSSTREAM" custom property; failures, such as the property being absent, are
        /// swallowed.
        /// </summary>
        public void DeleteCSStream(string sFileName)
        {
            try
            {
                xCADSlave.DelCustomProperty(sFileName, "CSSTREAM");
            }
            catch (Exception)
            {
            }
        }

        public bool ConvertVariableValueToBasicValue(int UnitsType, double Value, ref double OutValue, ref string sOutUnit)
        {
            return CADSlave.ConvertVariableValueToUserValue(UnitsType, Value, ref OutValue, ref sOutUnit);
        }

        /// <summary>
        /// Builds a new wrapper on every call and neither caches it in Documents nor gives it a
        /// key; part and draft documents both get CADPartDocument, and any other type gives null.
        /// </summary>
        public CADDocumentBase GetOccurrenceDocument(object oCOMOcc)
        {
            CADDocumentBase xRetDoc = null;
            try
            {
                if (oCOMOcc == null)
                    return null;

                object vDocObj = default;
                vDocObj = xCADSlave.ASM_GetOccurrenceDocument(oCOMOcc);
                switch ((UNICAD_OBJECT_TYPE)CADSlave.GetDocumentType(vDocObj))
                {
                    case UNICAD_OBJECT_TYPE.UOT_ASSEMBLY:
                        xRetDoc = new CADAsmDocument(this, vDocObj);
                        break;
                    case UNICAD_OBJECT_TYPE.uPART:
                        xRetDoc = new CADPartDocument(this, vDocObj);
                        break;
                    case UNICAD_OBJECT_TYPE.uDRAFT:
                        xRetDoc = new CADPartDocument(this, vDocObj);
                        break;
                }

                return xRetDoc;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Resolution order: exact key lookup in Documents, then a scan for a valid cached wrapper
        /// whose Name and FullName match the slave's answers for this COM object, and only then a
        /// new wrapper; any exception yields null.
        /// </summary>
        public CADDocumentBase GetTopLevelDocument(object oCOMDoc)
        {
            CADDocumentBase xRetDoc = null;
            CADDocumentBase xDocExisting = null;
            try
            {
                if (oCOMDoc == null)
                    return null;

                // The Hashtable indexer returns null for a missing key rather than throwing, which
                // is what sends the lookup into the name scan.
                xDocExisting = (CADDocumentBase)Documents[oCOMDoc];
                if (xDocExisting == null)
                {
                    // This catches a second COM reference to a document that is already wrapped;
                    // the matching wrapper is returned without adding the new reference as a key,
                    // so the next call scans again.
                    foreach (System.Collections.DictionaryEntry xDict in Documents)
                    {
                        CADDocumentBase oDoc = (CADDocumentBase)xDict.Value;
                        if ((oDoc.IsValid) &&
                            oDoc.Name.Equals(xCADSlave.GetDocumentName(oCOMDoc)) &&
                            oDoc.FullName.Equals(xCADSlave.GetDocumentFullName(oCOMDoc)))
                        {
                            return (CADDocumentBase)xDict.Value;
                        }
                    }

                    // Assemblies get CADAsmDocument, while parts and drafts both get
                    // CADPartDocument; any other type leaves xRetDoc null, and the method returns
                    // null without caching anything.
                    switch ((UNICAD_OBJECT_TYPE)CADSlave.GetDocumentType(oCOMDoc))
                    {
                        case UNICAD_OBJECT_TYPE.UOT_ASSEMBLY:
                            xRetDoc = new CADAsmDocument(this, oCOMDoc);
                            break;
                        case UNICAD_OBJECT_TYPE.uPART:
                            xRetDoc = new CADPartDocument(this, oCOMDoc);
                            break;
                        case UNICAD_OBJECT_TYPE.uDRAFT:
                            xRetDoc = new CADPartDocument(this, oCOMDoc);
                            break;
                    }

                    if (xRetDoc != null)
                    {
                        // The new wrapper gets a GUID key in "N" form and is cached under its own
                        // CADObject, which later lookups with the same COM object hit directly.
                        xRetDoc.Key = System.Guid.NewGuid().ToString("N");
                        Documents.Add(xRetDoc.CADObject, xRetDoc);
                        return xRetDoc;
                    }
                }
                else
                {
                    return xDocExisting;
                }
                return null;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Asks the slave for the COM object of an open document by full name and then uses the
        /// COM-object overload, so the result shares the same cache; a document that is not open
        /// gives null.
        /// </summary>
        public CADDocumentBase GetTopLevelDocument(string sDocFullName)
        {
            try
            {
                object oObj = xCADSlave.GetDocumentCOMObjectByFullName(sDocFullName);
                if (oObj != null)
                {
                    return GetTopLevelDocument(oObj);
                }

                return null;
            }
            catch (Exception)
            {
                return null;
            }

        }

        /// <summary>
        /// The slave creates the document from sTemplate, and the result is wrapped and cached
        /// through GetTopLevelDocument; any failure returns null.
        /// </summary>
        public CADDocumentBase CreateNewTopLevelDocument(UNICAD_OBJECT_TYPE DocType, string sTemplate = "")
        {
            object oDocCOMObject = default;

            try
            {
                oDocCOMObject = CADSlave.CreateNewTopLevelDocument(DocType, sTemplate);
                return GetTopLevelDocument(oDocCOMObject);
            }
            catch
            {
                return null;
            }
            finally
            {
                oDocCOMObject = null;
            }

        }

        public CADDocumentBase OpenTopLevelDocument(string FileName, bool OpenAsHidden = false)
        {

            object oDocCOMObject = default;

            try
            {
                oDocCOMObject = CADSlave.OpenTopLevelDocument(FileName, OpenAsHidden);
                // A null from the slave, such as a failed open, returns null directly instead of
                // being passed to GetTopLevelDocument.
                if (oDocCOMObject == null)
                    return null;
                return GetTopLevelDocument(oDocCOMObject);
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                oDocCOMObject = null;
            }
        }

        public void StartCommand(int Command)
        {
            xCADSlave.StartCommand(Command);
        }

        public bool GetCamera(ref double xE, ref double yE, ref double zE, ref double xT, ref double yT, ref double zT, ref double UpX, ref double UpY, ref double UpZ, ref bool bPerspective, ref double Scale)
        {
            return xCADSlave.GetCamera(ref xE, ref yE, ref zE, ref xT, ref yT, ref zT, ref UpX, ref UpY, ref UpZ, ref bPerspective, ref Scale);
        }

        public bool SetCamera(double xE, double yE, double zE, double xT, double yT, double zT, double UpX, double UpY, double UpZ, bool bPerspective, double scale)
        {
            return xCADSlave.SetCamera(xE, yE, zE, xT, yT, zT, UpX, UpY, UpZ, bPerspective, scale);
        }

        public bool SetPropetry(string sFileName, object PropertyName, string sValue)
        {
            return xCADSlave.SetProperty(sFileName, PropertyName, sValue, true);
        }

        public bool SetLocale(string sFileName, int ID)
        {
            return xCADSlave.SetLocale(sFileName, ID);
        }

        public string GetProperty(string sFileName, object PropertyName)
        {
            return xCADSlave.GetProperty(sFileName, PropertyName, true);
        }

        public void DelProperty(string sFileName, string PropertyName)
        {
            xCADSlave.DelCustomProperty(sFileName, PropertyName);
        }

        /// <summary>
        /// When bTranslate is true, STANDARD and CAD properties are renamed in place from their
        /// EnumNumber through the Properties lookups, and custom ones keep their names; forbidden
        /// custom names are not filtered here.
        /// </summary>
        public List<CADProperty> GetAllStandardProperties(string sFileName, bool bTranslate = true)
        {
            List<CADProperty> xColl = null;
            CADProperty oProp = null;
            var oColl = new List<CADProperty>();

            try
            {
                xColl = xCADSlave.GetAllStandardProperties(sFileName);
                if (bTranslate)
                {
                    for (int i = 0; i <= xColl.Count - 1; i++)
                    {
                        oProp = xColl[i];
                        // PropClass is narrowed to short before the enum cast; classes with no
                        // case keep the name the slave gave.
                        switch ((PROP_CLASS)((short)oProp.PropClass))
                        {
                            case PROP_CLASS.STANDARD:
                                oProp.Name = Properties.GetStdName((FILE_ID)oProp.EnumNumber);
                                break;
                            case PROP_CLASS.CAD:
                                oProp.Name = Properties.GetCadName((CAD_ID)oProp.EnumNumber);
                                break;

                        }
                    }
                }

                return xColl;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the slave's custom-property list with the reserved names from
        /// GetForbiddenCustomPropNames removed in place.
        /// </summary>
        public List<CADProperty> GetAllCustomProperties(string sFileName, bool bIgnoreSpecial = true)
        {
            List<CADProperty> oColl = xCADSlave.GetAllCustomProperties(sFileName);
            DeleteForbiddenCustomPropertiesFromList(oColl);
            return oColl;
        }

        /// <summary>
        /// Same renaming as GetAllStandardProperties over every property class, followed by removal
        /// of the reserved custom names; any exception, including a null list from the slave,
        /// returns null.
        /// </summary>
        public List<CADProperty> GetAllProperties(string sFileName, bool bTranslate = true)
        {
            List<CADProperty> xColl = null;
            CADProperty oProp = null;

            var oColl = new List<CADProperty>();
            try
            {
                xColl = xCADSlave.GetAllProperties(sFileName);
                if (bTranslate == true)
                {
                    int ind = 0;
                    for (ind = 0; ind <= xColl.Count - 1; ind++)
                    {
                        oProp = xColl[ind];
                        switch ((PROP_CLASS)((short)oProp.PropClass))
                        {
                            case PROP_CLASS.STANDARD:
                                oProp.Name = Properties.GetStdName((FILE_ID)oProp.EnumNumber);
                                break;
                            case PROP_CLASS.CAD:
                                oProp.Name = Properties.GetCadName((CAD_ID)oProp.EnumNumber);
                                break;
                            case PROP_CLASS.CUSTOM:
                                //do nothing
                                break;
                        }
                    }
                }

                DeleteForbiddenCustomPropertiesFromList(xColl);

                return xColl;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Sorts each property of the object into the property manager by class: CAD and standard
        /// entries go in by enum number, custom entries by name; an exception stops the loop, and
        /// pm keeps whatever was added before it.
        /// </summary>
        public void GetAllProperties(CADObjectBase oObj, ref I_PropMan pm)
        {
            try
            {
                List<CADProperty> col = xCADSlave.GetAllProperties(oObj.CADObject);
                CADProperty cp = null;

                for (int ind = 0; ind <= col.Count - 1; ind++)
                {
                    cp = col[ind];
                    switch (cp.PropClass)
                    {
                        case (int)PROP_CLASS.CAD:
                            pm.NewCad((CAD_ID)cp.EnumNumber, cp.Value);
                            break;
                        case (int)PROP_CLASS.STANDARD:
                            pm.NewStd((FILE_ID)cp.EnumNumber, cp.Value);
                            break;
                        case (int)PROP_CLASS.CUSTOM:
                            pm.NewCustom(cp.Name, cp.Value);
                            break;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The path array is ordered innermost-first: index 0 is the target object, the last
        /// element is the top-level document, and the elements between are nested occurrences; only
        /// occurrence and coordinate-system targets are resolved, and anything else returns null.
        /// </summary>
        public object GetCADObjectByUsingCOMObjectPath(System.Collections.ArrayList aObjPath)
        {
            CADOccurrence oOcc = null;
            CADCoordinateSystem oCS = null;
            string sCSName = "";
            CADDocumentBase oParentObj = null;
            UNICAD_OBJECT_TYPE UObjType = default;
            try
            {
                //'В первом узле - тип объекта.
                UObjType = (UNICAD_OBJECT_TYPE)xCADSlave.CADToUnicadObjectTypeConvertor(aObjPath[0]);
                if (UObjType == UNICAD_OBJECT_TYPE.OCCURRENCE || UObjType == UNICAD_OBJECT_TYPE.UCOT_CS)
                {
                    //Документ верхнего уровня.
                    oParentObj = GetTopLevelDocument(aObjPath[aObjPath.Count - 1]);

                    //извлеч occ

                    for (int ind = aObjPath.Count - 2; ind >= 1; ind += -1)
                    {
                        // The walk goes from the element before the last down to index 1,
                        // resolving each item inside the previous level; for a three-element path
                        // [target, sub, top], it resolves sub inside top's wrapper and then looks
                        // for the target inside sub.
                        oOcc = ASM_GetOccurrence((CADAsmDocumentBase)oParentObj, aObjPath[ind], "");
                        oParentObj = oOcc;
                    }
                    // The occurrence is looked up in the innermost parent reached by the walk; a
                    // null result falls through to return null.
                    if (UObjType == UNICAD_OBJECT_TYPE.OCCURRENCE)
                    {
                        oOcc = ASM_GetOccurrence((CADAsmDocumentBase)oParentObj, aObjPath[0], "");
                        if (oOcc != null)
                        {
                            return oOcc;
                        }
                    }
                    else
                    {

                        //в узле 1 - имя системы координат
                        sCSName = xCADSlave.GetGeomCSName(aObjPath[1]);


                        // The coordinate system name comes from node 1; it is looked up in the
                        // innermost occurrence when the walk resolved one, otherwise in the last
                        // path element.
                        if (oOcc == null)
                        {
                            oCS = ((CADDocumentBase)aObjPath[aObjPath.Count - 1]).CoordinateSystems[sCSName];
                        }
                        else
                        {
                            oCS = oOcc.CoordinateSystems[sCSName];
                        }

                        if (oCS != null)
                        {
                            return oCS;
                        }

                    }

                }
                return null;
            }
            catch (Exception)
            {
            }

            return null;
        }

        /// <summary>
        /// Builds a new table on every call; keys are upper-cased so a lookup with an upper-cased
        /// name matches regardless of case, for example "MaterialUpdate" is stored under
        /// "MATERIALUPDATE".
        /// </summary>
        public System.Collections.Hashtable GetForbiddenCustomPropNames()
        {
            var oColl = new System.Collections.Hashtable();
            oColl.Add("CSSTREAM".ToUpper(), "CSSTREAM");
            oColl.Add("SAP_ID1", "SAP_ID1");
            oColl.Add("FB_NR", "FB_NR");
            oColl.Add("ORGANIZER", "ORGANIZER");
            oColl.Add("MaterialUpdate".ToUpper(), "MaterialUpdate");

            return oColl;
        }

        /// <summary>
        /// Removes, in place, custom properties whose upper-cased name is a reserved key; standard
        /// and CAD properties with the same names are kept, a null list is ignored, and any failure
        /// is swallowed, leaving the list partly filtered.
        /// </summary>
        public void DeleteForbiddenCustomPropertiesFromList(List<CADProperty> aProps)
        {
            try
            {
                //Подчищаем лишние свойства
                System.Collections.Hashtable oFCPNames = default;

                int ind = 0;
                CADProperty oTmp = null;

                oFCPNames = GetForbiddenCustomPropNames();
                if (aProps != null)
                {
                    // Iterating from the end keeps RemoveAt from shifting entries that have not
                    // been checked yet; with a forward loop, the entry right after each removed
                    // one would be skipped.
                    for (ind = aProps.Count - 1; ind >= 0; ind += -1)
                    {
                        oTmp = aProps[ind];
                        // Entries with a null name are skipped instead of throwing when
                        // upper-cased.
                        if ((oTmp.PropClass == (int)PROP_CLASS.CUSTOM) && (oTmp.Name != null) && (oFCPNames.ContainsKey(oTmp.Name.ToUpper())))
                            aProps.RemoveAt(ind);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Forwards to the slave; copyAllLinks and overwriteOlderFiles are handled there, and the
        /// slave also decides the returned string.
        /// </summary>
        public string CopyFile(string SourceFullFileName, string DestinationPath, bool copyAllLinks, bool overwriteOlderFiles = false)
        {
            return CADSlave.CopyFile(SourceFullFileName, DestinationPath, copyAllLinks, overwriteOlderFiles);
        }
        #endregion
    }
}
