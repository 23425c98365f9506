/*
 * Adapts a Solid Edge session to the BaseCad interface by working through the Unicad.SolidEdge
 * singleton, and casts its COM objects to Solid Edge interop types where Unicad offers no helper.
 * Assigning the oUnicad property subscribes private handlers to Unicad events. Those handlers turn
 * the events into the base class's on… notifications, usually passing document names after
 * GetFileNameWithoutFamily. A document close is reported in two steps: BeforeDocumentClose records
 * the name in sClosingDoc, and a later environment deactivation reports it and clears it. Placing
 * into an assembly temporarily swaps the place-part UI handler and unhooks AfterCommandRun, then
 * restores both in a finally block.
 */
using AlleVia.Common.Streams;
using SolidEdge.Draft.Interop;
using SolidEdge.Framework.Interop;
using SolidEdge.InstallData.Interop;
using SolidEdge.Part.Interop;
using SolidEdge.RevisionManager.Interop;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Unicad;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Linq;
using SolidEdgeAssembly = SolidEdge.Assembly.Interop;
using SolidEdgePart = SolidEdge.Part.Interop;
using Application = SolidEdge.Framework.Interop.Application;

namespace AlleVia.SMAP.Base.Cad
{
	public partial class SolidEdge : BaseCad
	{
		/// <summary>
		/// Backing field, written only through oUnicad so that event subscriptions stay paired with
		/// the instance held.
		/// </summary>
		private Unicad.SolidEdge _oUnicad;
		internal Unicad.SolidEdge oUnicad
		{
			get { return _oUnicad; }
			// Every handler is detached from the old instance before the new one is stored and
			// attached. Replacing the instance or assigning null therefore leaves no subscription
			// behind, and reassigning the same instance leaves exactly one subscription per event.
			set
			{
				if (_oUnicad != null)
				{
					_oUnicad.AfterDocumentSave -= oUnicad_AfterDocumentSave;
					_oUnicad.AfterDocumentOpen -= oUnicad_AfterDocumentOpen;
					_oUnicad.AfterNewDocumentOpen -= oUnicad_AfterNewDocumentOpen;
					_oUnicad.AfterActiveDocumentChange -= oUnicad_AfterActiveDocumentChange;
					_oUnicad.BeforeCommandRun -= oUnicad_BeforeCommandRun;
					_oUnicad.AfterCommandRun -= oUnicad_AfterCommandRun;
					_oUnicad.BeforeDocumentSave -= oUnicad_BeforeDocumentSave;
					_oUnicad.BeforeEnvironmentDeactivate -= oUnicad_BeforeEnvironmentDeactivate;
					_oUnicad.OnPlacePartUI -= oUnicad_OnPlacePartUI;
					_oUnicad.BeforeDocumentClose -= oUnicad_BeforeDocumentClose;
					_oUnicad.BeforeApplicationQuit -= oUnicad_BeforeApplicationQuit;
				}
				_oUnicad = value;
				if (_oUnicad != null)
				{
					_oUnicad.AfterDocumentSave += oUnicad_AfterDocumentSave;
					_oUnicad.AfterDocumentOpen += oUnicad_AfterDocumentOpen;
					_oUnicad.AfterNewDocumentOpen += oUnicad_AfterNewDocumentOpen;
					_oUnicad.AfterActiveDocumentChange += oUnicad_AfterActiveDocumentChange;
					_oUnicad.BeforeCommandRun += oUnicad_BeforeCommandRun;
					_oUnicad.AfterCommandRun += oUnicad_AfterCommandRun;
					_oUnicad.BeforeDocumentSave += oUnicad_BeforeDocumentSave;
					_oUnicad.BeforeEnvironmentDeactivate += oUnicad_BeforeEnvironmentDeactivate;
					_oUnicad.OnPlacePartUI += oUnicad_OnPlacePartUI;
					_oUnicad.BeforeDocumentClose += oUnicad_BeforeDocumentClose;
					_oUnicad.BeforeApplicationQuit += oUnicad_BeforeApplicationQuit;
				}
			}
		}

		/// <summary>
		/// When true, locOnAfterDocumentClose returns at once and keeps any recorded closing name.
		/// </summary>
		private bool bIgnoreAfterClose = false;
		/// <summary>
		/// Holds the trimmed name of the document being closed, from BeforeDocumentClose until
		/// locOnAfterDocumentClose reports it. An empty string means no close is pending.
		/// </summary>
		private string sClosingDoc
		{
			get { return xsClosingDoc; }
			set { xsClosingDoc = value; }
		}

		private const string strUseFileName = "File name";
		private const string strDelEntry = "Delete entry";
		public const string VERB_VIEW_AND_MARKUP = "Revision Manager";

		private readonly string[] Prop_STR_C = new[] { "Title", "Subject", "Author", "Keywords", "Comments", "Category", "Company", "Manager", "DocN", "RevN", "ProjName", "Matros" };
		private readonly string[] AssociatedApps = new[] { "Solid Edge", "Design Manager", "SE Viewer" };
		/// <summary>
		/// Uppercase extensions without a dot, used by IsExtSupp. strExtensions returns this same
		/// array instance, so a caller that writes into it changes which extensions are accepted.
		/// </summary>
		private readonly string[] strExtSupp = new[] { "ASM", "DFT", "PAR", "PSM", "PWD" };
		/// <summary>
		/// Set by Pf_place_TO_Asm to the path being placed, before the occurrence is added.
		/// </summary>
		private string sPendingPath = "";
		private string sFirmName = "";
		private string xsClosingDoc = "";

		/// <summary>
		/// The property assignment below also subscribes all event handlers. Any failure while
		/// getting the singleton is rethrown as a CADException with a fixed message, and the caught
		/// exception is not attached to it.
		/// </summary>
		public SolidEdge()
		{
			nCadType = CAD_TYPE.UCCT_SOLIDEDGE;
			try
			{
				oUnicad = (Unicad.SolidEdge)Unicad.SolidEdge.Instance;
			}
			catch (Exception ex)
			{
				throw new CADException("Solidedge.Constructor - cannot create object 'LP.Common.Unicad.SolidEdge'");
			}
		}

		private void oUnicad_AfterDocumentSave(object Document)
		{
			onAfterDocSave();
		}

		private void oUnicad_AfterDocumentOpen(string sFullFileName)
		{
			onAfterDocOpen(sFullFileName);
		}

		private void oUnicad_AfterNewDocumentOpen(object Document)
		{
			onAfterNewDocumentOpen();
		}

		private void oUnicad_AfterActiveDocumentChange(object Document)
		{
			onAfterActiveDocumentChange();
		}

		/// <summary>
		/// Routes by command ID. One ID raises the file-new notification. One group raises
		/// in-place-edit with the first selected occurrence's name, one ID raises transfer for the
		/// active document, and another group raises update-all-links. Two IDs raise nothing, and
		/// every other ID is forwarded as is.
		/// </summary>
		private void oUnicad_BeforeCommandRun(int theCommandID)
		{
			switch (theCommandID)
			{
				case 45108:
					{
						// The same variable is passed for both ref parameters, so a value a
						// handler writes to one appears in the other, and both are discarded
						// afterwards.
						string s = "";
						onOnFileNewUI(ref s, ref s);
						break;
					}

				case 10491:
				case 40508:
				case 40559:
				case 57872:
				case 57873:
					{
						string strItem = "";
						// If the selection lookup fails, strItem stays empty and the in-place-edit
						// notification below is skipped.
						try
						{
							strItem = oUnicad.GetFileNameWithoutFamily(GetSelectedOccurrenceFullName(1));
						}
						catch (Exception ex)
						{
						}

						if (Strings.Len(strItem) > 0)
							onBeforeInPlaceEdit(strItem);
						break;
					}

				case 32809:
					{
						onBeforeTransfer(oUnicad.GetFileNameWithoutFamily(oUnicad.GetDocumentFullName(oUnicad.ActiveDocument)));
						break;
					}

				case 33068:
				case 40236:
				case 40256:
					{
						onBeforeUpdateAllLinks(oUnicad.GetFileNameWithoutFamily(oUnicad.GetDocumentFullName(oUnicad.ActiveDocument)));
						break;
					}

				case 40212:
				case 40214:
					break;
				default:
					{
						onBeforeCommandRun(theCommandID);
						break;
					}
			}
			// Stored only after the dispatch, so the notifications raised above still see the
			// previous command's ID in beforeCommandID.
			beforeCommandID = theCommandID;
		}

		private int beforeCommandID;

		private void oUnicad_AfterCommandRun(int theCommandID)
		{
			onAfterCommandRun(theCommandID);
		}

		private void oUnicad_BeforeDocumentSave(object oDoc)
		{
			// Casts the event argument to SolidEdgeDocument; an argument of any other type throws
			// an InvalidCastException.
			onBeforeDocSave(this.oUnicad.GetFileNameWithoutFamily(((SolidEdgeDocument)oDoc).FullName));
		}

		private void oUnicad_BeforeEnvironmentDeactivate(Unicad.UNICAD_ENVIRONMENTS Environment)
		{
			// Any environment except UNICAD_ENVIRONMENT_nothings flushes the pending close report.
			if (Environment != Unicad.UNICAD_ENVIRONMENTS.UNICAD_ENVIRONMENT_nothings)
			{
				locOnAfterDocumentClose();
			}
		}

		private void oUnicad_BeforeWindowDeactivate(object theWindow)
		{
			locOnAfterDocumentClose();
		}

		private void oUnicad_OnCreateInPlacePartUI(ref string Filename, ref string AppendToTitle, ref string Template)
		{
			onOnCreateInPlacePartUI(ref Filename, ref AppendToTitle, ref Template);
		}

		private void oUnicad_OnFileNewUI(ref string Filename, ref string AppendToTitle)
		{
			onOnFileNewUI(ref Filename, ref AppendToTitle);
		}

		/// <summary>
		/// Maps the numeric document type: 1 is part, 2 draft, 3 and 7 assembly, 4 sheet metal, 6
		/// weldment, and 5 or any other value a general document. For example, 7 gives
		/// CAD_DOC_ASSY.
		/// </summary>
		private void oUnicad_OnFileNewUIDoc(int DocumentType, ref string Filename, ref string AppendToTitle)
		{
			CAD_Doc_Type dtype = CAD_Doc_Type.CAD_DOC_UNKNOWN;
			switch (DocumentType)
			{
				case 1:
					dtype = CAD_Doc_Type.CAD_DOC_PART;

					break;
				case 2:
					dtype = CAD_Doc_Type.CAD_DOC_DRAFT;

					break;
				case 3:
					dtype = CAD_Doc_Type.CAD_DOC_ASSY;

					break;
				case 4:
					dtype = CAD_Doc_Type.CAD_DOC_SHEETMETAL;

					break;
				case 6:
					dtype = CAD_Doc_Type.CAD_DOC_WELDMENT;

					break;
				case 7:
					dtype = CAD_Doc_Type.CAD_DOC_ASSY;

					break;
				default:
					dtype = CAD_Doc_Type.CAD_DOC_DOCUMENT;
					break;
			}
			onOnFileNewUIDoc(dtype, ref Filename, ref AppendToTitle);
		}

		private void oUnicad_OnFileOpenUI(ref string Filename, ref string AppendToTitle)
		{
			onOnFileOpenUI(ref Filename, ref AppendToTitle);
		}

		private void oUnicad_OnFileSaveAsUI(ref string Filename, ref string AppendToTitle)
		{
			onOnFileSaveAsUI(ref Filename, ref AppendToTitle);
		}

		private void oUnicad_OnPlacePartUI(ref string Filename, ref string AppendToTitle)
		{
			onOnPlacePartUI(ref Filename, ref AppendToTitle);
		}

		private void oUnicad_BeforeDocumentClose(object oDoc)
		{
			// Only paths that Is_Path_Open reports as open are recorded. The name is stored before
			// onBeforeDocumentClose runs, so the later after-close report uses exactly the same
			// trimmed string.
			if (this.Is_Path_Open(oUnicad.GetDocumentFullName(oDoc)))
			{
				sClosingDoc = this.oUnicad.GetFileNameWithoutFamily(oUnicad.GetDocumentFullName(oDoc)).Trim();
				onBeforeDocumentClose(sClosingDoc);
			}
		}

		/// <summary>
		/// Reports each recorded close at most once. An exception from onAfterDocumentClose is
		/// swallowed, and sClosingDoc is cleared even then, so repeated deactivation events do not
		/// report the same document again.
		/// </summary>
		private void locOnAfterDocumentClose()
		{
			if (bIgnoreAfterClose)
				return;
			if (!string.IsNullOrEmpty(sClosingDoc))
			{
				try
				{
					onAfterDocumentClose(sClosingDoc);
				}
				catch (Exception ex)
				{
				}

				sClosingDoc = "";
			}
		}

		private void oUnicad_BeforeApplicationQuit()
		{
			// Listeners are notified before Disconnect, while the connection still exists.
			onBeforeQuit();
			Disconnect();
		}

		private void oUnicad_AfterDrawingViewUpdate(string sFileName, string sModelLink)
		{
			onOnAfterDrawingViewUpdate(sFileName, sModelLink);
		}

		/// <summary>
		/// Strips one leading dot, uppercases the rest and compares it with each supported
		/// extension. For example, ".par" becomes "PAR" and is accepted, "..par" becomes ".PAR" and
		/// is rejected, and an empty string is rejected.
		/// </summary>
		private bool IsExtSupp(string ext)
		{
			int x = 0;
			if (Strings.Left(ext, 1) == ".")
				ext = Strings.Right(ext, (Strings.Len(ext) - 1));
			for (x = 0; x <= strExtSupp.Length - 1; x++)
			{
				if (strExtSupp[x] == Strings.UCase(ext))
					return true;
			}
			return false;
		}

		public override bool IsExtensionSupported(string ext)
		{
			return IsExtSupp(ext);
		}

		/// <summary>
		/// Only an extension that contains '!' can qualify, and only the text before it is checked.
		/// For example, "PAR!X" checks "PAR" and returns true, while "PAR" alone returns false.
		/// </summary>
		public override bool IsFamilyMember(string fPath)
		{
			string ext = FileServer.GetExtensionName(fPath);
			int pos = ext.IndexOf('!');

			if (pos < 0)
				return false;

			return IsExtensionSupported(ext.Substring(0, pos));
		}

		public override bool IsFOA(string sPath)
		{
			return oUnicad.IsDocFOA(sPath);
		}

		public override bool IsFOP(string sPath)
		{
			return oUnicad.IsDocFOP(sPath);
		}

		public override string strFilter(CAD_Doc_Type Options)
		{
			// Returns localized filter text from LocalLRS; any type not listed gives an empty
			// string.
			switch (Options)
			{
				case CAD_Doc_Type.CAD_DOC_ASSY:
					return LocalLRS.GetStr("strSEAssembly");

				case CAD_Doc_Type.CAD_DOC_DRAFT:
					return LocalLRS.GetStr("strSEDraft");

				case CAD_Doc_Type.CAD_DOC_PART:
					return LocalLRS.GetStr("strSEPart");

				case CAD_Doc_Type.CAD_DOC_SHEETMETAL:
					return LocalLRS.GetStr("strSESheetMetal");

				case CAD_Doc_Type.CAD_DOC_WELDMENT:
					return LocalLRS.GetStr("strSEWeldment");

				case CAD_Doc_Type.CAD_DOC_DOCUMENT:
					return LocalLRS.GetStr("strSEDocuments");

				default:
					return "";
			}
		}

		public override string[] strExtensions
		{
			get
			{
				return strExtSupp;
			}
		}

		public override string FirmName
		{
			set
			{
				sFirmName = value;
			}
		}

		public override int DefaultGenerateProperty
		{
			get
			{
				return 2;
			}
		}

		public override bool Visible
		{
			get
			{
				bool Visible = false;

				Visible = oUnicad.CADAppVisible;

				return Visible;
			}

			set
			{
				oUnicad.CADAppVisible = value;
			}
		}

		public override string TemplatePath
		{
			get
			{
				// With no documents open, returns an empty string instead of reading the
				// application's Documents collection.
				if (oUnicad.CADAppDocumentsCount == 0)
				{
					return "";
				}
				return ((Application)oUnicad.CADAppCOMObject).Documents.TemplatePath;
			}
		}

		public override bool NeedFlexLMLicensing
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Counts the occurrences in the active assembly whose OccurrenceFileName equals that of
		/// the occurrence at the 1-based occurrenceIndex, including that occurrence itself. For
		/// example, with occurrences A, B, A, index 1 gives 2. The result is 0 when the active
		/// document is not an assembly or the index is above the count.
		/// </summary>
		public override int OccurrenceCount(int occurrenceIndex)
		{
			int OccurrenceCount = 0;
			object oActDoc = null;

			oActDoc = ((Application)oUnicad.CADAppCOMObject).ActiveDocument;
			if (oActDoc == null || !(oActDoc is SolidEdgeAssembly.AssemblyDocument))
			{
				return 0;
			}
			if (occurrenceIndex <= ((SolidEdgeAssembly.AssemblyDocument)oActDoc).Occurrences.Count)
			{
				string OccurrenceFileName = ((SolidEdgeAssembly.AssemblyDocument)oActDoc).Occurrences.Item(occurrenceIndex).OccurrenceFileName;

				for (int OccurrenceIndex = 1; OccurrenceIndex <= ((SolidEdgeAssembly.AssemblyDocument)oActDoc).Occurrences.Count; OccurrenceIndex++)
				{
					if (string.Compare(((SolidEdgeAssembly.AssemblyDocument)oActDoc).Occurrences.Item(OccurrenceIndex).OccurrenceFileName, OccurrenceFileName) == 0)
					{
						OccurrenceCount = OccurrenceCount + 1;
					}
				}
			}

			return OccurrenceCount;
		}

		public override string LNKTemplate
		{
			get
			{
				return "LINKSE.smp";
			}
		}

		public override string GetCustomProp(string Name)
		{
			return this.ActDocGetCustomPropByName(Name);
		}

		public override void SetCustomProp(string Name, string Value)
		{
			this.ActDocSetCustomPropByName(Name, Value);
		}

		public override bool ActDocDirty
		{
			get
			{
				bool ActDocDirty = false;

				ActDocDirty = oUnicad.GetDocumentDirtyState(oUnicad.ActiveDocument);

				return ActDocDirty;
			}

			set
			{
				oUnicad.SetDocumentDirtyState(oUnicad.ActiveDocument, value);
			}
		}

		public override string ActDocExtension
		{
			get
			{
				string ActDocExtension = "";

				ActDocExtension = oUnicad.GetDocumentExtension(oUnicad.ActiveDocument);

				return ActDocExtension;
			}
		}

		public override string ActDocFullName
		{
			get
			{
				string ActDocFullName = "";

				var oActDoc = oUnicad.ActiveDocument;
				if (oActDoc != null)
					ActDocFullName = oUnicad.GetFileNameWithoutFamily(SEObjectFunctions.GetObjectFullName(oActDoc));
				return ActDocFullName;
			}
		}

		public override bool ActDocExists
		{
			get
			{
				bool ActDocExists = false;

				// The document type is reinterpreted as unsigned, so any nonzero value, negative
				// ones included, counts as an existing document.
				ActDocExists = (uint)oUnicad.GetDocumentType(oUnicad.ActiveDocument) > 0u;

				return ActDocExists;
			}
		}

		public override int ActDocModelLinksCount
		{
			get
			{
				int ActDocModelLinksCount = 0;

				ActDocModelLinksCount = oUnicad.DFT_GetDocumentModelLinksCount(oUnicad.ActiveDocument);

				return ActDocModelLinksCount;
			}
		}

		public override int ActDocBOMsCount
		{
			get
			{
				// Parts lists are counted only for a draft document; the result is 0 when no
				// document is open or the active one is not a draft.
				if (oUnicad.CADAppDocumentsCount > 0)
				{
					if (oUnicad.ActiveDocument is DraftDocument)
					{
						return ((DraftDocument)oUnicad.ActiveDocument).PartsLists.Count;
					}
				}
				return 0;
			}
		}

		public override string ActDocName
		{
			get
			{
				string ActDocName = "";

				ActDocName = oUnicad.GetDocumentName(oUnicad.ActiveDocument);

				return ActDocName;
			}
		}

		public override string ActDocCreatedVersion
		{
			get
			{
				string ActDocCreatedVersion = "";

				var oActDoc = oUnicad.ActiveDocument;
				if (oActDoc != null)
					ActDocCreatedVersion = ((SolidEdgeDocument)oActDoc).CreatedVersion;

				return ActDocCreatedVersion;
			}
		}

		public override string ActDocLastSavedVersion
		{
			get
			{
				string ActDocLastSavedVersion = "";

				var oActDoc = oUnicad.ActiveDocument;
				if (oActDoc != null)
					ActDocLastSavedVersion = ((SolidEdgeDocument)oActDoc).LastSavedVersion;
				return ActDocLastSavedVersion;
			}
		}

		public override bool EdgeBarVisible
		{
			get
			{
				return oUnicad.CADAppEdgeBarVisible;
			}

			set
			{
				oUnicad.CADAppEdgeBarVisible = value;
			}
		}

		public override string ActSheetName
		{
			get
			{
				return oUnicad.DFT_GetDocumentActiveSheetName(oUnicad.ActiveDocument);
			}
		}

		public override int DocumentsCount
		{
			get
			{
				return oUnicad.CADAppDocumentsCount;
			}
		}

		public override bool ObjectExists
		{
			get { return CAD_Get_Object(); }
		}

		public override int SelectSetCount
		{
			get
			{
				// Any failure while counting, such as having no active document, gives 0.
				try
				{
					return oUnicad.SelectSetCount(oUnicad.ActiveDocument);
				}
				catch
				{
					return 0;
				}
			}
		}

		public override bool ActDocReadOnly
		{
			get
			{
				return oUnicad.GetDocumentReadOnlyState(oUnicad.ActiveDocument);
			}
		}

		public override WinState CADWindowState
		{
			get
			{
				// The getter casts Unicad's integer window state to WinState, and the setter
				// converts the enum back to Int16.
				return (WinState)oUnicad.CADAppWindowState;
			}

			set
			{
				oUnicad.CADAppWindowState = Convert.ToInt16(value);
			}
		}

		/// <summary>
		/// Cache for the first three numeric parts of the installed version. A zero in element 0
		/// means the version has not been read yet.
		/// </summary>
		private int[] _CADAppVersion = new int[3];

		public int[] CADAppVersion
		{
			get
			{
				try
				{
					// If the first part does not parse, element 0 stays zero and the install data
					// is queried again on the next read. A failure partway, such as fewer than
					// three parts, is swallowed, and the parts already parsed are kept.
					if (_CADAppVersion[0] == 0)
					{
						ISEInstallData installData = (ISEInstallData)new SEInstallDataClass();
						string[] version = installData.GetVersion().Split('.');
						for (int i = 0; i <= 2; i++)
						{
							int n = 0;
							if (int.TryParse(version[i], out n))
								_CADAppVersion[i] = n;
						}
					}
				}
				catch (Exception ex)
				{
				}
				// Returns the cache array itself, so a caller's writes change what later reads
				// see.
				return _CADAppVersion;
			}
		}

		public override bool CADInteractive
		{
			get
			{
				return oUnicad.CADAppInteractive;
			}
			set
			{
				oUnicad.CADAppInteractive = value;
			}
		}

		/// getter method for getting the active section type in SE
		public override string ActSectionType
		{
			get
			{
				// Only draft documents have section types; for any other document type the result
				// is an empty string.
				if (SEObjectFunctions.GetDocumentType(oUnicad.ActiveDocument) == DocumentTypeConstants.igDraftDocument)
				{
					SheetSectionTypeConstants sectionType = ((DraftDocument)oUnicad.ActiveDocument).ActiveSectionType;
					switch (sectionType)
					{
						case SheetSectionTypeConstants.igWorkingSection:
							return "Working";

						case SheetSectionTypeConstants.igBackgroundSection:
							return "Background";

						default:
							return "Unknown";
					}
				}
				else
				{
					return "";
				}
			}
		}

		/// <summary>
		/// Gets a document's status.
		/// </summary>
		/// <param name="file">a specfile</param>
		/// <returns>a short</returns>
		/// <see cref="SetDocStatus"/>
		public override short GetDocStatus(string file)
		{
			try
			{
				// An open document is read through its own document object looked up by full
				// name; a closed file is read from disk with download allowed.
				// Any failure returns -1.
				if (this.Is_Path_Open(file))
				{
					return Convert.ToInt16((this.oUnicad.GetProperty(this.oUnicad.GetDocumentCOMObjectByFullName(file), Unicad.UNICAD_SPECIAL_PROPS.UNICAD_SPECIAL_PROPS_STATUS)));
				}
				return Convert.ToInt16((this.oUnicad.GetProperty(file, Unicad.UNICAD_SPECIAL_PROPS.UNICAD_SPECIAL_PROPS_STATUS, true)));
			}
			catch (Exception e)
			{
				return -1;
			}
		}

		/// <summary>
		/// Sets a document's status.
		/// </summary>
		/// <param name="file">a specfile</param>
		/// <param name="Value">a short</param>
		/// <returns>nothing</returns>
		/// <see cref="GetDocStatus"/>
		public override void SetDocStatus(string file, short Value)
		{
			try
			{
				// Mirrors GetDocStatus: an open document is written through its document object,
				// and a closed file is written on disk with download allowed. All failures are
				// silently ignored.
				if (this.Is_Path_Open(file))
				{
					this.oUnicad.SetProperty(this.oUnicad.GetDocumentCOMObjectByFullName(file), Unicad.UNICAD_SPECIAL_PROPS.UNICAD_SPECIAL_PROPS_STATUS, Convert.ToString(Value));
				}
				else
				{
					this.oUnicad.SetProperty(file, Unicad.UNICAD_SPECIAL_PROPS.UNICAD_SPECIAL_PROPS_STATUS, Convert.ToString(Value), true);
				}
			}
			catch (Exception e)
			{
			}
		}

		public override int GetCadIDMaximum()
		{
			return oUnicad.GetCadIDMaximum();
		}

		public override int GetDefaultPropForGeneration()
		{
			return (int)CAD_ID.CAD_ID_REFERENCED_FILE;
		}

		public override bool ReadAllProps(ref I_PropMan pm, bool bOnlySupported)
		{
			return ReadAllProps(ref pm, this.oUnicad.ActiveDocument, bOnlySupported);
		}

		public override bool ReadAllProps(ref I_PropMan pm, string sDocPath, bool bOnlySupported)
		{
			// Resolves the path to an open document's COM object, and the second lookup's result
			// is passed on.
			oUnicad.GetDocumentCOMObjectByFullName(sDocPath);
			return ReadAllProps(ref pm, oUnicad.GetDocumentCOMObjectByFullName(sDocPath), bOnlySupported);
		}

		private bool ReadAllProps(ref I_PropMan pm, object oDoc, bool bOnlySupported)
		{
			return oUnicad.ReadAllPropsToPropMan(ref pm, oDoc, bOnlySupported);
		}

		public override void close_WriteAllProps(string sPath, ref I_PropMan pm, bool overwrite)
		{
			oUnicad.WritePropManToFile(sPath, pm, overwrite);
		}

		public override bool close_ReadAllprops(ref I_PropMan pm, string Origpath, bool bonlysupported)
		{
			return oUnicad.ReadAllPropsToPropMan(ref pm, Origpath, bonlysupported);
		}

		public override void WriteAllProps(string sPath, ref I_PropMan pm, bool overwrite, bool SubOCC)
		{
			// With SubOCC set, the target is the occurrence in the active document that matches
			// sPath. Otherwise, an empty path targets the active document and any other path
			// targets the open document with that full name.
			if (SubOCC)
			{
				oUnicad.WritePropManToDoc(oUnicad.ASM_GetOccurrenceByFullName(oUnicad.ActiveDocument, sPath), pm, overwrite);
			}
			else
			{
				if (string.IsNullOrEmpty(sPath))
				{
					oUnicad.WritePropManToDoc(oUnicad.ActiveDocument, pm, overwrite);
				}
				else
				{
					oUnicad.WritePropManToDoc(oUnicad.GetDocumentCOMObjectByFullName(sPath), pm, overwrite);
				}
			}
		}

		public override Collection GetAll_PropertyNames()
		{
			Collection names = new Collection();
			int i = 0;

			// Adds the integers 1 through 12 in order, so the collection always holds twelve
			// entries.
			for (i = 1; i <= 12; i++)
			{
				names.Add(i);
			}

			return names;
		}

		public override CAD_ID[] GetCAD_PropertyNames()
		{
			return new[] { CAD_ID.CID_PART_NUM1, CAD_ID.CAD_ID_DESCRIPTION, CAD_ID.CAD_ID_QTY, CAD_ID.CAD_ID_OCC_DES1 };
		}


		public override void ActDocSetCustomPropByName(string sName, string sValue)
		{
			oUnicad.SetProperty(oUnicad.ActiveDocument, sName, sValue);
		}

		public override string ActDocGetCustomPropByName(string sName)
		{
			return oUnicad.GetProperty(oUnicad.ActiveDocument, sName);
		}

		public override void ActDocDeleteCustomPropByName(string sName)
		{
			oUnicad.DelCustomProperty(oUnicad.ActiveDocument, sName);
		}

		public override void Write_Custom_Prop_SELSET1(string sName, string Value, int index)
		{
			object oDoc = null;
			try
			{
				// The index selects an item of the application's active select set; a bad index or
				// a failed write is silently ignored.
				oDoc = ((Application)oUnicad.CADAppCOMObject).ActiveSelectSet.Item(index);
				oUnicad.SetProperty(oDoc, sName, Value);
			}
			catch (Exception ex)
			{
			}
		}

		public override void DocumentSavePropertySet(int Index)
		{
			// Saves the property set of the document at Index in Unicad's document list; failures
			// are ignored.
			try
			{
				((global::SolidEdge.Framework.Interop.Properties)((SolidEdgeDocument)this.oUnicad.GetDocumentCOMObjectByIndex((Index))).Properties).Save();
			}
			catch (Exception ex)
			{
			}
		}

		public override void ActDocSavePropertySet()
		{
			try
			{
				// The save is bracketed by two 350 ms sleeps, so each successful call blocks for
				// at least 700 ms.
				Utils.Sleep(350);
				((global::SolidEdge.Framework.Interop.Properties)((SolidEdgeDocument)oUnicad.ActiveDocument).Properties).Save();
				Utils.Sleep(350);
			}
			catch (Exception ex)
			{
			}
		}

		public override bool ReadHardware(string path)
		{
			// Reads the hardware flag from the file with download allowed. Unlike GetDocStatus, a
			// failure here propagates to the caller.
			return (Convert.ToBoolean((oUnicad.GetProperty(path, Unicad.UNICAD_SPECIAL_PROPS.UNICAD_SPECIAL_PROPS_HARDWARE, true))));
		}

		public override void SetHardware(string path, bool val)
		{
			oUnicad.SetProperty(path, Unicad.UNICAD_SPECIAL_PROPS.UNICAD_SPECIAL_PROPS_HARDWARE, val, true);
		}

		public override void SetCustomProperty(string sFileName, string sPropName, object Value, bool DownloadForEdit = true)
		{
			oUnicad.SetProperty(sFileName, sPropName, Value, DownloadForEdit);
		}
		public override string GetCustomProperty(string sFileName, string sPropName, bool DownloadForRead = true)
		{
			return oUnicad.GetProperty(sFileName, sPropName, DownloadForRead);

		}

		#region place functions

		/// <summary>
		/// Restores a minimized window and makes the application visible, then dispatches on the
		/// active document's extension. A draft takes DFT, DOC and XLS files as symbols and PAR,
		/// ASM, PSM and PWD files through pf_PlaceAP_TO_Draft. A PWD document takes only ASM files,
		/// and PAR or PSM documents take ASM, PAR and PSM files. Any other combination does
		/// nothing. The result is -1 unless the active document is an assembly.
		/// </summary>
		public override int pf_Place(string co, bool Embed, bool simplify, ref Unicad.UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			int pf_Place = 0;
			string ActDocExt = "";
			string sExt = "";

			pf_Place = -1;
			ActDocExt = this.ActDocExtension;
			sExt = Strings.UCase(FileServer.GetExtensionName(co));

			if (CADWindowState == WinState.MINIMIZED)
				CADWindowState = WinState.restored;

			if (!Visible)
				Visible = true;

			switch (Strings.UCase(ActDocExt))
			{
				case "DFT":
					{
						{
							if (sExt == "DFT" || sExt == "DOC" || sExt == "XLS")
								pf_PlaceDXW_To_Draft(co, Embed);
						}
						if (sExt == "PAR" || sExt == "ASM" || sExt == "PSM" || sExt == "PWD")
							pf_PlaceAP_TO_Draft(co);
						break;
					}

				case "ASM":
					{
						pf_Place = this.Pf_place_TO_Asm(co, simplify, ref ErrCode);
						break;
					}

				case "PWD":
					{
						if (sExt == "ASM")
						{
							pf_Place_ASM_TO_Pwd(co);
						}
						break;
					}

				case "PAR":
				case "PSM":
					{
						if (sExt == "ASM" || sExt == "PAR" || sExt == "PSM")
						{
							pf_Place_TO_ParPsmPwd(co);
						}
						break;
					}
			}
			return pf_Place;
		}

		public override int pf_Place(string co, bool Embed, bool simplify, string sColorFolder, ref Unicad.UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			// The colour folder argument is ignored; this overload behaves exactly like the one
			// without it.
			return this.pf_Place(co, Embed, simplify, ref ErrCode);
		}


		/// <summary>
		/// Returns the active assembly's occurrence count after a successful add, -1 when Unicad
		/// returns no occurrence, and 0 when an exception is swallowed. While the add runs,
		/// AfterCommandRun notifications are off and place-part UI events go to
		/// FileUIHandlerForPlace.
		/// </summary>
		private int Pf_place_TO_Asm(string sPath, bool Simplify, ref Unicad.UNICAD_ADD_DOCUMENT_ERRORS ErrCode)
		{
			try
			{
				sPendingPath = sPath;
				oUnicad.AfterCommandRun -= oUnicad_AfterCommandRun;
				oUnicad.OnPlacePartUI -= oUnicad_OnPlacePartUI;

				oUnicad.OnPlacePartUI += FileUIHandlerForPlace;

				object oOcc = null;
				oOcc = this.oUnicad.ASM_AddOccurrenceByGUI(this.oUnicad.ActiveDocument, sPath, true, ref ErrCode);
				if (oOcc != null)
				{
					this.oUnicad.ASM_SetOccurrenceDesign(oOcc, Simplify);
					return this.oUnicad.ASM_GetDocumentOccurrencesCount(oUnicad.ActiveDocument);
				}
				else
				{
					return -1;
				}
			}
			catch (Exception ex)
			{
			}
			finally
			{
				// Runs on every path, so the normal handlers are reattached whether the add
				// succeeded, returned null or threw.
				oUnicad.OnPlacePartUI -= FileUIHandlerForPlace;
				oUnicad.OnPlacePartUI += oUnicad_OnPlacePartUI;
				oUnicad.AfterCommandRun += oUnicad_AfterCommandRun;
			}
			return 0;
		}

		private void pf_Place_ASM_TO_Pwd(string sPath)
		{
			object oResult = null;

			try
			{
				// Adds the assembly only when the active document is a weldment with no weldment
				// models yet, aligned to the origin. The same oResult variable receives both ref
				// outputs, and failures are ignored.
				if (oUnicad.ActiveDocument is WeldmentDocument)
				{
					if (((WeldmentDocument)oUnicad.ActiveDocument).WeldmentModels.Count == 0)
					{
						((WeldmentDocument)this.oUnicad.ActiveDocument).WeldmentModels.AddAssemblyWeldmentByFile(sPath, SolidEdgePart.AssemblyWeldmentOccurrencesOptionsConstants.igAlignToOrigin, null, null, null, ref oResult, ref oResult);
					}
				}
			}
			catch (Exception ex)
			{
			}
		}

		private void pf_PlaceDXW_To_Draft(string sPath, bool Embed)
		{
			// Places the file at coordinates 0, 0 on the active sheet, and only when the active
			// document is a draft; failures are ignored.
			if (oUnicad.ActiveDocument is DraftDocument)
			{
				try
				{
					//place the selected file in Draft with LinkType 1 as embedded and LinkType 0 As Linked
					if (Embed)
						((global::SolidEdge.Framework.Interop.Symbols)((DraftDocument)this.oUnicad.ActiveDocument).ActiveSheet.Symbols).Add(1, sPath, 0d, 0d, Type.Missing);
					else
						((global::SolidEdge.Framework.Interop.Symbols)((DraftDocument)this.oUnicad.ActiveDocument).ActiveSheet.Symbols).Add(0, sPath, 0d, 0d, Type.Missing);
				}
				catch (Exception ex)
				{
				}
			}
		}
		#endregion
	}
}
