/*
 * Puts one CAD back end, a BaseCad created in the constructor according to CADMaster.CADType,
 * behind a single client object that other code calls for document, property, drawing and geometry
 * work. Most members forward straight to the cad field. The rest translate paths on the way: they
 * map managed names to CAD-side paths with FileServer.GetCADPath before a call, map CAD paths back
 * with FileServer.GetManagedPath in results and raised events, and in several cases push edited
 * files back with FileServer.UploadAfterEdit. Back-end events arrive in the private cad_ handlers,
 * which log a Start/End pair and re-raise them through this class's own events. The g_ methods
 * share g_strFileName as the default document when no path is given, and the close and reopen
 * methods share suppressOpenCloseEvents with the open and close handlers to mute their own events.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using FeatureStatusConstants = global::SolidEdge.RevisionManager.Interop.FeatureStatusConstants;



namespace AlleVia.SMAP.Base.Cad
{
	/// <summary>
	/// Exposes the back end's events as its own ICadEvents events, and on Dispose releases the back
	/// end and revokes the message filter.
	/// </summary>
	public class CADClient : IDisposable, ICadEvents, I_Check, I_CADClientBase
	{
		/// <summary>
		/// Backing field of the cad property; code that needs the event wiring assigns through the
		/// property, not this field.
		/// </summary>
		BaseCad withEventsField_cad;
		/// <summary>
		/// Setting the back end first detaches every handler from the previous instance and then
		/// attaches them all to the new one. Swapping or clearing it therefore leaves no handler on
		/// an old object and no handler twice on the new one. Assigning the same instance again
		/// detaches and reattaches, netting one subscription each; assigning null only detaches.
		/// </summary>
		BaseCad cad {
			get { return withEventsField_cad; }
			set {
				if (withEventsField_cad != null) {
					withEventsField_cad.AfterCommandRun -= cad_AfterCommandRun;
					withEventsField_cad.AfterDocSave -= cad_AfterDocSave;
					withEventsField_cad.AfterNewDocumentOpen -= cad_AfterNewDocumentOpen;
					withEventsField_cad.BeforeCommandRun -= cad_BeforeCommandRun;
					withEventsField_cad.BeforeDocSave -= cad_BeforeDocSave;
					withEventsField_cad.OnCreateInPlacePartUI -= cad_OnCreateInPlacePartUI;
					withEventsField_cad.OnFileNewUI -= cad_OnFileNewUI;
					withEventsField_cad.OnFileNewUIDoc -= cad_OnFileNewUIDoc;
					withEventsField_cad.OnFileOpenUI -= cad_OnFileOpenUI;
					withEventsField_cad.OnFileSaveAsUI -= cad_OnFileSaveAsUI;
					withEventsField_cad.OnPlacePartUI -= cad_OnPlacePartUI;
					withEventsField_cad.AfterDocOpen -= cad_AfterDocOpen;
					withEventsField_cad.BeforePeerVars -= cad_BeforePeerVars;
					withEventsField_cad.AfterDocumentClose -= cad_AfterDocumentClose;
					((ICadEvents)withEventsField_cad).OnAfterDrawingViewUpdate -= cad_AfterDrawingViewUpdate;
					withEventsField_cad.BeforeInPlaceEdit -= cad_BeforeInPlaceEdit;
					withEventsField_cad.AfterInPlaceEdit -= cad_AfterInPlaceEdit;
					withEventsField_cad.AfterActiveDocumentChange -= cad_AfterActiveDocumentChange;
					withEventsField_cad.BeforeDocumentClose -= cad_BeforeDocumentClose;
					withEventsField_cad.BeforeQuit -= cad_BeforeQuit;
				}
				// The new instance is stored between the detach and attach blocks so that the
				// attach block works on it.
				withEventsField_cad = value;
				if (withEventsField_cad != null) {
					withEventsField_cad.AfterCommandRun += cad_AfterCommandRun;
					withEventsField_cad.AfterDocSave += cad_AfterDocSave;
					withEventsField_cad.AfterNewDocumentOpen += cad_AfterNewDocumentOpen;
					withEventsField_cad.BeforeCommandRun += cad_BeforeCommandRun;
					withEventsField_cad.BeforeDocSave += cad_BeforeDocSave;
					withEventsField_cad.OnCreateInPlacePartUI += cad_OnCreateInPlacePartUI;
					withEventsField_cad.OnFileNewUI += cad_OnFileNewUI;
					withEventsField_cad.OnFileNewUIDoc += cad_OnFileNewUIDoc;
					withEventsField_cad.OnFileOpenUI += cad_OnFileOpenUI;
					withEventsField_cad.OnFileSaveAsUI += cad_OnFileSaveAsUI;
					withEventsField_cad.OnPlacePartUI += cad_OnPlacePartUI;
					withEventsField_cad.AfterDocOpen += cad_AfterDocOpen;
					withEventsField_cad.BeforePeerVars += cad_BeforePeerVars;
					withEventsField_cad.AfterDocumentClose += cad_AfterDocumentClose;
					((ICadEvents)withEventsField_cad).OnAfterDrawingViewUpdate += cad_AfterDrawingViewUpdate;
					withEventsField_cad.BeforeInPlaceEdit += cad_BeforeInPlaceEdit;
					withEventsField_cad.AfterInPlaceEdit += cad_AfterInPlaceEdit;
					withEventsField_cad.AfterActiveDocumentChange += cad_AfterActiveDocumentChange;
					withEventsField_cad.BeforeDocumentClose += cad_BeforeDocumentClose;
					withEventsField_cad.BeforeQuit += cad_BeforeQuit;
				}
			}
		}

        /// <summary>
        /// Taken from the constructor's viewer argument; being readonly, it is fixed once
        /// construction ends.
        /// </summary>
        readonly bool viewerEnabled;
		/// <summary>
		/// Shared zero-length result for strExtensions when no back end exists, so callers can loop
		/// over the result without a null check.
		/// </summary>
		public static string[] strEmptyArray = new string[0];

		/// <summary>
		/// Id of the latest command seen in cad_BeforeCommandRun, skipping ids 0 and 45000. It
		/// starts at 0, and cad_OnFileOpenUI reads it to choose between the CAD_Get and CAD_Open
		/// path mappings.
		/// </summary>
		int lastCommandID;
        public string strIgnoreAfterDocOpen;
        /// <summary>
        /// Set to true for the duration of each DocumentOpen overload and g_DocOpen, and reset in
        /// their finally blocks, so an exception during opening leaves it false.
        /// </summary>
        bool bOpenAction = false;
        /// <summary>
        /// While true, cad_AfterDocOpen and cad_AfterDocumentClose return at once without logging
        /// or raising their events. ActDocClose and ActDocReopen set it around their own close and
        /// open calls.
        /// </summary>
        bool suppressOpenCloseEvents;
        public static bool bClosing = false;
        /// <summary>
        /// Default document for the g_ methods: any of them given a null path uses this value.
        /// g_DocOpen and g_SaveAs set it, and g_DocClose and g_SaveAsClose set it to an empty
        /// string, so a null path after those calls becomes "" rather than null.
        /// </summary>
        public string g_strFileName;

        /// <summary>
        /// Disposes the back end when one exists, then revokes the message filter whether or not a
        /// back end was present; the Disposing flag does not change what happens.
        /// </summary>
        public void Dispose(bool Disposing)
        {
            if ((cad != null)) {
                cad.Dispose();
            }
            DotNetMessageFilter.MessageFilter.Revoke();
        }

        /// <summary>
        /// Both disposal entry points run the same steps.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
        }

		#region ICadEvents implementation

		/// <summary>
		/// Raised only from the private cad_ handlers below, after logging. Path arguments reach
		/// subscribers in managed form where the handler converts them. The UI events let
		/// subscribers rewrite the file name by reference before it is mapped for the back end.
		/// </summary>
		public event ICadEvents.BeforeDocSaveEventHandler BeforeDocSave;
		public event ICadEvents.AfterDocSaveEventHandler AfterDocSave;
		public event ICadEvents.AfterDocOpenEventHandler AfterDocOpen;
		public event ICadEvents.AfterNewDocumentOpenEventHandler AfterNewDocumentOpen;
		public event ICadEvents.AfterCommandRunEventHandler AfterCommandRun;
		public event ICadEvents.BeforeCommandRunEventHandler BeforeCommandRun;
		public event ICadEvents.OnFileOpenUIEventHandler OnFileOpenUI;
		public event ICadEvents.OnFileSaveAsUIEventHandler OnFileSaveAsUI;
		public event ICadEvents.OnPlacePartUIEventHandler OnPlacePartUI;
		public event ICadEvents.OnFileNewUIEventHandler OnFileNewUI;
		public event ICadEvents.OnFileNewUIDocEventHandler OnFileNewUIDoc;
		public event ICadEvents.OnCreateInPlacePartUIEventHandler OnCreateInPlacePartUI;
		public event ICadEvents.AfterActiveDocumentChangeEventHandler AfterActiveDocumentChange;
		public event ICadEvents.BeforeDocumentCloseEventHandler BeforeDocumentClose;
		public event ICadEvents.AfterDocumentCloseEventHandler AfterDocumentClose;
		public event ICadEvents.BeforeQuitEventHandler BeforeQuit;
		public event BeforeUpdateAllLinksEventHandler BeforeUpdateAllLinks;
		public event BeforeInPlaceEditEventHandler BeforeInPlaceEdit;
		public event AfterInPlaceEditEventHandler AfterInPlaceEdit;
		public event ICadEvents.OnAfterDrawingViewUpdateEventHandler OnAfterDrawingViewUpdate;
		public event ICadEvents.BeforePeerVarsEventHandler BeforePeerVars;



		#endregion

		/// <summary>
		/// Delegates declared on this class for the link-update and in-place-edit events, each
		/// receiving one file name.
		/// </summary>
		public delegate void BeforeUpdateAllLinksEventHandler(string filename);

		public delegate void BeforeInPlaceEditEventHandler(string filename);

		public delegate void AfterInPlaceEditEventHandler(string filename);

		/// <summary>
		/// The numeric values are passed unchanged to the back end by g_SetStatus, so they must
		/// stay 0 to 4 as listed.
		/// </summary>
		public enum rmDocumentStatus
		{
			igStatusAvailable = 0,
			igStatusInWork = 1,
			igStatusInReview = 2,
			igStatusReleased = 3,
			igStatusBaselined = 4
		}




		/// <summary>
		/// A null path falls back to g_strFileName; the path goes to the back end as given, without
		/// CAD path mapping.
		/// </summary>
		public void g_SetStatus(rmDocumentStatus igStatus, string path)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_SetStatus((int)igStatus, path);
		}


		#region Event handlers

		/// <summary>
		/// Subscribers are notified for every command id, but ids 0 and 45000 get no Start/End log
		/// lines. The id is narrowed to int for the log entry without overflow checks.
		/// </summary>
		private void cad_AfterCommandRun(long theCommandID)
		{
			if (theCommandID != 0 & theCommandID != 45000)
				EventLog.Log("Start " + theCommandID.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, (int)theCommandID);
			if (AfterCommandRun != null) { AfterCommandRun(theCommandID); }
			if (theCommandID != 0 & theCommandID != 45000)
				EventLog.Log("End " + theCommandID.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, (int)theCommandID);
		}

		/// <summary>
		/// Logs around the subscriber call with an event id of 0 and no path.
		/// </summary>
		private void cad_AfterDocSave()
		{
			EventLog.Log("Start", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (AfterDocSave != null) { AfterDocSave(); }
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Same Start/End bracketing as cad_AfterDocSave; no path is involved.
		/// </summary>
		private void cad_AfterNewDocumentOpen()
		{
			EventLog.Log("Start", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (AfterNewDocumentOpen != null) { AfterNewDocumentOpen(); }
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Records the id before subscribers run, so a file dialog opened by this command finds it
		/// in lastCommandID. Ids 0 and 45000 are neither logged nor recorded, and lastCommandID
		/// then keeps its previous value.
		/// </summary>
		private void cad_BeforeCommandRun(long theCommandID)
		{
			if (theCommandID != 0 & theCommandID != 45000)
			{
				EventLog.Log("Start " + theCommandID.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, (int)theCommandID);
				// Narrowed from long to int without overflow checks; ids within the int range are
				// stored unchanged.
				lastCommandID = (int)theCommandID;
			}
			if (BeforeCommandRun != null) { BeforeCommandRun(theCommandID); }

			if (theCommandID != 0 & theCommandID != 45000)
				EventLog.Log("End " + theCommandID.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, (int)theCommandID);
		}

		/// <summary>
		/// The raw CAD path is logged, but subscribers receive the managed form from
		/// FileServer.GetManagedPath.
		/// </summary>
		private void cad_BeforeDocSave(string sPath)
		{
			EventLog.Log("Start " + sPath, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (BeforeDocSave != null) { BeforeDocSave(FileServer.GetManagedPath(sPath)); }
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Subscribers may rewrite Filename, AppendToTitle and Template by reference. Only
		/// afterwards is the resulting Filename mapped for the back end, so subscribers see managed
		/// names and return managed names.
		/// </summary>
		private void cad_OnCreateInPlacePartUI(ref string Filename, ref string AppendToTitle, ref string Template)
		{
			EventLog.Log("Start " + Filename, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnCreateInPlacePartUI != null) { OnCreateInPlacePartUI(ref Filename, ref AppendToTitle, ref Template); }
			// CAD_Create mapping, as for the other new-file dialogs; the back end gets the
			// converted path back through the ref parameter.
			Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Create);
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Same order as cad_OnCreateInPlacePartUI: subscribers run first, then the name they left
		/// is mapped with CAD_Create.
		/// </summary>
		private void cad_OnFileNewUI(ref string Filename, ref string AppendToTitle)
		{
			EventLog.Log("Start " + Filename, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnFileNewUI != null) { OnFileNewUI(ref Filename, ref AppendToTitle); }
			Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Create);
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// The document type is only passed to subscribers; the name mapping is the same CAD_Create
		/// step.
		/// </summary>
		private void cad_OnFileNewUIDoc(CAD_Doc_Type DocumentType, ref string Filename, ref string AppendToTitle)
		{
			EventLog.Log("Start " + Filename, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnFileNewUIDoc != null) { OnFileNewUIDoc(DocumentType, ref Filename, ref AppendToTitle); }
			Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Create);
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Subscribers run first; the mapping mode then depends on the last command recorded by
		/// cad_BeforeCommandRun.
		/// </summary>
		private void cad_OnFileOpenUI(ref string Filename, ref string AppendToTitle)
		{
			EventLog.Log("Start " + Filename, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnFileOpenUI != null) { OnFileOpenUI(ref Filename, ref AppendToTitle); }
			// Example: a lastCommandID of 25101 gives CAD_Get; any other value, including the
			// starting 0, gives CAD_Open.
			if (lastCommandID == 25101)
			{
				Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Get);
			}
			else
			{
				Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Open);
			}
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Save-as names are mapped with CAD_Create, the same mode as new files.
		/// </summary>
		private void cad_OnFileSaveAsUI(ref string Filename, ref string AppendToTitle)
		{
			EventLog.Log("Start " + Filename, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnFileSaveAsUI != null) { OnFileSaveAsUI(ref Filename, ref AppendToTitle); }
			Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Create);
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Placed parts are mapped with CAD_Get, unlike the create dialogs.
		/// </summary>
		private void cad_OnPlacePartUI(ref string Filename, ref string AppendToTitle)
		{
			EventLog.Log("Start " + Filename, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnPlacePartUI != null) { OnPlacePartUI(ref Filename, ref AppendToTitle); }
			Filename = FileServer.GetCADPath(Filename, FileServer.CAD_ACTION.CAD_Get);
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Skipped entirely while suppressOpenCloseEvents is set, so opens done by ActDocReopen do
		/// not reach subscribers.
		/// </summary>
		private void cad_AfterDocOpen(string sPath)
		{
            if (suppressOpenCloseEvents)
                return;
			EventLog.Log("Start " + sPath, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (AfterDocOpen != null) { AfterDocOpen(FileServer.GetManagedPath(sPath)); }
			EventLog.Log("End", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Unlike the other handlers, it neither logs nor converts the path; subscribers get sPath
		/// as the back end sent it.
		/// </summary>
		private void cad_BeforePeerVars(string sPath)
		{
			BeforePeerVars?.Invoke(sPath);
		}

		/// <summary>
		/// Also silenced by suppressOpenCloseEvents. The managed path is computed once before the
		/// call, and the raw path is logged in both the Start and End lines.
		/// </summary>
		private void cad_AfterDocumentClose(string sPath)
		{
            if (suppressOpenCloseEvents)
                return;
			EventLog.Log("Start " + sPath, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			string s = FileServer.GetManagedPath(sPath);
			if (AfterDocumentClose != null) { AfterDocumentClose(s); }
			EventLog.Log("End " + sPath, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Both the drawing and its linked model file are converted to managed paths before
		/// subscribers see them.
		/// </summary>
		private void cad_AfterDrawingViewUpdate(string sDocument, string sModelLinkFileName)
		{
			EventLog.Log("Start '" + sDocument + "' model '" + sModelLinkFileName + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			if (OnAfterDrawingViewUpdate != null) { OnAfterDrawingViewUpdate(FileServer.GetManagedPath(sDocument), FileServer.GetManagedPath(sModelLinkFileName)); }
			EventLog.Log("End '" + sDocument + "' model '" + sModelLinkFileName + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Static map shared by all instances, keyed by upper-cased file names; GetTopClosingDoc
		/// follows its entries.
		/// </summary>
		static System.Collections.Hashtable htInPlaceFiles;
		private static void RemoveFromInPlace(string fn)
		{
		}

		/// <summary>
		/// Only writes the Start/End log pair; it raises no event of this class.
		/// </summary>
		private void cad_BeforeInPlaceEdit(string filename)
		{
			EventLog.Log("Start '" + filename + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			EventLog.Log("End '" + filename + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		/// <summary>
		/// Converts the file name to its managed form before raising AfterInPlaceEdit; the log
		/// lines keep the raw name.
		/// </summary>
		private void cad_AfterInPlaceEdit(string filename)
		{
			EventLog.Log("Start '" + filename + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			string s = FileServer.GetManagedPath(filename);
			if (AfterInPlaceEdit != null)
				AfterInPlaceEdit(s);

			EventLog.Log("End '" + filename + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
		}

		#endregion

		#region Public Custom Props

		/// <summary>
		/// Forwarded directly; like most forwarders here, it needs a back end and does not test cad
		/// for null.
		/// </summary>
		public void EnsureConnect()
		{
			cad.EnsureConnect();
		}

		/// <summary>
		/// The back end's property is spelled DisplayAllerts; this wrapper reads and writes it
		/// unchanged.
		/// </summary>
		public bool DisplayAlerts {
			get { return cad.DisplayAllerts; }
			set { cad.DisplayAllerts = value; }
		}

		/// <summary>
		/// Any exception while reading BaseSettings.CADType is swallowed, and default(CAD_TYPE) is
		/// returned. This reads the settings value, while the constructor chooses its back end from
		/// CADMaster.CADType.
		/// </summary>
		public AlleVia.Common.Streams.CAD_TYPE CADType {
			get {
				AlleVia.Common.Streams.CAD_TYPE type = default(AlleVia.Common.Streams.CAD_TYPE);
				try
				{
					type = (AlleVia.Common.Streams.CAD_TYPE)SMAP.Base.BaseSettings.CADType;
				}
				catch
				{
				}
				return type;
			}
		}

		/// <summary>
		/// Comes from the LRS singleton's language, not from the back end.
		/// </summary>
		public AlleVia.Common.Language CADInstallLang {
			get { return AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance.Language; }
		}

		public bool CADManagedMode {
			get { return cad.ManagedMode; }
			set { cad.ManagedMode = value; }
		}

        /// <summary>
        /// Creates the back end for the configured CAD type. A creation failure is logged and
        /// stored as a stage code instead of escaping, then turned into a CADException after the
        /// switch. If the type matches none of the cases, no back end is created and nothing is
        /// thrown. The members that test cad for null then report false, empty or NotSupported,
        /// while plain forwarders raise NullReferenceException.
        /// </summary>
        public CADClient(bool viewer)
        {
            viewerEnabled = viewer;
            // 0 means success; each catch below sets its own code, which the second switch turns
            // into a message.
            int stage = 0;
            switch (AlleVia.SMAP.Base.Unicad.CADMaster.CADType)
            {
                case AlleVia.Common.Streams.CAD_TYPE.UCCT_SOLIDEDGE:
                    {
                        try
                        {
                            // Assigns through the cad property, so every event handler is
                            // attached.
                            createSEInstance();
                        }
                        catch (Exception ex)
                        {
                            stage = 2;
                            EventLog.Log("SolidEdge: " + ex.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                        }
                        break;
                    }
                case AlleVia.Common.Streams.CAD_TYPE.UCCT_SOLIDWORKS:
                    {
                        try
                        {
                            createSWXInstance();
                        }
                        catch (Exception ex2)
                        {
                            stage = 5;
                            EventLog.Log("SOLIDWORKS: " + ex2.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                        }
                        break;
                    }
                case AlleVia.Common.Streams.CAD_TYPE.CAD_INVENTOR:
                    {
                        try
                        {
                            createINInstance();
                        }
                        catch (Exception ex3)
                        {
                            stage = 6;
                            EventLog.Log("Inventor: " + ex3.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                        }
                        break;
                    }
            }
            // Assigned a second time with the same value; a readonly field allows this only inside
            // the constructor.
            viewerEnabled = viewer;
            // Example: a SolidEdge creation failure sets stage 2 and leads to "Cannot create
            // instance of SolidEdge". Stage 0 matches no case, so the constructor returns
            // normally.
            switch (stage)
            {
                case 1:
                    {
                        throw new CADException("Cannot create instance of BASECAD");
                    }
                case 2:
                    {
                        throw new CADException("Cannot create instance of SolidEdge");
                    }
                case 3:
                    {
                        throw new CADException("Cannot create instance of InsightConnect");
                    }
                case 4:
                    {
                        throw new CADException("Cannot create instance of SE_Office");
                    }
                case 5:
                    {
                        throw new CADException("Cannot create instance of SolidWorks");
                    }
                case 6:
                    {
                        throw new CADException("Cannot create instance of Inventor");
                    }
                case 100:
                    {
                        throw new CADException("Cannot find any CAD in system Registry");
                    }
            }
        }
        /// <summary>
        /// Chains to the main constructor with viewer false.
        /// </summary>
        public CADClient() : this(false)
        {
        }
        

        /// <summary>
        /// The constructor catches this exception and turns it into stage 5.
        /// </summary>
        protected void createSWXInstance()
        {
			// The SolidWorks back end is not part of this build.
			throw new NotSupportedException("SolidWorks");
		}
		/// <summary>
		/// Assigning through the cad property attaches every event handler to the new SolidEdge
		/// object.
		/// </summary>
		protected void createSEInstance()
		{
			cad = new SolidEdge();
		}
		/// <summary>
		/// The constructor catches this exception and turns it into stage 6.
		/// </summary>
		protected void createINInstance()
		{
			// The Inventor back end is not part of this build.
			throw new NotSupportedException("Inventor");
		}

		#endregion

		public int GetCadIDMaximum()
		{
			return cad.GetCadIDMaximum();
		}


		/// <summary>
		/// Returns false at once when there is no back end. Otherwise the result is the back end's
		/// Connect result, and the material libraries are refreshed only on success. runAsProcess
		/// is passed to the back end, and bVisible is applied afterwards.
		/// </summary>
		public bool Connect(bool bVisible, bool runAsProcess = false)
		{
			bool ret = false;
			if (cad != null)
			{
				EventLog.Log("connecting", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
				ret = cad.Connect(runAsProcess);
				// The material drop-downs list the connected CAD's material libraries ("#FAV#" holds
				// the favourites, which are no library).
				if (ret)
					foreach (var lib in PDMCad.CADMaster.GetAllMaterials())
						if (lib.Key != "#FAV#") AlleVia.Common.Streams.Materials.Libraries[lib.Key] = lib.Value.ToArray();
				// Visibility is set whenever bVisible is true, even when Connect returned false.
				if (bVisible)
					cad.Visible = true;
			}
			else
				return false;
			return ret;
		}

		public bool Locked(string strDFTPath)
		{
			return cad.Locked(strDFTPath);
		}

		/// <summary>
		/// Null-safe type query that returns UCCT_EMPTY without a back end; nType below gives the
		/// same value but needs a back end.
		/// </summary>
		public AlleVia.Common.Streams.CAD_TYPE nCadType {
			get {
				if (cad == null)
					return AlleVia.Common.Streams.CAD_TYPE.UCCT_EMPTY;
				else
					return cad.nType;
			}
		}

		public string GetCustomProp(string Name)
		{
			return cad.GetCustomProp(Name);
		}

		public void SetCustomProp(string Name, string Value)
		{
			cad.SetCustomProp(Name, Value);
		}

		public string strFilter(CAD_Doc_Type Options)
		{
			return cad.strFilter(Options);
		}

		/// <summary>
		/// Shows the CAD window on every successful attach; the other overload makes that optional.
		/// </summary>
		public bool CAD_Get_Object()
		{
			bool b = cad.CAD_Get_Object();
			if (b) cad.Visible = true;
			return b;
		}

		/// <summary>
		/// Visible is left untouched when bVisible is false or attaching fails.
		/// </summary>
		public bool CAD_Get_Object(bool bVisible)
		{
			bool b = cad.CAD_Get_Object();
			if (b)
			{
				if (bVisible)
					cad.Visible = true;
			}
			return b;
		}

		/// <summary>
		/// Errors from creating the object propagate, while errors from making it visible are
		/// swallowed.
		/// </summary>
		public void CAD_Create_Object(bool bVisible)
		{
			cad.CAD_Create_Object();
			try
			{
				if ((bVisible))
					cad.Visible = true;
			}
			catch
			{
			}
		}

		public AlleVia.Common.Streams.CAD_TYPE nType {
			get { return cad.nType; }
		}

		public string[] strExtensions {
			get {
				if (cad == null)
					return strEmptyArray;
				return cad.strExtensions;
			}
		}

		/// <summary>
		/// Closes the active document and uploads it when the current user has it checked out. With
		/// bSuppressEvents, the open/close events are muted for the close only, and the previous
		/// flag value is restored even if the close throws. Without it, the flag is left alone and
		/// close events reach subscribers.
		/// </summary>
		public void ActDocClose(bool bSaveChanges, DisplayAlerts eDisplayAlerts = default(DisplayAlerts), bool bSuppressEvents = false)
		{
            // Captured before closing, because ActDocFullName reads the active document, which
            // changes once this one is closed.
            string p = ActDocFullName;
            EventLog.Log("closing '" + p + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
            bool prevState = suppressOpenCloseEvents;
            try
            {
                if (bSuppressEvents)
                    suppressOpenCloseEvents = true;
                cad.ActDocClose(bSaveChanges, eDisplayAlerts);
            }
            finally
            {
                if (bSuppressEvents)
                    suppressOpenCloseEvents = prevState;
            }
            // Runs after the finally block, so it is skipped when the close throws.
            if (FileServer.CheckOutState(p) == FileServer.CHECK_OUT_STATE.CHK_OUT_ME)
                FileServer.UploadAfterEdit(FileServer.GetManagedPath(p, false));
		}

		/// <summary>
		/// Closes and reopens the active document under the same name, with events muted and alerts
		/// off. The finally block sets the flag to false and alerts to true, whatever they were
		/// before the call.
		/// </summary>
		public void ActDocReopen(bool bSaveChanges, DisplayAlerts eDisplayAlerts = default(DisplayAlerts))
		{
            // Captured before the close, for the same reason as in ActDocClose.
            string doc = ActDocFullName;
			EventLog.Log("reopen '" + doc + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
            try
            {
                suppressOpenCloseEvents = true;
                cad.ActDocClose(bSaveChanges, eDisplayAlerts);
                AlleVia.SMAP.Base.Utils.MagicWait();
                cad.DisplayAllerts = false;
                // Reopens with the CAD_Reference mapping and true in the flag position that
                // DocumentOpen fills from bSkipExtChecking, with app index 0.
                cad.DocumentOpen(FileServer.GetCADPath(doc, FileServer.CAD_ACTION.CAD_Reference), true, 0);
            }
            finally
            {
                suppressOpenCloseEvents = false;
                cad.DisplayAllerts = true;
            }
		}

		/// <summary>
		/// rng is passed by reference, so the back end may hand back a different array.
		/// </summary>
		public void ActDocGetRange(int indexModel, ref double[] rng)
		{
			cad.ActDocGetRange(indexModel, ref rng);
		}

		public void SelectSetDocGetRange(int SelSetINdex, int indexModel, ref double[] rng)
		{
			cad.SelectSetDocGetRange(SelSetINdex, indexModel, ref rng);
		}

		/// <summary>
		/// PrincipalMomentsofInertia is the only array not passed by reference, so its results
		/// reach the caller only through writes into that array's elements; the other results come
		/// back through the ref parameters.
		/// </summary>
		public void SelectSetDocGetPhProps(int SelSetINdex, int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref System.Array CenterOfGravity, ref System.Array CenterOfVolume, ref System.Array GlobalMomentsofInertia, System.Array PrincipalMomentsofInertia, ref System.Array PrincipalAxes, ref System.Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			cad.SelectSetDocGetPhProps(SelSetINdex, IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
		}

		/// <summary>
		/// As in SelectSetDocGetPhProps, PrincipalMomentsofInertia is passed by value while the
		/// other results come back by reference.
		/// </summary>
		public void ActDocComputePhProps(int IndexModel, double Density, double Accuracy, ref double Volume, ref double Area, ref double Mass, ref System.Array CenterOfGravity, ref System.Array CenterOfVolume, ref System.Array GlobalMomentsofInertia, System.Array PrincipalMomentsofInertia, ref System.Array PrincipalAxes, ref System.Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			cad.ActDocComputePhProps(IndexModel, Density, Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
		}

		/// <summary>
		/// Every argument is passed by value; values can come back only through writes into the
		/// elements of the array arguments.
		/// </summary>
		public void SelectSetComputePHProps(int SelSetINdex, int IndexModel, double Density, double Accuracy, double Volume, double Area, double Mass, System.Array CenterOfGravity, System.Array CenterOfVolume, System.Array GlobalMomentsofInertia, System.Array PrincipalMomentsofInertia, System.Array PrincipalAxes, System.Array RadiiOfGyration, double RelativeAccuracyAchieved, int status)
		{
			cad.SelectSetComputePHProps(SelSetINdex, IndexModel, Density, Accuracy, Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsofInertia, PrincipalMomentsofInertia, PrincipalAxes, RadiiOfGyration, RelativeAccuracyAchieved, status);
		}

		public void ActDocGetPhProps(int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref System.Array CenterOfGravity, ref System.Array CenterOfVolume, ref System.Array GlobalMomentsofInertia, System.Array PrincipalMomentsofInertia, ref System.Array PrincipalAxes, ref System.Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			cad.ActDocGetPhProps(IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
		}

		/// <summary>
		/// Short form returning only volume, area and mass; IndexModel defaults to 1.
		/// </summary>
		public void ActDocGetPhProps(ref double Volume, ref double Area, ref double Mass, int IndexModel = 1)
		{
			cad.ActDocGetPhProps(ref Volume, ref Area, ref Mass, IndexModel);
		}

		/// <summary>
		/// Weldment variant with an extra bead density; here every result array, including
		/// PrincipalMomentsofInertia, is passed by reference.
		/// </summary>
		public void ActDocComputePhPropsW(int IndexWeldmentModel, double Density, double Accuracy, double BeadDensity, ref double Volume, ref double Area, ref double Mass, ref System.Array CenterOfGravity, ref System.Array CenterOfVolume, ref System.Array GlobalMomentsofInertia, ref System.Array PrincipalMomentsofInertia, ref System.Array PrincipalAxes, ref System.Array RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status)
		{
			cad.ActDocComputePhPropsW(IndexWeldmentModel, Density, Accuracy, BeadDensity, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, ref PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status);
		}

		public void ActDocPutUserPhProps(double Volume, double Area, double Mass, System.Array CenterOfGravity, System.Array CenterOfVolume, System.Array GlobalMomentsofInertia, System.Array PrincipalMomentsofInertia, System.Array PrincipalAxes, System.Array RadiiOfGyration)
		{
			cad.ActDocPutUserPhProps(Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsofInertia, PrincipalMomentsofInertia, PrincipalAxes, RadiiOfGyration);
		}

		public virtual string ActDocDensityPropertyName {
			get { return cad.ActDocDensityPropertyName; }
		}

		public AlleVia.Common.Language ActDocCreationLocale {
			get { return cad.ActDocCreationLocale; }
		}

		public bool ActDocDirty {
			get { return cad.ActDocDirty; }
			set { cad.ActDocDirty = value; }
		}

		public string ActDocExtension {
			get { return cad.ActDocExtension; }
		}

		/// <summary>
		/// Returned in managed form through GetManagedPath with false; ActDocName below returns the
		/// back end's value unconverted.
		/// </summary>
		public string ActDocFullName {
			get { return FileServer.GetManagedPath(cad.ActDocFullName, false); }
		}

		public bool ActDocExist {
			get { return cad.ActDocExists; }
		}

		public int ActDocModelLinksCount {
			get { return cad.ActDocModelLinksCount; }
		}

		public int ActDocBOMsCount {
			get { return cad.ActDocBOMsCount; }
		}

		public string ActDocName {
			get {
                return cad.ActDocName;
			}
		}

		public string ActDocCreatedVersion {
			get { return cad.ActDocCreatedVersion; }
		}

		public string ActDocLastSavedVersion {
			get { return cad.ActDocLastSavedVersion; }
		}

		public bool EdgeBarVisible {
			get { return cad.EdgeBarVisible; }
			set { cad.EdgeBarVisible = value; }
		}

		public string ActSheetName {
			get { return cad.ActSheetName; }
		}

		public int DocumentsCount {
			get { return cad.DocumentsCount; }
		}

		public bool ObjectExists {
			get { return cad.ObjectExists; }
		}

		public int SelectSetCount {
			get { return cad.SelectSetCount; }
		}

		public bool ActDocReadOnly {
			get { return cad.ActDocReadOnly; }
		}

		public bool ActDocSave(DisplayAlerts eDisplayAlerts = default(DisplayAlerts))
		{
			return cad.ActDocSave(eDisplayAlerts);
		}

		/// <summary>
		/// The back end saves under the CAD_Create mapping of sFileName, and the upload then uses
		/// sFileName as passed in. An exception from the save skips the upload.
		/// </summary>
		public void ActDocSaveAs(string sFileName, DisplayAlerts eDisplayAlerts = default(DisplayAlerts))
		{
			EventLog.Log(sFileName, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			cad.ActDocSaveAs(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Create), eDisplayAlerts);
            FileServer.UploadAfterEdit(sFileName, false, false);
		}

		public void ActDocSavePropertySet()
		{
			cad.ActDocSavePropertySet();
		}

		public string SelectSetOccName(int Index)
		{
			return cad.SelectSetOccName(Index);
		}

		public bool CheckSelectSetFile(CheckSelectSetMode checkOptions, ref int cnt)
		{
			return cad.CheckSelectSetFile(checkOptions, ref cnt);
		}

		public void cebGetAllProperties(ref Collection clPropsSetsNames, ref Collection clPropertyNames, ref Collection clPropertyValues, ref Collection clPropTypes)
		{
			cad.cebGetAllProperties(ref clPropsSetsNames, ref clPropertyNames, ref clPropertyValues, ref clPropTypes);
		}

		public void cebChangeOccsNames(ref Collection clPropsFolders, ref Collection clPropsNames, ref Collection clPropsProfiles, short StandardLevels, short Userlevels, ref Collection clStandardFolders)
		{
			cad.cebChangeOccsNames(ref clPropsFolders, ref clPropsNames, ref clPropsProfiles, StandardLevels, Userlevels, ref clStandardFolders);
		}

		public void cebChangeOccName(System.Collections.Specialized.StringCollection pOccPath, ref Collection clPropsFolders, ref Collection clPropsNames, ref Collection clPropsProfiles, short StandardLevels, short Userlevels, ref Collection clStandardFolders, bool bAllSameOccs)
		{
			cad.cebChangeOccName(pOccPath, ref clPropsFolders, ref clPropsNames, ref clPropsProfiles, StandardLevels, Userlevels, ref clStandardFolders, bAllSameOccs);
		}

		/// <summary>
		/// The back end closes the CAD_Reference mapping of the name; the upload runs only on a
		/// managed platform and uses the original name.
		/// </summary>
		public void DocumentClose(string sFileName, bool bSaveChanges)
		{
			EventLog.Log(sFileName, EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			cad.DocumentClose(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Reference), bSaveChanges);
			if (SMAP.Base.Settings.ManagedPlatform)
                FileServer.UploadAfterEdit(sFileName, false, false);
		}

		/// <summary>
		/// Index-based close, with no path mapping and no upload.
		/// </summary>
		public void DocumentClose(int Index, bool bSaveChanges)
		{
			EventLog.Log(Index.ToString(), EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
			cad.DocumentClose(Index, bSaveChanges);
		}

		/// <summary>
		/// Holds the parsed family member list of a document and turns it into a table for display.
		/// </summary>
		public class FamilyInfo
		{
			public Member[] Members;
			public FamilyInfo(string info)
			{
				Parse(info);
			}

			public void Parse(string info)
			{
				string[] lines = info.Split('\n');
				int n = 0;
				// A non-numeric count raises FormatException, and fewer lines than the counts
				// promise raise IndexOutOfRangeException.
				Members = new Member[Convert.ToInt32(lines[n])];
				n += 1;
				for (int i = 0, loopTo = Members.Length - 1; i <= loopTo; i++)
				{
					// This increment skips one line before each member's name, including the line
					// right after the count.
					n += 1;
					Members[i].Name = Strings.Trim(lines[n]);
					n += 1;
					// The status line must be an enum member name or number; unlike the name and
					// path, it is not trimmed.
					Members[i].Status = (FamilyMemberStatusConstants)Enum.Parse(typeof(FamilyMemberStatusConstants), lines[n]);
					n += 1;
					Members[i].Path = Strings.Trim(lines[n]);
					n += 1;
					int vars = Convert.ToInt32(lines[n]);
					n += 1;
					Members[i].Variables = new System.Collections.Hashtable();
					for (int j = 0, loopTo1 = vars - 1; j <= loopTo1; j++)
					{
						// Only the text before the first '=' and between the first and second '='
						// is kept, so "a=b=c" stores b under a. A line without '=' raises
						// IndexOutOfRangeException, and a repeated name raises ArgumentException
						// from Hashtable.Add.
						string[] var = lines[n].Split('=');
						n += 1;
						Members[i].Variables.Add(var[0], var[1]);
					}
				}
			}

			/// <summary>
			/// Builds three fixed columns with localized headers (checkbox, path, status), then one
			/// string column per variable of the first member. Later members must use only those
			/// variable names, because assigning row[s] for an unknown column throws. With no
			/// members, only the three fixed columns are returned.
			/// </summary>
			public System.Data.DataTable ToDataTable()
			{
				System.Data.DataTable tvars = new System.Data.DataTable("FamilyInfo");
				tvars.Columns.Add(SMAP.Base.LocalLRS.GetStr("strPEAdd"), typeof(System.Boolean));
				tvars.Columns.Add(SMAP.Base.LocalLRS.GetStr("strPath"), typeof(string));
				tvars.Columns.Add(SMAP.Base.LocalLRS.GetStr("strStatus"), typeof(string));
				if (Members.Length == 0)
					return tvars;
				// Hashtable key order is not defined, so the order of the variable columns can
				// differ between runs.
				foreach (string s in Members[0].Variables.Keys)
					tvars.Columns.Add(s, typeof(string));
				for (int i = 0, loopTo = Members.Length - 1; i <= loopTo; i++)
				{
					System.Data.DataRow row = tvars.NewRow();
					// The checkbox column is true only for up-to-date members.
					row[0] = (Members[i].Status == FamilyMemberStatusConstants.seStatusUpToDate);
					row[1] = Members[i].Path;
					// The status enum name serves as the lookup key for its localized text.
					row[2] = SMAP.Base.LocalLRS.GetStr(Members[i].Status.ToString());
					foreach (string s in Members[i].Variables.Keys)
						row[s] = Members[i].Variables[s];
					tvars.Rows.Add(row);
				}
				return tvars;
			}

			#region Enums

			public enum FamilyMemberStatusConstants
			{
				seStatusUnknown = 0,
				seStatusNotCreated = 1,
				seStatusUpToDate = 2,
				seStatusOutOfDate = 3,
				seStatusLinkBroken = 4
			}

			#endregion

			#region Structures

			/// <summary>
			/// A struct held in the Members array; Parse sets fields on the array elements
			/// directly, which changes them in place.
			/// </summary>
			public struct Member
			{
				public string Name;
				public FamilyMemberStatusConstants Status;
				public string Path;
				public System.Collections.Hashtable Variables;
			}

			#endregion

		}


        /// <summary>
        /// Members whose path came back empty get one built next to the queried file from its
        /// folder, the member name and the queried file's extension. Example: for dir\a.par and
        /// member M1, the path becomes dir joined with M1.par.
        /// </summary>
        public FamilyInfo DocFamilyInfo(string path)
        {
            FamilyInfo fi = new FamilyInfo(cad.DocFamilyInfo(FileServer.GetCADPath(path, FileServer.CAD_ACTION.CAD_Reference)));
            for (int i = 0; i <= fi.Members.Length - 1; i++)
            {
                if (fi.Members[i].Path.Length == 0)
                    fi.Members[i].Path = FileServer.BuildPath(FileServer.GetParentFolderName(path), fi.Members[i].Name + "." + FileServer.GetExtensionName(path));
            }
            return fi;
        }

        /// <summary>
        /// Reads the back end's newline-separated feature list as name/status pairs. The pair count
        /// is the line count halved and rounded down, so the lines a, 1, b yield only a=1. A
        /// duplicate name or a non-numeric status stops parsing, and the pairs added before it are
        /// still returned.
        /// </summary>
        public Hashtable DocFeatureInfo(string path)
        {
            string[] lines = cad.GetDocFeatureInfo(FileServer.GetCADPath(path, FileServer.CAD_ACTION.CAD_Reference)).Split('\n');
            Hashtable features = new Hashtable();
            try
            {
                for (int i = 0; i <= lines.Length / 2 - 1; i++)
                {
                    features.Add(lines[2 * i], Convert.ToInt32(lines[2 * i + 1]));
                }
            }
            catch (Exception)
            {
            }
            return features;
        }

        public void DocumentSavePropertySet(int Index)
		{
			cad.DocumentSavePropertySet(Index);
		}

		public void ObjectActivate()
		{
			cad.ObjectActivate();
		}

		public void ActDocSetCustomPropByName(string sName, string sValue)
		{
			cad.ActDocSetCustomPropByName(sName, sValue);
		}

		public string ActDocGetCustomPropByName(string sName)
		{
			return cad.ActDocGetCustomPropByName(sName);
		}

		public void ActDocDeleteCustomPropByName(string sName)
		{
			cad.ActDocDeleteCustomPropByName(sName);
		}

		public double ActDocConvertToSI(ConversionUnits eUnit, string sValue)
		{
			return cad.ActDocConvertToSI(eUnit, sValue);
		}

		public string ActDocConvertFromSI(ConversionUnits eUnit, double Value)
		{
			return cad.ActDocConvertFromSI(eUnit, Value);
		}

		public void DocumentActivate(int Index)
		{
			cad.DocumentActivate(Index);
		}

		public void DocumentActivate(string sName)
		{
			cad.DocumentActivate(sName);
		}

		public string DocumentFullName(int Index)
		{
			return cad.DocumentFullName(Index);
		}

        /// <summary>
        /// Opens with the CAD_Open mapping, extension checking not skipped and app index 0;
        /// bOpenAction is true for the whole call.
        /// </summary>
        public void DocumentOpen(string sFileName)
        {
            try
            {
                bOpenAction = true;
                EventLog.Log("opening '" + sFileName + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                cad.DocumentOpen(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Open), false, 0);
                RemoveFromInPlace(sFileName);
            }
            finally
            {
                bOpenAction = false;
            }
        }

        public void DocumentOpen(string sFileName, bool bSkipExtChecking, bool bFastopen = false)
        {
            try
            {
                bOpenAction = true;
                EventLog.Log("opening '" + sFileName + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                if (bFastopen)
                {
                    // Fast open appends two line breaks and the digit 2 to the mapped path, and
                    // the back end receives that combined string as its path.
                    cad.DocumentOpen(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Open) + "\n" + "\n" + 2.ToString(), bSkipExtChecking, 0);
                }
                else
                {
                    cad.DocumentOpen(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Open), bSkipExtChecking, 0);
                }
                RemoveFromInPlace(sFileName);
            }
            finally
            {
                bOpenAction = false;
            }
        }
        /// <summary>
        /// App index 0 uses the CAD_Open mapping, any other index uses CAD_Get, and the index
        /// itself is passed on.
        /// </summary>
        public void DocumentOpen(string sFileName, int AssociatedAppIndex)
        {
            try
            {
                bOpenAction = true;
                EventLog.Log("opening '" + sFileName + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                if (AssociatedAppIndex == 0)
                {
                    cad.DocumentOpen(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Open), false, AssociatedAppIndex);
                }
                else
                {
                    cad.DocumentOpen(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Get), false, AssociatedAppIndex);
                }
                RemoveFromInPlace(sFileName);
            }
            finally
            {
                bOpenAction = false;
            }
        }

        public void SetDocumentOpenParams(global::System.Collections.Generic.IDictionary<AlleVia.SMAP.Base.Unicad.UNICAD_OPEN_DOCUMENT_PARAMS, bool> @params, int appIdx)
        {
            cad.SetDocumentOpenParams(@params, appIdx);
        }

        public void SetDocumentOpenParam(AlleVia.SMAP.Base.Unicad.UNICAD_OPEN_DOCUMENT_PARAMS param, int AssociatedAppIndex, bool value)
        {

        }

        /// <summary>
        /// The default -1 is forwarded as is to the back end.
        /// </summary>
        public CAD_Doc_Type DocumentType(int Index = -1)
		{
			return cad.DocumentType(Index);
		}

		public string GetFileExtension(CAD_Doc_Type sTypeOfFile)
		{
			return cad.GetFileExtension(sTypeOfFile);
		}

		public bool IsDraft(string sFileName)
		{
			return cad.IsDraft(sFileName);
		}

		public bool IsAssembly(string sFileName)
		{
			return cad.IsAssembly(sFileName);
		}

        /// <summary>
        /// The second log line is written only if Quit returns without an exception.
        /// </summary>
        public void Quit()
        {
            EventLog.Log("quitting...", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
            cad.Quit();
            EventLog.Log("quitted.", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
        }

		public string ActSectionType {
			get { return cad.ActSectionType; }
		}

		public int GetDefaultPropForGeneration()
		{
			return cad.GetDefaultPropForGeneration();
		}

		/// <summary>
		/// With bClearProps, the manager is emptied before anything else, so without a back end or
		/// connection the caller gets false and an empty pm. pm is passed by reference, so the back
		/// end may replace the caller's object.
		/// </summary>
		public bool ReadAllProps(ref I_PropMan pm, bool bOnlySupported = true, bool bClearProps = true)
		{
			bool b = false;
			b = false;
			if (bClearProps)
				pm.Clear();
			if ((cad != null))
			{
				if (cad.IsConnected())
				{
					EventLog.Log("reading props from act doc", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
					return cad.ReadAllProps(ref pm, bOnlySupported);
				}
				return b;
			}
			return b;
		}

		/// <summary>
		/// Chooses between a live read from an open document and a closed-file read. SMP files go
		/// the closed route, as do supported files when no CAD object can be obtained or the file
		/// is not open. A supported open file is read live, falling back to a closed read when the
		/// live read returns false. Unsupported extensions and a missing back end give false.
		/// </summary>
		public bool ReadAllProps(I_PropMan pm, string spath, bool bOnlySupp = true, bool bClearProps = true)
		{
			if (bClearProps)
				pm.Clear();
			if ((cad != null))
			{
				// Upper-casing makes the check case-insensitive, so .smp and .Smp match as well.
				if (Strings.UCase(FileServer.GetExtensionName(spath)) == "SMP")
				{
					// Closed reads use a downloaded copy when FileServer.FileExists reports the
					// file, and otherwise the CAD_Reference mapping.
					return cad.close_ReadAllprops(ref pm, FileServer.FileExists(spath) ? FileServer.DownloadForRead(spath) : FileServer.GetCADPath(spath, FileServer.CAD_ACTION.CAD_Reference), bOnlySupp);
				}
				if (IsExtensionSupported(FileServer.GetExtensionName(spath)))
				{
					if (cad.CAD_Get_Object())
					{
						// Is_Path_Open gets spath as given, while the read itself gets the
						// CAD_Reference mapping.
						if (cad.Is_Path_Open(spath))
						{
							EventLog.Log("reading props from open '" + spath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
							if (cad.ReadAllProps(ref pm, FileServer.GetCADPath(spath, FileServer.CAD_ACTION.CAD_Reference), bOnlySupp))
								return true;
							return cad.close_ReadAllprops(ref pm, FileServer.GetCADPath(spath, FileServer.CAD_ACTION.CAD_Reference), bOnlySupp);
						}
						EventLog.Log("reading props from closed '" + spath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
						return cad.close_ReadAllprops(ref pm, FileServer.FileExists(spath) ? FileServer.DownloadForRead(spath) : FileServer.GetCADPath(spath, FileServer.CAD_ACTION.CAD_Reference), bOnlySupp);
					}
					EventLog.Log("reading props from closed '" + spath + "' no cad", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
					return cad.close_ReadAllprops(ref pm, FileServer.FileExists(spath) ? FileServer.DownloadForRead(spath) : FileServer.GetCADPath(spath, FileServer.CAD_ACTION.CAD_Reference), bOnlySupp);
				}
				return false;
			}
			return false;
		}


        public bool ReadHardware(string path)
		{
			return cad.ReadHardware(path);
		}

		public void SetHardware(string path, bool val)
		{
			cad.SetHardware(path, val);
		}

		/// <summary>
		/// DownloadForEdit is passed on; this wrapper does no path mapping or upload of its own.
		/// </summary>
		public void SetCustomProperty(string sFileName, string sPropName, object Value, bool DownloadForEdit = true)
		{
			cad.SetCustomProperty(sFileName, sPropName, Value, DownloadForEdit);
		}

		public string GetCustomProperty(string sFileName, string sPropName, bool DownloadForRead = true)
		{
			return cad.GetCustomProperty(sFileName, sPropName, DownloadForRead);
		}

		public bool IsExtensionSupported(string ext)
		{
			return cad.IsExtensionSupported(ext);
		}

		public bool IsExtensionDenied(string ext)
		{
			return cad.IsExtensionDenied(ext);
		}

		public bool IsFamilyMember(string fPath)
		{
			return cad.IsFamilyMember(fPath);
		}

        public virtual bool IsFOA(string sPath)
        {
            return cad.IsFOA(sPath);
        }

        public virtual bool IsFOP(string sPath)
        {
            return cad.IsFOP(sPath);
        }

        /// <summary>
        /// Writes to the active document, passing an empty path. It returns false when there is no
        /// back end or no CAD object exists, and true once the write call returns.
        /// </summary>
        public bool WriteAllProps(I_PropMan pm, bool bOverWrite = false)
		{
			if (cad != null)
			{
                if (cad.ObjectExists)
                {
                    EventLog.Log("writing props to act doc", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
                    cad.WriteAllProps("", ref pm, bOverWrite, false);
                    return true;
                }
                return false;
			}
			return false;
		}

		/// <summary>
		/// Routes a write like the path-based ReadAllProps. Closed writes, each followed by an
		/// upload, serve SMP files, files that are not open, and the case where no CAD is
		/// reachable. Live writes, without an upload, serve open files and sub-occurrences.
		/// Unsupported extensions and a missing back end give false.
		/// </summary>
		public bool WriteAllProps(string sPath, I_PropMan pm, bool overwrite, bool DocIsSubOcc = false)
		{
			if (cad != null)
			{
				if (Strings.UCase(FileServer.GetExtensionName(sPath)) == "SMP")
				{
					EventLog.Log("writing props to closed '" + sPath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
					cad.close_WriteAllProps(FileServer.FileExists(sPath) ? FileServer.DownloadForRead(sPath) : FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference), ref pm, overwrite);
					FileServer.UploadAfterEdit(sPath, false, false);
					return true;
				}
				if (cad.IsExtensionSupported(FileServer.GetExtensionName(sPath)))
				{
					// CAD_Get_Object is tried only when the back end is not already connected.
					if (cad.IsConnected() || cad.CAD_Get_Object())
					{
						// For a sub-occurrence, the open check is skipped and the live write gets
						// true as its last argument.
						if (!DocIsSubOcc)
						{
							if (cad.Is_Path_Open(sPath))
							{
								EventLog.Log("writing props to open '" + sPath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
								cad.WriteAllProps(FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference), ref pm, overwrite, false);
								return true;
							}
							EventLog.Log("writing props to closed '" + sPath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
							cad.close_WriteAllProps(FileServer.FileExists(sPath) ? FileServer.DownloadForRead(sPath) : FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference), ref pm, overwrite);
							FileServer.UploadAfterEdit(sPath, false, false);
							return true;
						}
						EventLog.Log("writing props to open '" + sPath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
						cad.WriteAllProps(FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference), ref pm, overwrite, true);
						return true;
					}
					EventLog.Log("writing props to closed '" + sPath + "'", EventLog.EventSource.CAD, System.Diagnostics.EventLogEntryType.Information, 1, 0);
					cad.close_WriteAllProps(FileServer.FileExists(sPath) ? FileServer.DownloadForRead(sPath) : FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference), ref pm, overwrite);
					FileServer.UploadAfterEdit(sPath, false, false);
					return true;
				}
				return false;
			}
			return false;
		}

		public Collection vuGetSheetFileNames()
		{
			return cad.vuGetSheetFileNames();
		}

		public void vuUpdatePartsList()
		{
			cad.vuUpdatePartsList();
		}

		public void vuUpdateSheet()
		{
			cad.vuUpdateSheet();
		}

		public Collection ActiveDFTGetActBackgroundsNames()
		{
			return cad.ActiveDFTGetActBackgroundsNames();
		}

		public Collection ActiveDFTGetActWorkingsNames()
		{
			return cad.ActiveDFTGetActWorkingsNames();
		}

		public string ActiveDFTGetSheetSetup(string sWorkingName)
		{
			return cad.ActiveDFTGetSheetSetup(sWorkingName);
		}

		public void im_Move_file(string OldName, string NewName)
		{
			cad.im_Move_file(OldName, NewName);
		}

		public Collection GetAll_PropertyNames()
		{
			return cad.GetAll_PropertyNames();
		}

		public AlleVia.Common.Streams.CAD_ID[] GetCAD_PropertyNames()
		{
			return cad.GetCAD_PropertyNames();
		}

		public string ActDocModelLinkFileName(int Index)
		{
			return cad.ActDocModelLinkFileName(Index);
		}

		public virtual string g_TranslatePFactoryVariableName(string sVarName)
		{
			return cad.g_TranslatePFactoryVariableName(sVarName);
		}

		/// <summary>
		/// Any exception from the back end is swallowed, so the caller gets no sign of failure.
		/// </summary>
		public void g_SetThreadDesc(string sName, string sValue, string path = null)
		{
			try
			{
				path = path ?? g_strFileName;
				cad.gen_SetThreadDesc(sName, sValue, path);
			}
			catch
			{
			}
		}

		public void g_AddVarDAS(string sVariable, string sName, string Path = null)
		{
            if (Path == null)
                Path = g_strFileName;
			cad.g_AddVarDAS(sVariable, sName, Path);
		}

		public void g_AddVarDynamic(string sVariable, string sDAS, string sName, string sValue, string Path = null)
		{
            if (Path == null)
                Path = g_strFileName;
			cad.g_AddVarDynamic(sVariable, sDAS, sName, sValue, Path);
		}

		/// <summary>
		/// g_strFileName takes the new path only after the open returns; if the open throws, the
		/// previous name stays.
		/// </summary>
		public void g_DocOpen(string path, bool OpenVisible = false)
		{
			try
			{
				bOpenAction = true;
				cad.g_DocOpen(path, OpenVisible);
				g_strFileName = path;
			}
			finally
			{
				bOpenAction = false;
			}
		}

		/// <summary>
		/// Closes without saving, then sets the default name to an empty string.
		/// </summary>
		public void g_DocClose(string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.DocumentClose(path, false);
			g_strFileName = "";
		}

		/// <summary>
		/// When the new name equals the current path ignoring case, the document is closed with
		/// saving. Otherwise it is saved under newname, and the document at newname is closed
		/// without saving. Example: A.par and a.PAR count as equal. Either way, the default name is
		/// cleared.
		/// </summary>
		public void g_SaveAsClose(string path, string newname)
		{
            if (path == null)
                path = g_strFileName;
            if (path.Equals(newname, StringComparison.InvariantCultureIgnoreCase))
            {
                cad.DocumentClose(path, true);
            } else {
            cad.g_SaveAs(path, newname);
			cad.DocumentClose(newname, false);
            }
			g_strFileName = "";
		}

		/// <summary>
		/// The default name moves to newname, so later g_ calls without a path work on the saved
		/// copy.
		/// </summary>
		public void g_SaveAs(string newname, bool preserveStatus = true, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_SaveAs(path, newname, preserveStatus);
			g_strFileName = newname;
		}

		public void g_Fit(string path = null)
		{
			if (path == null)
				path = g_strFileName;
			cad.g_Fit(path);
		}

		public bool g_SingleConfigurationFile(string path, string configurationName)
		{
            if (path == null)
                path = g_strFileName;
			return cad.g_SingleConfigurationFile(path, configurationName);
		}

		/// <summary>
		/// The result arrays are typed double[] here and passed by reference, unlike the
		/// System.Array forms above.
		/// </summary>
		public void g_ComputePhProps(int IndexModel, double Density, double Accuracy, ref double Volume, ref double Area, ref double Mass, ref double[] CenterOfGravity, ref double[] CenterOfVolume, ref double[] GlobalMomentsofInertia, ref double[] PrincipalMomentsofInertia, ref double[] PrincipalAxes, ref double[] RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_ComputePhProps(IndexModel, Density, Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, ref PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status, path);
		}

		/// <summary>
		/// PrincipalMomentsofInertia goes to the back end by value, as in the System.Array forms.
		/// </summary>
		public void g_GetPhProps(int IndexModel, ref double Density, ref double Accuracy, ref double Volume, ref double Area, ref double Mass, ref double[] CenterOfGravity, ref double[] CenterOfVolume, ref double[] GlobalMomentsofInertia, ref double[] PrincipalMomentsofInertia, ref double[] PrincipalAxes, ref double[] RadiiOfGyration, ref double RelativeAccuracyAchieved, ref int Status, string path = null)
		{
            path = path ?? g_strFileName;
			cad.g_GetPhProps(IndexModel, ref Density, ref Accuracy, ref Volume, ref Area, ref Mass, ref CenterOfGravity, ref CenterOfVolume, ref GlobalMomentsofInertia, PrincipalMomentsofInertia, ref PrincipalAxes, ref RadiiOfGyration, ref RelativeAccuracyAchieved, ref Status, path);
		}

		public void g_PutUserPhProps(double Volume, double Area, double Mass, double[] CenterOfGravity, double[] CenterOfVolume, double[] GlobalMomentsofInertia, double[] PrincipalMomentsofInertia, double[] PrincipalAxes, double[] RadiiOfGyration, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_PutUserPhProps(Volume, Area, Mass, CenterOfGravity, CenterOfVolume, GlobalMomentsofInertia, PrincipalMomentsofInertia, PrincipalAxes, RadiiOfGyration,path);
		}

		/// <summary>
		/// path has no default here, but passing null still falls back to g_strFileName.
		/// </summary>
		public bool g_IsFeatureOK(int index, ref string FeatureName, string path)
		{
            if (path == null)
                path = g_strFileName;
			return cad.gen_IsFeatureOK(index, ref FeatureName,path);
		}

		public Dictionary<string, string> g_AutoThreader(string path = null)
		{
            if (path == null)
                path = g_strFileName;
			return cad.g_AutoThreader(path);
		}

		public void g_AddFamilyMember(string sName, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_AddFamilyMember(sName,path);
		}

		public void g_SetFamilyMember(string sname, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_SetFamilyMember(sname, path);
		}

		public void g_SetLocale(long ID, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			cad.g_SetLocale(ID, path);
		}

		public bool g_ApplyMaterial(string path, AlleVia.Common.Streams.SMAPInfo si, I_PropMan pm)
		{
            if (path == null)
                path = g_strFileName;
			return cad.g_ApplyMaterial(path, si, pm);
		}

		public bool g_ApplyMaterials(List<ValueTuple<string, string, string>> PathsAndMaterialDefs)
		{
			return cad.g_ApplyMaterials(PathsAndMaterialDefs);
		}

		public bool g_AssignDocNumRev(ref string docnum, ref string revnum)
		{
			return cad.g_AssignDocNumRev(ref docnum, ref revnum);
		}

		public virtual List<int> g_SupressVariables(string Path)
		{
            if (Path == null)
                Path = g_strFileName;
			return cad.g_SupressVariables(Path);
		}

		public virtual void g_UnsupressVariables(string Path, List<int> indexes)
		{
            if (Path == null)
                Path = g_strFileName;
			cad.g_UnsupressVariables(Path, indexes);
		}

		/// <summary>
		/// Unlike most g_ methods, the path is mapped with CAD_Reference before it reaches the back
		/// end.
		/// </summary>
		public bool g_VariableEdit(string sName, string sValue, string sUnit, AlleVia.Common.Streams.UNIT_CLASS uc, string path = null)
		{
            if (path == null)
                path = g_strFileName;
			return cad.g_VariableEdit(sName, sValue, sUnit, uc, FileServer.GetCADPath(path, FileServer.CAD_ACTION.CAD_Reference));
		}

		public void g_UpdateVariables(string path = null)
		{
			if (path == null)
				path = g_strFileName;
			cad.g_UpdateVariables(path);
		}

		/// <summary>
		/// Checks every feature of the default document. A status other than 1216476310 logs a
		/// FeatureCheckException naming the feature and its FeatureStatusConstants value, and makes
		/// the result false. The loop does not stop at the first bad feature, so each one is
		/// logged, and an empty feature table returns true.
		/// </summary>
		public bool Check(LogMan lm)
		{
			bool b = false;
			b = true;
			foreach (System.Collections.DictionaryEntry fh in DocFeatureInfo(g_strFileName))
			{
				if (!(Convert.ToInt32(fh.Value) == 1216476310))
				{
					lm.Log(new FeatureCheckException(Convert.ToString(fh.Key) + ": " + ((FeatureStatusConstants)fh.Value).ToString()), LogMan.LOG_MODE.ALL);
					b = false;
				}

            }
            return b;
		}

		public Collection vu_BackgroundSheetNames()
		{
			return cad.vu_BackgroundSheetNames();
		}

		public Collection vu_BackgroundSheetSetup()
		{
			return cad.vu_BackgroundSheetSetup();
		}

		public Collection ActiveDFTBackgroundSheetSetupInfo(int i)
		{
			return cad.ActiveDFTBackgroundSheetSetupInfo(i);
		}

		public string TemplatePath {
			get { return cad.TemplatePath; }
		}

		public bool NeedFlexLMLicensing {
			get { return cad.NeedFlexLMLicensing; }
		}

		public bool Visible {
			get { return cad.Visible; }
			set { cad.Visible = value; }
		}


		#region Laser
		public void Fit()
		{
			cad.Fit();
		}



		#endregion

		#region Translator
		public bool rvmGetMainLinks(I_LinkHolder Doc, ref bool bDamagedLinksFound, ref bool bRelativeLinkCheck)
		{
			return cad.rvmGetMainLinks(Doc, bDamagedLinksFound, bRelativeLinkCheck);
		}

		public bool rvmGetMainLinks(I_LinkHolder Doc, bool bRestartRM, bool bAbsolutePath, I_DocArray GlogLnkCOll, ref bool bDamagedLinksFound, ref bool bRelativeLinkCheck)
		{
			return cad.rvmGetMainLinks(Doc, bRestartRM, bAbsolutePath, GlogLnkCOll, bDamagedLinksFound, bRelativeLinkCheck);
		}

		public void ActDocRefresh()
		{
			cad.ActDocRefresh();
		}

		public void ActDocUpdateModelLink(int ModelLinkIndex)
		{
			cad.ActDocUpdateModelLink(ModelLinkIndex);
		}

		public void ActDocUpdateBOM(int BOM)
		{
			cad.ActDocUpdateBOM(BOM);
		}


		public void SelectSetClear(int index)
		{
			cad.SelectSetClear(index);
		}

		/// <summary>
		/// Clears select set 0.
		/// </summary>
		public void SelectSetClear()
		{
			cad.SelectSetClear(0);
		}

		public int pfaGetSelectSetOccIndex()
		{
			return cad.pfaGetSelectSetOccIndex();
		}

		/// <summary>
		/// Returns a new collection with the managed form of each entry from the back end, in the
		/// same order.
		/// </summary>
		public System.Collections.Specialized.StringCollection pfaGetSelectSetOccPath()
		{
			System.Collections.Specialized.StringCollection res = new System.Collections.Specialized.StringCollection();
			System.Collections.Specialized.StringCollection old = cad.pfaGetSelectSetOccPath();
			for (int i = 0, loopTo = old.Count - 1; i <= loopTo; i++)
				res.Add(FileServer.GetManagedPath(old[i], false));
			return res;
		}

		public void ActDocOccurrenceReplace(int OccIndex, string sNewOccFileName, bool bReplaceAll, bool bColour, ref AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS err)
		{
			cad.ActDocOccurrenceReplace(OccIndex, sNewOccFileName, bReplaceAll, bColour, ref err);
		}

		public void ActDocOccurrenceReplace(string sOccName, string sNewOccFileName, bool bReplaceAll, bool bColour)
		{
			cad.ActDocOccurrenceReplace(sOccName, sNewOccFileName, bReplaceAll, bColour);
		}

		public void ActDocOccurrenceRecolour(int OccIndex)
		{
			cad.ActDocOccurrenceRecolour(OccIndex);
		}

		public void ActDocOccurrenceRecolour(string sOccName)
		{
			cad.ActDocOccurrenceRecolour(sOccName);
		}

		/// <summary>
		/// The occurrence file is mapped with CAD_Get before placing; the return value comes
		/// straight from the back end.
		/// </summary>
		public int Pf_Place(string co, bool Embed, bool simplify, ref AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			co = FileServer.GetCADPath(co, FileServer.CAD_ACTION.CAD_Get);
			return cad.pf_Place(co, Embed, simplify, ref ErrCode);
		}

		public int Pf_Place(string co, bool Embed, bool simplify, string sColorFolder, ref AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			co = FileServer.GetCADPath(co, FileServer.CAD_ACTION.CAD_Get);
			return cad.pf_Place(co, Embed, simplify, sColorFolder, ref ErrCode);
		}

		public void ActDocActualize()
		{
			cad.ActDocActualize();
		}


		#endregion
		
		#region Draw
		public void ViewBackgroundSheets()
		{
			cad.ViewBackgroundSheets();
		}

		public List<string> ActiveDFTGetModelLinksPath()
		{
			return cad.ActiveDFTGetModelLinksPath();
		}

		public void ActiveDFTActSectionSheetActivate(int iSheet)
		{
			cad.ActiveDFTActSectionSheetActivate(iSheet);
		}

		public int ActiveDFTActSectionSheetsCount()
		{
			return cad.ActiveDFTActSectionSheetsCount();
		}

		public bool vuActiveSheetHasBackground(int iSheet)
		{
			return cad.vuActiveSheetHasBackground(iSheet);
		}

		/// <summary>
		/// Uses the first registered I_PlotDraft plug-in when the interface is registered and one
		/// is found, setting printer, copies, scale and sheet before plotting; paperSize is not
		/// passed to it. Otherwise the back end prints with all the arguments, paperSize included.
		/// </summary>
		public void ActiveDocumentPrint(string strPrinter, int iCopies, int Scale, PrintRange PrintRange, int iSheet = -1, object paperSize = null)
		{
			if (SMAP.Base.RegServer.IsInterfaceAvailable(SMAP.Base.RegServer.SMAP_Interface.I_PlotDraft))
			{
				ISMAP3D.I_PlotDraft pl = null;
				pl = (ISMAP3D.I_PlotDraft)ISMAP3D.InterfaceFinder.GetFirstInterface(typeof(ISMAP3D.I_PlotDraft));
				if (!(pl == null))
				{
					pl.PrinterName = strPrinter;
					pl.Copies = iCopies;
					pl.Scale = Scale;
					pl.SheetIndex = iSheet;
					pl.Plot(CPlotOption(PrintRange));
					pl = null;
					return;
				}
			}
			cad.ActiveDocPrint(strPrinter, iCopies, Scale, PrintRange, iSheet, paperSize);
		}

		public void ActiveDFTSetSheetSetup(string sWorkingSheet, string sBackgroundSheet)
		{
			cad.ActiveDFTSetSheetSetup(sWorkingSheet, sBackgroundSheet);
		}

		public int ActiveDFTSheetsCount()
		{
			return cad.ActiveDFTSheetsCount();
		}

		public int ActiveDFTSheetDrawingViewsCount(int SheetIndex)
		{
			return cad.ActiveDFTSheetDrawingViewsCount(SheetIndex);
		}

		public bool ActiveDFTSheetIsDrawingViewUpToDate(int SheetIndex, int DrawingViewIndex)
		{
			return cad.ActiveDFTSheetIsDrawingViewUpToDate(SheetIndex, DrawingViewIndex);
		}

		public string vuActiveSheetBackgroundName(int i)
		{
			return cad.vuActiveSheetBackgroundName(i);
		}

		/// <summary>
		/// Uses default(CAD_Doc_Type) as the document type.
		/// </summary>
		public bool pf_CanPlace(string sPath)
		{
			sPath = FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference);
			return cad.pf_CanPlace(sPath, default(CAD_Doc_Type));
		}

		public bool pf_CanPlace(string sPath, CAD_Doc_Type eDocType)
		{
			sPath = FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference);
			return cad.pf_CanPlace(sPath, eDocType);
		}

		public bool pf_CanReplace(string sPath)
		{
			sPath = FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference);
			return cad.pf_CanReplace(sPath);
		}

		public bool pf_CanGenerate()
		{
			return cad.pf_CanGenerate();
		}

		public int pf_SelectSetOccIndex(short index)
		{
			return cad.pf_SelectSetOccIndex(index);
		}

		public int DefaultGenerateProperty {
			get { return cad.DefaultGenerateProperty; }
		}

		public void SetTimeouts(long OLEServerBusyTimeout, long OLERequestPendingTimeout)
		{
			cad.SetTimeouts(OLEServerBusyTimeout, OLERequestPendingTimeout);
		}

		#endregion

		/// <summary>
		/// These three handlers re-raise without logging, and none of them checks
		/// suppressOpenCloseEvents.
		/// </summary>
		private void cad_AfterActiveDocumentChange()
		{
			if (AfterActiveDocumentChange != null)
				AfterActiveDocumentChange();
		}

		/// <summary>
		/// Only this one of the three converts its path, to the managed form.
		/// </summary>
		private void cad_BeforeDocumentClose(string sPath)
		{
			if (BeforeDocumentClose != null)
				BeforeDocumentClose(FileServer.GetManagedPath(sPath));
		}

		private void cad_BeforeQuit()
		{
			if (BeforeQuit != null)
				BeforeQuit();
		}



		public bool IsAssemblyOpen()
		{
			return cad.IsAssemblyOpen();
		}

		/// <summary>
		/// Tries the CAD_Reference mapping first and then its UNC form, so a file open under either
		/// spelling counts as open.
		/// </summary>
		public bool IsDocOpen(string sPath)
		{
			string newpath = FileServer.GetCADPath(sPath, FileServer.CAD_ACTION.CAD_Reference);
			if (cad.Is_Path_Open(newpath))
				return true;
			return cad.Is_Path_Open(FileServer.GetUNCAllways(newpath));
		}

		public int OccurrenceCount(int occurrenceIndex)
		{
			return cad.OccurrenceCount(occurrenceIndex);
		}

		public void ModifyActDoc(string sVariable, string sValue, string sUnit)
		{
			cad.ModifyActDoc(sVariable, sValue, sUnit);
		}

		public void Pf_PlaceVarPar_to_ASM(string filepath, string Variable, string Value, string Unit, bool simplify, ref AlleVia.SMAP.Base.Unicad.UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			cad.pf_PlaceVarPar_to_ASM(FileServer.GetCADPath(filepath, FileServer.CAD_ACTION.CAD_Get), Variable, Value, Unit, simplify, ErrCode);
		}

		public string[] GetEnvironmentStrings()
		{
			return cad.GetEnvironmentStrings();
		}

		public bool IsActiveDocSupportedViaAPI()
		{
			return cad.IsActiveDocSupported();
		}

		public string OccFilename(int index)
		{
			return cad.OccFilename(index);
		}

		public void RestartCAD()
		{
			cad.RestartCAD();
		}

		public string GetVariable(string sName)
		{
			return cad.GetVariable(sName);
		}

		public void deleteFile(string spath)
		{
			cad.DeleteFile(spath);
		}

		public bool isExtNotToImport(string extension)
		{
			return cad.isExtNotToImport(extension);
		}

		public string FirmName {
			set { cad.FirmName = value; }
		}

		public WinState CADWindowState {
			get { return cad.CADWindowState; }
			set { cad.CADWindowState = value; }
		}

		public bool CADInteractive {
			get { return cad.CADInteractive; }
			set { cad.CADInteractive = value; }
		}

		public void CancelAction()
		{
			cad.CancelAction();
		}

		public string LNKTemplate {
			get { return cad.LNKTemplate; }
		}

		public void Write_Custom_Prop_SELSET1(string sNAme, string Value, int index = 1)
		{
			cad.Write_Custom_Prop_SELSET1(sNAme, Value, index);
		}

		/// <summary>
		/// The replacement file is mapped with CAD_Reference, while the occurrence path goes
		/// through unchanged.
		/// </summary>
		public string ActDocSubOccReplace(System.Collections.Specialized.StringCollection pOccPath, string sNewFileName, bool bReplaceAll)
		{
			return cad.ActDocSubOccReplace(pOccPath, FileServer.GetCADPath(sNewFileName, FileServer.CAD_ACTION.CAD_Reference), bReplaceAll);
		}

		public string ActDocSubOccReplace(string sOccPath, string sNewFileName, bool bReplaceAll)
		{
			return cad.ActDocSubOccReplace(sOccPath, FileServer.GetCADPath(sNewFileName, FileServer.CAD_ACTION.CAD_Reference), bReplaceAll);
		}

		public void InheritFileStatus(string sPath)
		{
			cad.InheritFileStatus(sPath);
		}

		/// <summary>
		/// The attribute marshals iuCAD as an IUnknown COM pointer when this method is called
		/// through COM.
		/// </summary>
		public void SetUpCADInstance([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)] ref object iuCAD)
		{
			cad.SetUpCADInstance(ref iuCAD);
		}

		public bool IsPart(string sPath)
		{
			return cad.IsPart(sPath);
		}



		public void rvmSaveMainLinks(I_LinkHolder Doc)
		{
			cad.rvmSaveMainLinks(Doc);
		}

		public void rvmSaveLink(I_LinkHolder Doc, int iLink, string oldLinkName)
		{
			cad.rvmSaveLink(Doc, iLink, oldLinkName);
		}

		public void rvmStartRMApp()
		{
			cad.rvmStartRMApp();
		}

		public void rvmStopRMApp()
		{
			cad.rvmStopRMApp();
		}
		#region Presenter
		public bool IsConnected()
		{
			return cad.IsConnected();
		}

		public virtual void SetDelayCompute(bool jak)
		{
			cad.SetDelayCompute(jak);
		}

		public virtual bool GetDelayCompute()
		{
			return cad.GetDelayCompute();
		}

		#endregion

		/// <summary>
		/// With the default empty name, "" is what goes to GetCADPath with CAD_Write; on a managed
		/// platform, the same name is then uploaded.
		/// </summary>
		public void RemoveFamilyPartsMembers(string sFileName = "")
		{
			cad.RemoveFamilyPartsMembers(FileServer.GetCADPath(sFileName, FileServer.CAD_ACTION.CAD_Write));
			if (SMAP.Base.Settings.ManagedPlatform)
                FileServer.UploadAfterEdit(sFileName, false, false);
		}

		/// <summary>
		/// Follows htInPlaceFiles from a name to the name it maps to, comparing upper-cased keys,
		/// until a name is not a key, and returns that name as stored. Example: with A mapped to B
		/// and B not a key, "a" gives "B". The map must hold no cycle, or the recursion never ends.
		/// </summary>
		static string GetTopClosingDoc(string fn)
		{
			if (htInPlaceFiles.Contains(fn.ToUpper()))
				return GetTopClosingDoc(htInPlaceFiles[fn.ToUpper()].ToString());
			return fn;
		}

		public void ActDocWindowHide()
		{
			cad.ActDocWindowHide();
		}

		public void ActDocWindowShow()
		{
			cad.ActDocWindowShow();
		}

		public void Disconnect()
		{
			cad.Disconnect();
		}

		/// <summary>
		/// The back end fills count and sFiles; each returned path is then replaced in place by its
		/// managed form before the back end's result is returned.
		/// </summary>
		public bool VuGetFilesTo3DUpdate(ref long count, ref string[] sFiles)
		{
			bool res = false;
			res = cad.VuGetFilesTo3DUpdate(ref count, ref sFiles);
			int i = 0;
			for (i = 0; i <= Information.UBound(sFiles, 1); i++)
				sFiles[i] = FileServer.GetManagedPath(sFiles[i]);
			return res;
		}

		public Collection GetCadDocFilter()
		{
			return cad.GetCadDocFilter();
		}

		/// <summary>
		/// Without a back end the answer is NotSupported instead of an exception.
		/// </summary>
		public VersionSupport IsCADVersionSupported()
		{
			if (cad == null)
				return VersionSupport.NotSupported;
			else
				return cad.IsCADVersionSupported();
		}

		public string[] GetAssociatedApps(bool isManagedPlatform)
		{
			return cad.GetAssociatedApps(isManagedPlatform);
		}

		public short GetDocStatus(string file)
		{
			return cad.GetDocStatus(file);
		}

		public void SetDocStatus(string file, short value)
		{
			cad.SetDocStatus(file, value);
		}

		public void UpdateMaterialTable(string sMaterial)
		{
			cad.UpdateMaterialTable(sMaterial);
		}

		public object GetMaterialDensity(string sMaterial)
		{
			return cad.GetMaterialDensity(sMaterial);
		}

		/// <summary>
		/// Maps the print range to the plot plug-in's option; any other value falls back to the
		/// current sheet.
		/// </summary>
		private ISMAP3D.PlotOption CPlotOption(PrintRange ePrintRange)
		{
			switch (ePrintRange)
			{
				case PrintRange.CurrentSheet:
					return ISMAP3D.PlotOption.PlotCurrentSheet;
				case PrintRange.AllSheets:
					return ISMAP3D.PlotOption.PlotAllSheets;
				case PrintRange.SelectedSheets:
					return ISMAP3D.PlotOption.PlotSelectedSheets;
				default:
					return ISMAP3D.PlotOption.PlotCurrentSheet;
			}
		}

	}
}
