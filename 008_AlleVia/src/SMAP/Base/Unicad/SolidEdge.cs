/*
 * Adapts a running Solid Edge application to the ICAD interface. It wraps the Solid Edge COM
 * Application object held in oApp, turns callbacks raised by an SEServerEmulator into ICAD events,
 * and exposes application and document settings as properties. The constructor subscribes handler
 * methods to the emulator's events. ConnectEvents then hooks the emulator to oApp and to the
 * document active at that moment, and disconnectEvents unhooks it. Most properties guard against a
 * null oApp and turn COM exceptions into a fallback value such as 0, false or "". The version and
 * install language are cached in fields after the first lookup that succeeds.
 */
using System;

namespace AlleVia.SMAP.Base.Unicad
{

	public partial class SolidEdge : ICAD, IDisposable
	{

		/// <summary>
		/// Source of every Solid Edge callback this class forwards. It is created in the
		/// constructor, hooked in ConnectEvents, unhooked in disconnectEvents, and disposed and set
		/// to null in Dispose.
		/// </summary>
		private SEServerEmulator oCAD6;

		/// <summary>
		/// Application COM object behind nearly every property. The event handlers that read it do
		/// so inside try blocks, and most properties check it for null first and return their
		/// fallback value instead.
		/// </summary>
		private global::SolidEdge.Framework.Interop.Application oApp;

		public event SelectSetChangedEventHandler SelectSetChanged;

		public event AfterActiveDocumentChangeEventHandler AfterActiveDocumentChange;

		public event AfterDocumentSaveEventHandler AfterDocumentSave;

		public event AfterDocumentOpenEventHandler AfterDocumentOpen;

		public event AfterCommandRunEventHandler AfterCommandRun;

		public event AfterEnvironmentActivateEventHandler AfterEnvironmentActivate;

		public event AfterNewDocumentOpenEventHandler AfterNewDocumentOpen;

		public event BeforeDocumentCloseEventHandler BeforeDocumentClose;

		public event BeforeDocumentSaveEventHandler BeforeDocumentSave;

		public event BeforeCommandRunEventHandler BeforeCommandRun;

		public event BeforeApplicationQuitEventHandler BeforeApplicationQuit;

		public event BeforeEnvironmentDeactivateEventHandler BeforeEnvironmentDeactivate;

		public event NoCADApplicationEventHandler NoCADApplication;

		public event OnPlacePartUIEventHandler OnPlacePartUI;

		public event OnFileOpenUIEventHandler OnFileOpenUI;

		public event AlleVia.SMAP.Base.Unicad.BeforeDeleteEventHandler BeforeDelete;

		public const char OCC_EDGEBAR_SEPARATOR = ':';

		/// <summary>
		/// Filter string in the "description|patterns" form used by Windows Forms file dialogs. It
		/// lists the same five extensions that IsDocAssembly through IsDocWeldment test for.
		/// </summary>
		public const string DocFilter = "(*.asm,*.dft,*.par,*.psm,*.pwd)|*.asm;*.dft;*.par;*.psm;*.pwd";
		/// <summary>
		/// ConnectEvents sets this before it hooks anything, so a second call returns at once.
		/// Because it is set first, it stays true even if hooking throws. Only disconnectEvents
		/// clears it again.
		/// </summary>
		private bool _EventsConnected;

		/// <summary>
		/// Cache for CADAppInstallLanguge. Language.Default means the lookup has not yet produced a
		/// recognised language.
		/// </summary>
		private AlleVia.Common.Language cadLang;
		private global::SolidEdge.RevisionManager.Interop.Application _seRevMan;

		/// <summary>
		/// The constructor is private, so the only ICAD instance of this class is whatever
		/// oInstance holds.
		/// </summary>
		public static ICAD Instance
		{
			get
			{
				return oInstance;
			}
		}

		/// <summary>
		/// Holds the first three dot-separated numbers of the installed version. An element 0 equal
		/// to 0 means the cache is still empty.
		/// </summary>
		private readonly int[] _CADAppVersion = new int[3];
		/// <summary>
		/// When false, SESelectSetChanged returns before raising SelectSetChanged. It is changed
		/// through EventsHandling, and no other handler reads it.
		/// </summary>
		private bool bEventsHandling = true;
		/// <summary>
		/// Temp-folder path filled in on the first read of CSPainterFileName and reused on every
		/// later read.
		/// </summary>
		private string sCSPainterFile = "";

		/// <summary>
		/// A failure to create the emulator becomes a plain Exception with a fixed message, and the
		/// original exception is not kept. Fifteen handlers are then attached. The file-open event
		/// uses the place-part delegate type, so both UI handlers share the (ref string, ref
		/// string) signature.
		/// </summary>
		private SolidEdge()
		{
			try
			{
				oCAD6 = new SEServerEmulator();
			}
			catch (Exception ex)
			{
				throw new Exception("Cannot create instance of the SEServerEmulator");
			}
			// These lines only attach handlers to the emulator. Passing oApp and a document to it
			// happens later, in ConnectEvents.
			oCAD6.evAfterActiveDocumentChange += new SEServerEmulator.evAfterActiveDocumentChangeEventHandler(SEAfterActiveDocumentChange);
			oCAD6.evAfterCommandRun += new SEServerEmulator.evAfterCommandRunEventHandler(SEAfterCommandRun);
			oCAD6.evAfterDocumentOpen += new SEServerEmulator.evAfterDocumentOpenEventHandler(SEAfterDocumentOpen);
			oCAD6.evAfterDocumentSave += new SEServerEmulator.evAfterDocumentSaveEventHandler(SEAfterDocumentSave);
			oCAD6.evAfterEnvironmentActivate += new SEServerEmulator.evAfterEnvironmentActivateEventHandler(SEAfterEnvironmentActivate);
			oCAD6.evAfterNewDocumentOpen += new SEServerEmulator.evAfterNewDocumentOpenEventHandler(SEAfterNewDocumentOpen);
			oCAD6.evBeforeCommandRun += new SEServerEmulator.evBeforeCommandRunEventHandler(SEBeforeCommandRun);
			oCAD6.evBeforeDocumentClose += new SEServerEmulator.evBeforeDocumentCloseEventHandler(SEBeforeDocumentClose);
			oCAD6.evBeforeDocumentSave += new SEServerEmulator.evBeforeDocumentSaveEventHandler(SEBeforeDocumentSave);
			oCAD6.evBeforeEnvironmentDeactivate += new SEServerEmulator.evBeforeEnvironmentDeactivateEventHandler(SEBeforeEnvironmentDeactivate);
			oCAD6.evBeforeQuit += new SEServerEmulator.evBeforeQuitEventHandler(SEBeforeQuit);
			oCAD6.evBeforeDelete += new SEServerEmulator.evBeforeDeleteEventHandler(SEBeforeDelete);
			oCAD6.evActDocSelectSetChanged += new SEServerEmulator.evActDocSelectSetChangedEventHandler(SESelectSetChanged);
			oCAD6.evOnPlacePartUI += new SEServerEmulator.evOnPlacePartUIEventHandler(SEOnPlacePartUI);
			oCAD6.evOnFileOpenUI += new SEServerEmulator.evOnPlacePartUIEventHandler(SEOnFileOpenUI);

		}

		/// <summary>
		/// REV_StopRMApp runs first, then the emulator is disposed. Setting oCAD6 to null makes a
		/// second Dispose skip the emulator.
		/// </summary>
		public void Dispose()
		{
			REV_StopRMApp();
			if (oCAD6 != null)
			{
				oCAD6.Dispose();
				oCAD6 = null;
			}
		}

		/// <summary>
		/// Passes the active document when any document is open and null otherwise, so subscribers
		/// see null after the last document closes. Any exception, whether from oApp or from a
		/// subscriber, is caught and dropped, and GC.Collect still runs afterwards.
		/// </summary>
		private void SEAfterActiveDocumentChange()
		{
			try
			{
				if (oApp.Documents.Count > 0)
				{
					try
					{
                        // Copying the event to a local before the null check means the invocation
                        // cannot hit null if a subscriber detaches between the check and the call.
                        // Every handler below uses the same pattern.
                        var es1 = AfterActiveDocumentChange;
						if (es1 != null)
							es1(oApp.ActiveDocument);
					}
					catch (Exception hh)
					{
					}
				}
				else
				{
					try
					{
                        var es2 = AfterActiveDocumentChange;
						if (es2 != null)
							es2(null);
					}
					catch (Exception exx1)
					{
					}
				}
			}
			catch (Exception expom)
			{
			}
			GC.Collect();
		}

		/// <summary>
		/// There is no try here, so an exception from a subscriber propagates back to the emulator
		/// and the GC.Collect call is skipped.
		/// </summary>
		public void SEAfterCommandRun(int theCommandID)
		{
            var e1 = AfterCommandRun;
			if (e1 != null)
				e1(theCommandID);
			GC.Collect();
		}


		public void SEAfterDocumentOpen(string sFullFileName)
		{
            var e1 = AfterDocumentOpen;
			if (e1 != null)
				e1(sFullFileName);
			GC.Collect();
		}


		/// <summary>
		/// The file name is turned into a document object through GetDocumentCOMObjectByFullName.
		/// That lookup happens only when someone has subscribed, because it sits inside the null
		/// check.
		/// </summary>
		public void SEAfterDocumentSave(string sFileName)
		{
            var es = AfterDocumentSave;
			if (es != null)
				es(GetDocumentCOMObjectByFullName(sFileName));
			GC.Collect();
		}


		/// <summary>
		/// Subscribers receive the UNICAD_ENVIRONMENTS value that locGetEnviromentFromName gives
		/// for the environment name, not the raw string.
		/// </summary>
		public void SEAfterEnvironmentActivate(string sEnvironment)
		{
            var es = AfterEnvironmentActivate;
			if (es != null)
                es(locGetEnviromentFromName(sEnvironment));
			GC.Collect();
		}


		/// <summary>
		/// Same choice between active document and null as SEAfterActiveDocumentChange, but a
		/// single try covers both the COM calls and the subscribers.
		/// </summary>
		public void SEAfterNewDocumentOpen()
		{
			try
			{
				if (oApp.Documents.Count > 0)
				{
                    var es1 = AfterNewDocumentOpen;
					if (es1 != null)
						es1(oApp.ActiveDocument);
				}
				else
				{
                    var es2 = AfterNewDocumentOpen;
					if (es2 != null)
						es2(null);
				}
			}
			catch (Exception expom)
			{
			}
			GC.Collect();
		}


        /// <summary>
        /// Raises no ICAD event; it only forces a collection.
        /// </summary>
        public void SEAfterWindowActivate(object theWindow)
		{
			GC.Collect();
		}


		public void SEBeforeCommandRun(int theCommandID)
		{
            var e1 = BeforeCommandRun;
			if (e1 != null)
				e1(theCommandID);
			GC.Collect();
		}


		public void SEBeforeDocumentClose(string sFileName)
		{
            var e1 = BeforeDocumentClose;
			if (e1 != null)
				e1(GetDocumentCOMObjectByFullName(sFileName));
			GC.Collect();
		}


		/// <summary>
		/// The ref arguments are left unchanged, so the caller keeps its own values.
		/// </summary>
		public void SEBeforeDocumentPrint(object theDocument, int hDC, ref double ModelToDC, ref int Rect)
		{
			GC.Collect();
		}


		public void SEBeforeDocumentSave(string sFileName)
		{
            var e1 = BeforeDocumentSave;
			if (e1 != null)
				e1(GetDocumentCOMObjectByFullName(sFileName));
			GC.Collect();
		}


		public void SEBeforeEnvironmentDeactivate(string sEnvironment)
		{
			System.Threading.Thread.Sleep(1);
            var e1 = BeforeEnvironmentDeactivate;
			if (e1 != null)
                e1(locGetEnviromentFromName(sEnvironment));
			GC.Collect();
		}

		/// <summary>
		/// Subscribers run first, while the application is still connected, so
		/// BeforeApplicationQuit handlers can still use it. DisconnectCADApplication runs only
		/// after they return.
		/// </summary>
		public void SEBeforeQuit()
		{
			System.Threading.Thread.Sleep(1);
            var e1 = BeforeApplicationQuit;
			if (e1 != null)
				e1();
			DisconnectCADApplication();
			GC.Collect();
		}


		/// <summary>
		/// Both ref arguments are set to null before subscribers are asked, so the emulator
		/// receives null unless a subscriber fills them in. With several subscribers, each one sees
		/// what the previous one left, and the last write wins.
		/// </summary>
		public void SEOnFileOpenUI(ref string Filename, ref string AppendToTitle)
		{
			Filename = null;
			AppendToTitle = null;
            var e1 = OnFileOpenUI;
			if (e1 != null)
				e1(ref Filename, ref AppendToTitle);
			GC.Collect();
		}


		public void SEOnPlacePartUI(ref string Filename, ref string AppendToTitle)
		{
			Filename = null;
			AppendToTitle = null;
            var e1 = OnPlacePartUI;
			if (e1 != null)
				e1(ref Filename, ref AppendToTitle);
			GC.Collect();
		}



		/// <summary>
		/// Both the file name and the numeric object type are converted before forwarding: the
		/// first into a document object, the second through locCADToUniCADObjectTypeConvertor.
		/// </summary>
		public void SEBeforeDelete(string sFileName, string sObjName, int objType)
		{
			System.Threading.Thread.Sleep(1);
            var e1 = BeforeDelete;
			if (e1 != null)
                e1(GetDocumentCOMObjectByFullName(sFileName), sObjName, locCADToUniCADObjectTypeConvertor(objType));
			GC.Collect();
		}


		/// <summary>
		/// Both branches raise SelectSetChanged with no argument, so the result does not depend on
		/// the document count. Reading oApp.Documents inside the try means a failing COM call drops
		/// the event silently.
		/// </summary>
		public void SESelectSetChanged()
		{
			System.Threading.Thread.Sleep(1);
			// This check sits before the try, so while handling is switched off there is no COM
			// call and no GC.Collect.
			if (!bEventsHandling)
			{
				return;
			}
			try
			{
				if (oApp.Documents.Count > 0)
				{
                    var e1 = SelectSetChanged;
					if (e1 != null)
						e1();
				}
				else
				{
                    var e1 = SelectSetChanged;
					if (e1 != null)
						e1();
				}
			}
			catch (Exception expom)
			{
			}
			GC.Collect();
		}

		/// <summary>
		/// This handler and the six after it match Solid Edge callback shapes but forward nothing;
		/// each only forces a collection.
		/// </summary>
		public void SEAfterAdd(object theDocument, object Object, global::SolidEdge.Framework.Interop.ObjectType Type)
		{
			GC.Collect();
		}


		public void SEAfterModify(object theDocument, object Object, global::SolidEdge.Framework.Interop.ObjectType Type, global::SolidEdge.Framework.Interop.seAssemblyEventConstants ModifyType)
		{
			GC.Collect();
		}


		public void SEAfterRecompute(object theDocument)
		{
			GC.Collect();
		}


		public void SEBeforeRecompute(object theDocument)
		{
			GC.Collect();
		}


		public void SEAfterSave()
		{
			GC.Collect();
		}


		public void SEBeforeClose()
		{
			GC.Collect();
		}


		public void SEBeforeSave()
		{
			GC.Collect();
		}



		/// <summary>
		/// The active document is read in its own try, so a failure leaves xxx null while
		/// application events are still hooked. Document events are hooked only when a document was
		/// actually obtained. Failures while hooking are swallowed by the outer catch.
		/// </summary>
		public void ConnectEvents()
		{
			if (_EventsConnected)
				return;
			_EventsConnected = true;
			try
			{
				object xxx = null;
				try
				{
					if (oApp != null)
                        xxx = oApp.ActiveDocument;
				}
				catch (Exception expom)
				{
				}

				if (oCAD6 != null)
				{
					if (oApp != null)
					{
							oCAD6.HookApplicationEvents(oApp);
					}
					if(xxx!=null)
					{
						oCAD6.HookDocumentEvents(xxx);
					}
				}

			}
			catch (Exception expom)
			{
			}
		}


		/// <summary>
		/// Clears the flag so the next ConnectEvents hooks again. It dereferences oCAD6 without a
		/// check, so it must run before Dispose sets that field to null.
		/// </summary>
		private void disconnectEvents()
		{
            oCAD6.UnHookEvents();
			_EventsConnected = false;
		}


		/// <summary>
		/// True when CADAppCOMObject returns an object, which means reading oApp.Name succeeded.
		/// </summary>
		public bool CADAppConnected
		{
			get
			{
				return CADAppCOMObject != null;
			}
		}


		/// <summary>
		/// Reading oApp.Name serves only as a probe; the comparison result is ignored. A null oApp
		/// or an unreachable COM server throws there and yields null, otherwise oApp is returned.
		/// </summary>
		public object CADAppCOMObject
		{
			get
			{
				try
				{
					if (oApp.Name != "")
					{
					}
					return oApp;
				}
				catch (Exception expom)
				{
					return null;
				}
			}
		}


		/// <summary>
		/// Returns -1 rather than 0 on failure, so callers can tell that no window handle was
		/// obtained.
		/// </summary>
		public int CADAppHWnd
		{
			get
			{
				try
				{
					return oApp.hWnd;
				}
				catch (Exception expom)
				{
					return -1;
				}
			}
		}


		/// <summary>
		/// Points at SECSPainter.lpg in the folder of the running executable.
		/// </summary>
		public string CSPainterInstallFileName
		{
			get
			{
                return FileServer.BuildPath(FileServer.GetParentFolderName(System.Windows.Forms.Application.ExecutablePath), "SECSPainter.lpg");
			}
		}



		public string CSPainterInstallName
		{
			get
			{
				return CSPainterInstallFileName;
			}
		}



		/// <summary>
		/// On the first call, the path is built in the temp folder under a fixed name, and the
		/// install file is copied there only if nothing already exists at that path. The field is
		/// assigned before the copy, so if the copy throws, this call returns "" but later calls
		/// return the cached path without copying again.
		/// </summary>
		public string CSPainterFileName
		{
			get
			{
				try
				{
					if (string.IsNullOrEmpty(this.sCSPainterFile))
					{
						string name = "CBE24EF8D172439BBC022017FF65212A.par";
						this.sCSPainterFile = FileServer.BuildPath(FileServer.GetTempDirectory(), name);
						if (!FileServer.FileExists(this.sCSPainterFile))
						{
							FileServer.Copy(this.CSPainterInstallFileName, this.sCSPainterFile, true);
						}
					}
					return this.sCSPainterFile;
				}
				catch (Exception ex)
				{
					return "";
				}
			}
		}



		public bool IsSupported
		{
			get
			{
				return true;
			}
		}


		/// <summary>
		/// The extension is returned without a dot and in lower case. The IsDoc* methods upper-case
		/// extensions before comparing, while CADDraftFileExtension and GetDocumentExtension return
		/// upper case.
		/// </summary>
		public string CADAssemblyFileExtension
		{
			get
			{
				return "asm";
			}
		}



		public string CADPartFileExtension
		{
			get
			{
				return "par";
			}
		}



		public string CADSheetMetalFileExtension
		{
			get
			{
				return "psm";
			}
		}



		public string CADName
		{
			get
			{
				return "SolidEdge";
			}
		}


		/// <summary>
		/// When oApp is null, it first calls ConnectToCADApplication(true). If reading the active
		/// document throws, it returns null when there is no application or no open document.
		/// Otherwise it keeps retrying.
		/// </summary>
		public object ActiveDocument
		{
			get
			{
				try
				{

					if (oApp == null)
                        ConnectToCADApplication(true);

					return oApp.ActiveDocument;
				}
				catch (Exception expom)
				{

					try
					{
						if (oApp == null || oApp.Documents.Count == 0)
						{
							return null;
						}
					}
					catch
					{
					}
					// z runs from 0 to 19, giving 20 attempts with 10 ms sleeps, or about 200 ms
					// of waiting before it gives up and returns null.
					for (int z = 0; z <= 19; z++)
					{
						System.Threading.Thread.Sleep(10);
						try
						{
							return oApp.ActiveDocument;
						}
						catch
						{
						}
					}
				}
				return null;
			}
		}


		/// <summary>
		/// Like the other CADApp* get/set pairs below, the getter returns its fallback (false here)
		/// and the setter does nothing when oApp is null or the COM call throws.
		/// </summary>
		public bool CADAppScreenUpdating
		{
			get
			{
				try
				{
					if (oApp != null)
						return oApp.ScreenUpdating;
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
						oApp.ScreenUpdating = value;
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppDelayCompute
		{
			get
			{
				try
				{
					if (oApp != null)
						return oApp.DelayCompute;
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
						oApp.DelayCompute = value;
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppInteractive
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.Interactive;
					}
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.Interactive = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		/// <summary>
		/// The active window is cast to a Solid Edge Window. A failure in the cast or the COM call
		/// gives 0.
		/// </summary>
		public int ActDocWindowState
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return Convert.ToInt32(((global::SolidEdge.Framework.Interop.Window)oApp.ActiveWindow).WindowState);
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						((global::SolidEdge.Framework.Interop.Window)oApp.ActiveWindow).WindowState = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		/// <summary>
		/// Convert.ToInt16 throws OverflowException for values outside -32768..32767, and the catch
		/// turns that into 0 as well.
		/// </summary>
		public short CADAppWindowState
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return Convert.ToInt16(oApp.WindowState);
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.WindowState = (int)value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public int CADAppWindowHeight
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.Height;
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.Height = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public int CADAppWindowWidth
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.Width;
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.Width = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppVisible
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.Visible;
					}
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.Visible = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		/// <summary>
		/// A null application and a COM failure both give UNICAD_ENVIRONMENT_nothings.
		/// </summary>
		public UNICAD_ENVIRONMENTS CADActiveEnvironment
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return locGetEnviromentFromName(oApp.ActiveEnvironment);
					}
					return UNICAD_ENVIRONMENTS.UNICAD_ENVIRONMENT_nothings;
				}
				catch (Exception expom)
				{
					return UNICAD_ENVIRONMENTS.UNICAD_ENVIRONMENT_nothings;
				}
			}
		}


		public int CADAppStatusBarActive
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.ActiveStatusBarPart;
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.ActiveStatusBarPart = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppStatusBarDelayUpdate
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.StatusBarDelayUpdate;
					}
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.StatusBarDelayUpdate = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public int CADAppStatusBarHeight
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.StatusBarHeight;
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
		}


		public int CADAppStatusBarPartCount
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.StatusBarPartCount;
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.StatusBarPartCount = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public int CADAppStatusBarPartWidth
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.StatusBarPartWidth;
					}
				}
				catch (Exception expom)
				{
				}
				return 0;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.StatusBarPartWidth = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppStatusBarVisible
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.StatusBarVisible;
					}
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.StatusBarVisible = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		/// <summary>
		/// Uses "" rather than null as the fallback in both the null-application and the failure
		/// case.
		/// </summary>
		public string CADAppStatusBarText
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.StatusBar;
					}
					return "";
				}
				catch (Exception expom)
				{
					return "";
				}
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.StatusBar = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppDisplayAlerts
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.DisplayAlerts;
					}
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.DisplayAlerts = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public bool CADAppEdgeBarVisible
		{
			get
			{
				try
				{
					if (oApp != null)
					{
						return oApp.EdgeBarVisible;
					}
				}
				catch (Exception expom)
				{
				}
				return false;
			}
			set
			{
				try
				{
					if (oApp != null)
					{
						oApp.EdgeBarVisible = value;
					}
				}
				catch (Exception expom)
				{
				}
			}
		}


		public int CADAppDocumentsCount
		{
			get
			{
				try
				{
					if (oApp == null)
					{
						return 0;
					}
					return oApp.Documents.Count;
				}
				catch (Exception expom)
				{
					return 0;
				}
			}
		}


		/// <summary>
		/// The same lCeiling variable receives all nine leading camera outputs, and they are
		/// discarded, as is the perspective flag; only the last argument, the scale, is returned.
		/// There is no try, so COM failures propagate. It returns 1 only when oApp is null.
		/// </summary>
		public double CADAppActiveViewScale
		{
			get
			{
				double lCeiling = 0;
				bool lPersp = false;
				double lScale = 0;

				if (oApp != null)
				{
					((global::SolidEdge.Framework.Interop.Window)oApp.ActiveWindow).View.GetCamera(ref lCeiling, ref lCeiling, ref lCeiling, ref lCeiling, ref lCeiling, ref lCeiling, ref lCeiling, ref lCeiling, ref lCeiling, ref lPersp, ref lScale);
					return lScale;
				}
				return 1d;
			}
		}



		public int[] CADAppVersion
		{
			get
			{
				try
				{
					if (_CADAppVersion[0] == 0)
					{
                        string[] vss = (new global::SolidEdge.InstallData.Interop.SEInstallDataClass()).GetVersion().Split('.');
						for (int i = 0; i <= 2; i++)
						{
							int res;
							if (int.TryParse(vss[i], out res))
							{
								_CADAppVersion[i] = res;
							}
						}
					}

				}
				catch (Exception expom)
				{
				}
				return _CADAppVersion;
			}
		}



		/// <summary>
		/// Sources are tried in this order until one gives a non-zero LCID: the current-user key
		/// from getSEUILangST10Plus, then the InstalledLanguage value under the local-machine key
		/// for the major version, then GetLanguageID from the install data.
		/// </summary>
		public AlleVia.Common.Language CADAppInstallLanguge
		{
			get
			{
				if (cadLang == AlleVia.Common.Language.Default)
				{
					try
					{
						int lcid = getSEUILangST10Plus();
						if (lcid == 0)
						{
							try
							{
								Microsoft.Win32.RegistryKey vRegKey;
								// Only the major version, CADAppVersion[0], goes into the key
								// path. The 64-bit view is tried first, then the Wow6432Node view.
								vRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey((@"Software\Unigraphics Solutions\Solid Edge\Version " + Convert.ToString(CADAppVersion[0])) + "\\CurrentVersion", false);
								if (vRegKey == null)
								{
									vRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey((@"Software\Wow6432Node\Unigraphics Solutions\Solid Edge\Version " + Convert.ToString(CADAppVersion[0])) + "\\CurrentVersion", false);
								}
								if (!(vRegKey == null))
								{
									lcid = Convert.ToInt32(vRegKey.GetValue("InstalledLanguage", 0));
									vRegKey.Close();
								}
							}
							catch (Exception expom)
							{
							}
						}
						if (lcid == 0)
						{
							lcid = (new global::SolidEdge.InstallData.Interop.SEInstallDataClass()).GetLanguageID();
						}

						// Only a recognised language is cached. If LangFromLCID gives Language.Default,
						// the UI language is returned but not stored, so the lookup runs again on
						// the next call.
						cadLang = AlleVia.Common.LRS.LangFromLCID(lcid);
						if (cadLang == AlleVia.Common.Language.Default)
							return SMAP.Base.LocalLRS.LangUI;
					}
					catch (Exception expom)
					{
						return SMAP.Base.LocalLRS.LangUI;
					}
				}
				return cadLang;
			}
		}


		/// <summary>
		/// Picks one of two current-user registry paths by comparing the major version with 219,
		/// then reads RuntimeLanguage. It returns 0 when the key is missing or the value is absent.
		/// There is no try, so a conversion error reaches the caller's catch.
		/// </summary>
		private int getSEUILangST10Plus()
		{

			Microsoft.Win32.RegistryKey vRegKey;
			int version;
			version = CADAppVersion[0];
			if (version >= 219)
			{
				vRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Siemens\Standard Parts\Version " + version.ToString(), false);
			}
			else
			{
				vRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@"Software\Unigraphics Solutions\Standard Parts\Version " + version.ToString(), false);
			}
			if (vRegKey == null)
			{
				return 0;
			}
			int lcid;
			lcid = Convert.ToInt32(vRegKey.GetValue("RuntimeLanguage", 0));
			vRegKey.Close();
			return lcid;
		}


		/// <summary>
		/// Returns the constant CAD_ID_MAX unchanged.
		/// </summary>
		public int GetCadIDMaximum()
		{
			return CAD_ID_MAX;
		}


		public void OpenDynamicAttributes(object oDoc)
		{
		}



		/// <summary>
		/// Reports success whatever the arguments, and bWriteChanges is not read.
		/// </summary>
		public bool CloseDynamicAttributes(object oDoc, bool bWriteChanges)
		{
			return true;
		}


		/// <summary>
		/// Only SESelectSetChanged reads this flag. Setting it to false stops SelectSetChanged from
		/// being raised and leaves all other events untouched.
		/// </summary>
		public bool EventsHandling
		{
			get
			{
				return bEventsHandling;
			}
			set
			{
				bEventsHandling = value;
			}
		}


		/// <summary>
		/// Upper case, unlike the assembly, part and sheet-metal extension properties.
		/// </summary>
		public string CADDraftFileExtension
		{
			get
			{
				return "DFT";
			}
		}


		/// <summary>
		/// COM collections here are 1-based, so Item(1) is the document's first window. A null
		/// document is ignored, but cast or COM failures propagate.
		/// </summary>
		public void FitDocumentWindow(object oDoc)
		{
			if (oDoc != null)
			{
				((global::SolidEdge.Framework.Interop.Window)((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oDoc).Windows.Item(1)).View.Fit();
			}
		}


		/// <summary>
		/// Each variable or dimension, except the two physical-property entries, gets its current
		/// formula written back to itself, or its value when the formula is empty. After the loop
		/// the document is recomputed once.
		/// </summary>
		public void UpdateVariables(object oDoc)
		{
			global::SolidEdge.Framework.Interop.Variables vvars = null;
			object v = null;
			try
			{
				if (oDoc != null)
				{
					vvars = SEObjectFunctions.GetDocumentVariables(oDoc);
					if (vvars != null)
					{
						for (int i = 1; i <= vvars.Count; i++)
						{
							v = vvars.Item(i);
							try
							{
								try
								{
									// Entries that are neither a variable nor a Dimension are
									// skipped but still released in the finally block. An
									// exception on one entry is swallowed, so the loop continues
									// with the next.
									if (v is global::SolidEdge.Framework.Interop.variable)
									{
										if (((global::SolidEdge.Framework.Interop.variable)v).Name != "PhysicalProperties_Density" && ((global::SolidEdge.Framework.Interop.variable)v).Name != "PhysicalProperties_Accuracy")
										{
											if (((global::SolidEdge.Framework.Interop.variable)v).Formula.Length > 0)
											{
												((global::SolidEdge.Framework.Interop.variable)v).Formula = ((global::SolidEdge.Framework.Interop.variable)v).Formula;
											}
											else
											{
												((global::SolidEdge.Framework.Interop.variable)v).Value = ((global::SolidEdge.Framework.Interop.variable)v).Value;
											}
										}
									}
									else if (v is global::SolidEdge.FrameworkSupport.Interop.Dimension)
									{
										if (((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).get_Name(Type.Missing) != "PhysicalProperties_Density" && ((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).get_Name(Type.Missing) != "PhysicalProperties_Accuracy")
										{
											if (((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).Formula.Length > 0)
											{
												((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).Formula = ((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).Formula;
											}
											else
											{
												((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).Value = ((global::SolidEdge.FrameworkSupport.Interop.Dimension)v).Value;
											}
										}
									}
								}
								catch (Exception expom)
								{
								}
							}
							finally
							{
								// Releasing each item right away drops its runtime callable
								// wrapper reference rather than waiting for a collection.
								if (v != null)
								{
									System.Runtime.InteropServices.Marshal.ReleaseComObject(v);
								}
							}
						}
						// Runs only when the variables collection was obtained, and only after
						// every entry has been handled.
						SEObjectFunctions.DocumentRecompute(oDoc);
					}
				}
			}
			catch (Exception expom)
			{
			}
			finally
			{
				if (vvars != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(vvars);
				}
			}
		}


		/// <summary>
		/// The guard checks only that the application has some open document, not that oDoc is one
		/// of them. The cast and the window lookup can throw to the caller.
		/// </summary>
		public void SetDocumentWindowVisibility(object oDoc, bool Visible)
		{

			if (CADAppDocumentsCount > 0)
			{
				((global::SolidEdge.Framework.Interop.Window)((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oDoc).Windows.Item(1)).Visible = Visible;
			}
		}


		/// <summary>
		/// Returns false for any exception, including a bad index or a document with no select set.
		/// </summary>
		public bool SelectSetRemoveItem(object oDoc, int Index)
		{
			try
			{
				SEObjectFunctions.GetDocumentSelectSet(oDoc).Remove(Index);
				return true;
			}
			catch (Exception expom)
			{
				return false;
			}
		}


		/// <summary>
		/// The extension is upper-cased before comparing, so "Frame.asm" and "FRAME.ASM" both
		/// count; the same holds for the four methods below.
		/// </summary>
		public bool IsDocAssembly(string sFile)
		{
			return FileServer.GetExtensionName(sFile).ToUpper() == "ASM";
		}


		public bool IsDocDraft(string sFile)
		{
			return FileServer.GetExtensionName(sFile).ToUpper() == "DFT";
		}


		public bool IsDocPart(string sFile)
		{
			return FileServer.GetExtensionName(sFile).ToUpper() == "PAR";
		}


		public bool IsDocSheetMetal(string sFile)
		{
			return FileServer.GetExtensionName(sFile).ToUpper() == "PSM";
		}


		public bool IsDocWeldment(string sFile)
		{
			return FileServer.GetExtensionName(sFile).ToUpper() == "PWD";
		}


		/// <summary>
		/// If the document is already open, only its Status is set, and errors are swallowed.
		/// Otherwise it is opened, changed, saved and closed. Waits and a release follow, and any
		/// failure on that path propagates. The id is cast to DocumentStatus without a range check.
		/// </summary>
		public virtual void SetStatus(string sFileName, int id)
		{
            global::SolidEdge.Framework.Interop.SolidEdgeDocument oDoc = (global::SolidEdge.Framework.Interop.SolidEdgeDocument)GetDocumentCOMObjectByFullName(sFileName);
			if ((oDoc == null))
			{
                oDoc = (global::SolidEdge.Framework.Interop.SolidEdgeDocument)OpenTopLevelDocument(sFileName, false);
				oDoc.Status = (global::SolidEdge.Framework.Interop.DocumentStatus)id;

				oDoc.Save();
				oDoc.Close();
				GC.Collect();
				GC.WaitForPendingFinalizers();
                SMAP.Base.Utils.Sleep(100);
                SMAP.Base.Utils.MagicWaitFor("edge");
				System.Runtime.InteropServices.Marshal.ReleaseComObject(oDoc);
				oDoc = null;
			}
			else
			{
				try
				{
					oDoc.Status = (global::SolidEdge.Framework.Interop.DocumentStatus)id;
				}
				catch (Exception expom)
				{
				}
			}
		}

        /// <summary>
        /// Casts and assigns with no catch, so a non-document object or a COM error reaches the
        /// caller.
        /// </summary>
        public void SetStatus(object CADObject, int status)
		{
            ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)CADObject).Status = (global::SolidEdge.Framework.Interop.DocumentStatus)status;
		}

		public string CADAppInstallPath()
		{
			try
			{
				return (new global::SolidEdge.InstallData.Interop.SEInstallDataClass()).GetInstalledPath();
			}
			catch (Exception expom)
			{
				return "";
			}
		}


		public void CADAppSetTimeouts(int OLEServerBusyTimeout, int OLERequestPendingTimeout)
		{
			try
			{
				if (oApp != null)
				{
					oApp.SetOLEServerBusyTimeout(OLEServerBusyTimeout);
					oApp.SetOLERequestPendingTimeout(OLERequestPendingTimeout);
				}
			}
			catch (Exception expom)
			{
			}
		}


		/// <summary>
		/// oObject is passed by ref, but it is a copy of the caller's reference, so anything
		/// ObjectDelete writes back to it does not reach the caller.
		/// </summary>
		public void DeleteObject(object oObject)
		{
			SEObjectFunctions.ObjectDelete(ref oObject);
		}


        /// <summary>
        /// Any failure reports the document as read-only, so callers lean toward not writing.
        /// </summary>
        public bool GetDocumentReadOnlyState(object oDoc)
		{
			try
			{
				return ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oDoc).ReadOnly;
			}
			catch (Exception expom)
			{
				return true;
			}
		}


        public string GetDocumentCreatedVersion(object oDoc)
		{
			try
			{
				return ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oDoc).CreatedVersion;
			}
			catch
			{
				return "";
			}
		}


        public string GetDocumentLastSavedVersion(object oDoc)
		{
			try
			{
				return ((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oDoc).LastSavedVersion;
			}
			catch
			{
				return "";
			}
		}


        /// <summary>
        /// The document's CreationLocale LCID is mapped through LangFromLCID. Any failure gives
        /// Language.Default.
        /// </summary>
        public AlleVia.Common.Language GetDocumentCreationLocale(object oDoc)
		{
			try
			{
				return AlleVia.Common.LRS.LangFromLCID(((global::SolidEdge.Framework.Interop.SummaryInfo)((global::SolidEdge.Framework.Interop.SolidEdgeDocument)oDoc).SummaryInfo).CreationLocale);
			}
			catch
			{
				return AlleVia.Common.Language.Default;
			}
		}


        /// <summary>
        /// Synchronous and ordinary variants of the same kind share one extension. Unknown types
        /// and failures both give "".
        /// </summary>
        public string GetDocumentExtension(object oDoc)
		{
			try
			{
				switch (SEObjectFunctions.GetDocumentType(oDoc))
				{
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igAssemblyDocument:
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSyncAssemblyDocument:
						return "ASM";
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igDraftDocument:
						return "DFT";
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igPartDocument:
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSyncPartDocument:
						return "PAR";
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSheetMetalDocument:
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igSyncSheetMetalDocument:
						return "PSM";
					case global::SolidEdge.Framework.Interop.DocumentTypeConstants.igWeldmentAssemblyDocument:
						return "PWD";
					default:
						return "";
				}
			}
			catch (Exception ex)
			{
				return "";
			}
		}


        /// <summary>
        /// Failures are swallowed, so callers cannot tell whether the select set was cleared.
        /// </summary>
        public void SelectSetDelete(object oDoc)
		{
			try
			{
				SEObjectFunctions.GetDocumentSelectSet(oDoc).Delete();
			}
			catch (Exception expom)
			{
			}
		}


	}
}
