/*
 * A toolbar control that runs CAD actions on the part document chosen in the finder: opening it in
 * CAD or in a registered viewer, placing it into the active CAD document, replacing selected
 * occurrences, and modifying the variant of a selected standard part. RefreshButtons works out
 * which buttons and copy-to-working-folder options are available from the license, the document
 * and the current CAD selection. CADrefresh caches that selection in static fields shared by every
 * instance. Each click handler follows the same order: raise a cancelable Before event, check the
 * old-links dialog, hide the window, take a catalog license, act in CAD, restore the window, raise
 * the After event, then release any license the action did not keep. Replacing groups occurrences
 * by file path and virtual characteristics, and documents by GUID, so occurrences of other
 * versions can be swapped for the placed document.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Unicad;
using static AlleVia.SMAP.Base.PDMCad;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Cad;
using static AlleVia.SMAP.Base.Cad.CadServer;
using AlleVia.SMAP.Base.DB;
using static AlleVia.SMAP.Base.FileServer;
using AlleVia.SMAP.Base.Licensing;
using AlleVia.SMAP.Base.Types;
using AlleVia.SMAP.Base.Controls.ToolTip;
using AlleVia.SMAP.Document;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Utilities;
using Unicad = AlleVia.SMAP.Base.Unicad;

namespace AlleVia.SMAP.PartFinderLib
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class ActionCAD : ActionControl
	{
		/// <summary>
		/// Carries the document that was actually placed after a copy to the working folder, which
		/// can differ from the finder's selection; beforePlace raises it through AfterCopyPlace.
		/// </summary>
		public class PlaceEventArgs : EventArgs
		{
			protected FileDocument placeDoc;

			public PlaceEventArgs(FileDocument placeDoc)
			{
				this.placeDoc = placeDoc;
			}

			public FileDocument PlacedDocument
			{
				get { return placeDoc; }
			}
		}

		/// <summary>
		/// NONE is -1 so that DoAbortAction can test powerActMode &gt; NONE to see whether any
		/// power action was chosen.
		/// </summary>
		public enum PowerActionEnum
		{
			NONE = -1,
			REPLACE = 0,
			REVISION = 1,
			COPY = 2
		}

		public delegate void PFATrayBarVisibleEventHandler(bool value);
		public delegate void PlaceEventHandler(object sender, PlaceEventArgs e);
		public delegate void UserDocActEventHandler(object sender, UserDocActEventArgs e);
		/// <summary>
		/// Raised with false before the old-links dialog and with true after it, so subscribers can
		/// hide and reshow their tray bar around it.
		/// </summary>
		public event PFATrayBarVisibleEventHandler PFATrayBarVisible;
		public event PlaceEventHandler AfterCopyPlace;
		/// <summary>
		/// Raised by OnNeedPowerAction after the user confirms the old-links dialog; handlers carry
		/// out the power action and set ActionCompleted to false if they could not.
		/// </summary>
		public event UserDocActEventHandler NeedPowerAction;
		public event MenuItemEventHandler OpenMenuPopup;

		public class UserDocActEventArgs : EventArgs
		{
			protected UserDocument userDoc;
			protected PowerActionEnum powerAct;
			/// <summary>
			/// Defaults to true, so a handler that leaves it alone counts as having completed the
			/// action, and DoAbortAction does not show the dialog again.
			/// </summary>
			protected bool actCompleted = true;

			public UserDocActEventArgs(UserDocument userDoc, PowerActionEnum powerAct)
			{
				this.userDoc = userDoc;
				this.powerAct = powerAct;
			}

			public UserDocument UserDocument
			{
				get { return userDoc; }
			}

			public PowerActionEnum PowerAction
			{
				get { return powerAct; }
			}

			public bool ActionCompleted
			{
				get { return actCompleted; }
				set { actCompleted = value; }
			}
		}

		#region flags
		/// <summary>
		/// Each flag is one bit, so a refresh can pass any combination; for example Open|Place =
		/// 0x3 enables just those two buttons.
		/// </summary>
		[Flags]
		public enum ActionButtonsEnum
		{
			Open = 0x1,
			Place = 0x2,
			Replace = 0x4,
			Close = 0x8
		}

		public class ButtonsRefreshEventArgs : EventArgs
		{
			protected ActionButtonsEnum mButtons;

			public ButtonsRefreshEventArgs(ActionButtonsEnum buttons)
			{
				this.mButtons = buttons;
			}
			/// <summary>
			/// The bools are given in the flag order Open, Place, Replace, Close and packed into
			/// one ActionButtonsEnum value.
			/// </summary>
			public ButtonsRefreshEventArgs(bool bOpen, bool bPlace, bool bReplace, bool bClose)
				: this((ActionButtonsEnum)GeneralBase.BitsToInt(new bool[] { bOpen, bPlace, bReplace, bClose }))
			{
			}

			public ActionButtonsEnum Buttons
			{
				get { return mButtons; }
				set { mButtons = value; }
			}
		}

		public delegate void ButtonRefreshEventHandler(object sender, ButtonsRefreshEventArgs e);
		public event ButtonRefreshEventHandler AfterButtonsRefresh;

		/// <summary>
		/// Subscribers run before the buttons are set and receive this same args object, so a
		/// handler can change e.Buttons and thereby override which buttons end up enabled.
		/// </summary>
		protected virtual void OnAfterButtonsRefresh(ButtonsRefreshEventArgs e)
		{
			if (AfterButtonsRefresh != null)
				AfterButtonsRefresh(this, e);

			// Any nonzero masked bit enables a button; the Replace flag drives btnModify instead
			// of btnReplace while the modify button is the visible one.
			btnOpen.Enabled = ((e.Buttons & ActionButtonsEnum.Open) > 0);
			btnPlace.Enabled = ((e.Buttons & ActionButtonsEnum.Place) > 0);
			(IsModify ? btnModify : btnReplace).Enabled = ((e.Buttons & ActionButtonsEnum.Replace) > 0);
			btnHide.Enabled = ((e.Buttons & ActionButtonsEnum.Close) > 0);
		}

		public class LicenseException : MultiLangException
		{
			
			public LicenseException()
				: base()
			{}
			
			public LicenseException(string details)
				: base(details)
			{ }
		}

		/// <summary>
		/// Its message is already a localized place or replace error, so the click handlers show it
		/// without adding a prefix.
		/// </summary>
		public class CADPlaceException : Exception
		{
			public CADPlaceException(string message)
				: base(message)
			{}
		}
		#endregion flags

		#region event trappers
		public event DBDocument.DocumentCancelEventHandler BeforeDocumentOpen;
		public event DBDocument.DocumentEventHandler AfterDocumentOpen;
		public event DBDocument.DocumentCancelEventHandler BeforeDocumentPlace;
		public event DBDocument.DocumentEventHandler AfterDocumentPlace;
		public event DBDocument.DocumentCancelEventHandler BeforeDocumentReplace;
		public event DBDocument.DocumentEventHandler AfterDocumentReplace;

		/// <summary>
		/// Each BeforeDoc method wraps the document in cancelable args, raises the matching Before
		/// event and returns true unless a handler set Cancel; the click handlers return early on
		/// false.
		/// </summary>
		protected bool BeforeDocOpen(DBDocument doc)
		{
			DBDocument.DocumentCancelEventArgs e = new DBDocument.DocumentCancelEventArgs(doc);
			OnBeforeDocumentOpen(e);
			return (!e.Cancel);
		}

		protected bool BeforeDocPlace(DBDocument doc)
		{
			DBDocument.DocumentCancelEventArgs e = new DBDocument.DocumentCancelEventArgs(doc);
			OnBeforeDocumentPlace(e);
			return (!e.Cancel);
		}

		protected bool BeforeDocReplace(DBDocument doc)
		{
			DBDocument.DocumentCancelEventArgs e = new DBDocument.DocumentCancelEventArgs(doc);
			OnBeforeDocumentReplace(e);
			return (!e.Cancel);
		}
		#endregion event trappers

		#region event proxies
		// Event proxies, so we can do event handling in derived classes and
		// use the appropriate event args associated with a base class
		protected virtual void OnBeforeDocumentOpen(DBDocument.DocumentCancelEventArgs e)
		{
			if (BeforeDocumentOpen != null)
				BeforeDocumentOpen(this, e);
		}
		protected virtual void OnAfterDocumentOpen(DBDocument.DocumentEventArgs e)
		{
			if (AfterDocumentOpen != null)
				AfterDocumentOpen(this, e);
		}
		protected virtual void OnBeforeDocumentPlace(DBDocument.DocumentCancelEventArgs e)
		{
			if (BeforeDocumentPlace != null)
				BeforeDocumentPlace(this, e);
		}
		protected virtual void OnAfterDocumentPlace(DBDocument.DocumentEventArgs e)
		{
			if (AfterDocumentPlace != null)
				AfterDocumentPlace(this, e);
		}
		protected virtual void OnBeforeDocumentReplace(DBDocument.DocumentCancelEventArgs e)
		{
			if (BeforeDocumentReplace != null)
				BeforeDocumentReplace(this, e);
		}
		protected virtual void OnAfterDocumentReplace(DBDocument.DocumentEventArgs e)
		{
			if (AfterDocumentReplace != null)
				AfterDocumentReplace(this, e);
		}
		#endregion event proxies

		#region CAD event proxies
		/// <summary>
		/// TopMost is turned off while handlers run so the windows they open are not kept behind
		/// this form; the finally restores the previous value even if a handler throws, and handler
		/// exceptions do not reach the caller.
		/// </summary>
		public void OnNeedPowerAction(UserDocActEventArgs e)
		{
			bool wasTopMost = Form.TopMost;
			Form.TopMost = false;
			try
			{
				if (NeedPowerAction != null)
					NeedPowerAction(this, e);
			}
			catch (Exception)
			{}
			finally
			{
				Form.TopMost = wasTopMost;
			}
		}
		#endregion CAD event proxies

		#region OldLink asks
		/// <summary>
		/// Returns true when the calling action must stop. It asks only for non-catalog documents,
		/// and only when the license allows old-link checks. Only an INVALID status selects a power
		/// action (COPY); any other status returns false without a dialog. Ignore is the only
		/// dialog result that lets the action go on.
		/// </summary>
		private bool DoAbortAction(string actionText)
		{
			bool doAbort = false;

			if (!(PFCore.LicMode.allowCheckOldLinks())
				|| actDoc.ID_Cat > 0)
				return doAbort;

			// The cast relies on every non-catalog document being a UserDocument.
			UserDocument ud = (UserDocument)actDoc;
			frmOldLinks.ActionText = actionText;

			PowerActionEnum powerActMode = PowerActionEnum.NONE;
			
			if (ud.StatusID == STATUS.INVALID)
			{
				frmOldLinks.swcMessage.SelectedControl = frmOldLinks.lblInvalidDoc;
				powerActMode = PowerActionEnum.COPY;
			}
			
			if (powerActMode > PowerActionEnum.NONE)
			{
				if(PFATrayBarVisible != null)
					PFATrayBarVisible(false);

				frmOldLinks.PowerAction = powerActMode;
				frmOldLinks.PowerActionEnabled = true;

				// The label text is saved here and put back after the dialog, so the next call
				// starts from the same text.
				string sOriginalText = frmOldLinks.lblOldLinks.Text;
				DialogResult dr = frmOldLinks.ShowDialog(myForm);

				if (dr == DialogResult.OK)
				{
					UserDocActEventArgs eArgs = new UserDocActEventArgs(ud, powerActMode);
					OnNeedPowerAction(eArgs);
					// If the handler could not finish, the dialog is shown again with the power
					// action disabled, leaving the user to continue with Ignore or to abort.
					if (!eArgs.ActionCompleted)
					{
						frmOldLinks.PowerActionEnabled = false;
						dr = frmOldLinks.ShowDialog(myForm);
					}
				}
				frmOldLinks.lblOldLinks.Text = sOriginalText;

				if (PFATrayBarVisible != null)
					PFATrayBarVisible(true);

				// Trace: OK followed by a completed power action leaves dr at OK, so the result is
				// true and the original action stops; Cancel also stops it; only Ignore gives
				// false.
				doAbort = (dr != DialogResult.Ignore);
			}
			
			return doAbort;
		}
		#endregion OldLink asks

		#region constructor
		private System.ComponentModel.IContainer components;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnReplace;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnPlace;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnModify;
		internal AlleVia.SMAP.Base.Controls.ToolTip.CheckBox chkCopyPart;
		internal AlleVia.SMAP.Base.Controls.ToolTip.CheckBox chkASMfolder;
		private System.Windows.Forms.TableLayoutPanel tlpOptions;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnOpen;

		/// <summary>
		/// The document that place or replace actually inserts: either the finder document itself
		/// or the copy that beforePlace made in the working folder.
		/// </summary>
		protected FileDocument placeDoc;
		/// <summary>
		/// Save dialog used by getASMFolder when the active assembly has not been saved yet.
		/// </summary>
		protected BrowseDialog sfdAsm;
		/// <summary>
		/// Button clicked by PerformDefaultAction; RefreshButtons sets it to the last enabled
		/// button among open, place, replace and modify, or to null when there is no license.
		/// </summary>
		protected AlleVia.SMAP.Base.Controls.ToolTip.Button btnDefault;
		protected ICADHelper qpTarget;
		protected ICADHelper qpSource;
		/// <summary>
		/// Number of open-button sub items left after RegisterViewers.
		/// </summary>
		protected int fixedCount;
		/// <summary>
		/// Maps each LIC_PRODUCTS value to the LicenseClient holding its license; preAction adds
		/// entries, and RemoveLic and FreeAllLics release them.
		/// </summary>
		protected Hashtable catalogLics = new Hashtable();

		#region internal check strings
		private readonly OldLinksActionForm frmOldLinks = new OldLinksActionForm();
		/// <summary>
		/// Checked or Unchecked fixes the copy-part checkbox, while Indeterminate leaves it to the
		/// user and restores lastCheckedCWF; RefreshButtons sets it and applyCWFbehavior applies
		/// it.
		/// </summary>
		protected CheckState cwfBehavior;

		/// <summary>
		/// Registry value names under which the last copy-part and assembly-folder choices are kept
		/// between sessions.
		/// </summary>
		internal const string USE_ASM_WF = "UseASMWorkingFolder";
		internal const string COPY_WF = "CopyToWorkingFolder";

		/// <summary>
		/// The user's last free choices; the constructor reads them from the registry, and Dispose
		/// writes them back when the matching setting is editable.
		/// </summary>
		protected bool lastCheckedCWF;
		protected bool lastCheckedAsmF;

		#region LR dictionaries
		/// <summary>
		/// Indexed by the integer value of the error returned from Pf_Place, and read only when
		/// that error is not NONE; entry 0 is an empty string.
		/// </summary>
		protected string[] LR_PLACE_ERRS = new string[]{ "",
							  LocalLRS.GetStr("strErrPlaceFileNotFound", null),
							  LocalLRS.GetStr("strErrPlaceAlreadyOpened", null),
							  LocalLRS.GetStr("strErrPlaceCADBusy", null),
							  LocalLRS.GetStr("strErrPlace", null)};
		/// <summary>
		/// Same layout, for errors returned from ActDocOccurrenceReplace in ReplaceOccs.
		/// </summary>
		protected string[] LR_REPLACE_ERRS = new string[]{ "",
							  LocalLRS.GetStr("strErrReplaceFileNotFound", null),
							  LocalLRS.GetStr("strErrReplaceAlreadyOpened", null),
							  LocalLRS.GetStr("strErrReplaceCADBusy", null),
							  LocalLRS.GetStr("strErrReplace", null)};
		#endregion LR dictionaries

		#endregion internal check strings

		public ActionCAD()
		{
			InitializeComponent();

			// Wiring and setup are skipped in design mode, so the designer can create the control
			// without CAD, license or registry access.
			if (!DesignMode)
			{
				btnOpen.Click += new System.EventHandler(this.ddcOpen_Button_Click);
				btnModify.Click += new System.EventHandler(this.btnModify_Click);
				btnPlace.Click += new System.EventHandler(this.btnPlace_Click);
				btnReplace.Click += new System.EventHandler(this.btnReplace_Click);

				chkCopyPart.CheckedChanged += new System.EventHandler(this.chkCopyPart_Click);
				chkASMfolder.CheckedChanged += new EventHandler(ChkASMfolder_CheckedChanged);

				// The pfc and pfOpt events are subscribed only on Load, once the control is
				// hosted, not during construction.
				Load += delegate(object s, EventArgs e)
				{
					pfc.VCharSelectionChanged += new EventHandler(pfc_VCharSelectionChanged);
					pfOpt.PFTopMostChanged += new EventHandler(pfOpt_PFTopMostChanged);
				};

				// In path-browse style, which refreshPartPath uses for assemblies, the text box
				// path is joined with the file name of the dialog's FileName; for example, text
				// "parts" with a FileName ending in "bolt.ext" gives "parts\bolt.ext".
				cbpPartPath.Fired += new ctrBrowsePath.FiredEventHandler(delegate()
				{
					if (cbpPartPath.BrowseStyle == ctrBrowsePath.browseStyle.bpPath
						&& cbpPartPath.bOK)
					{
						cbpPartPath.txtPath.Text = FileServer.BuildPath(cbpPartPath.txtPath.Text, FileServer.GetFileName(cbpPartPath.sfdFile.FileName));
					}
				});

				sfdAsm = new BrowseDialog();
				sfdAsm.Title = LocalLRS.GetStr("strSaveASM", null);
				// The default extension and the filter follow the CAD system in use; other CAD
				// types fall back to a generic assembly filter.
				sfdAsm.DefaultExt = CadServer.CADMan.GetFileExtension(CAD_Doc_Type.CAD_DOC_ASSY);
				sfdAsm.AddExtension = true;
				if (Unicad.CADMaster.CADType == CAD_TYPE.UCCT_SOLIDWORKS)
				{
					sfdAsm.Filter = Singleton<LRS>.Instance["AlleVia.PartsManagement.Global.SolidWorks", "strSWAssembly", "#<strSWAssembly>"];
				}
				else if (Unicad.CADMaster.CADType == CAD_TYPE.CAD_INVENTOR)
				{
					sfdAsm.Filter = Singleton<LRS>.Instance["AlleVia.PartsManagement.Global.Inventor", "strInvAssembly", "#<strInvAssembly>"];
				}
				else
				{
					sfdAsm.Filter = LocalLRS.GetStr("strAssemblyDoc", null);
				}

				// Builds the open-button drop-down from the applications associated with the
				// current platform.
				RegisterViewers(CadServer.CADMan.GetAssociatedApps(Settings.ManagedPlatform));

				chkASMfolder.Enabled = PFCore.LicMode.allowASMpath();

				// Registry values that are missing default to false.
				lastCheckedCWF = General.StrToBool(PFCore.ReadReg(COPY_WF, "false"));
				lastCheckedAsmF = General.StrToBool(PFCore.ReadReg(USE_ASM_WF, "false"));

				InitControlLayout();
				applyCwfOnASMWorkingFolderCheckbox();

				btnHide.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionCadBtnHideTooltip", btnHide.Text];
				btnOpen.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionCadBtnOpenTooltip", btnOpen.Text];
				btnModify.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionCadBtnModifyTooltip", btnModify.Text];
				btnPlace.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionCadBtnPlaceTooltip", btnPlace.Text];
				btnReplace.Tooltip = Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "ActionCadBtnReplaceTooltip", btnReplace.Text];
			}
		}

		/// <summary>
		/// The choice is remembered only while the user can actually change it, so changes made
		/// while the box is disabled or copy-part is off do not overwrite lastCheckedAsmF; the
		/// target path is recomputed either way.
		/// </summary>
		private void ChkASMfolder_CheckedChanged(object sender, EventArgs e)
		{
			if (chkASMfolder.Enabled && chkCopyPart.Checked)
			{
				lastCheckedAsmF = chkASMfolder.Checked;
			}
			refreshPartPath();
		}

		/// <summary>
		/// Choices are persisted only for settings the user may edit, so fixed settings leave the
		/// registry unchanged. Licenses are freed on every call, including when disposing is false.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (Settings.CopyToWorkingFolder == EConfigCheckBoxAccess.EDITABLE)
			{
				PFCore.writeReg(COPY_WF, lastCheckedCWF.ToString());
			}

			if (Settings.UseASMWorkingFolder == EConfigCheckBoxAccess.EDITABLE)
			{
				PFCore.writeReg(USE_ASM_WF, lastCheckedAsmF.ToString());
			}

			this.FreeAllLics();
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		#endregion constructor

		public override void PerformDefaultAction()
		{
			if (btnDefault != null)
				btnDefault.PerformClick();
		}

		/// <summary>
		/// True while the modify button is shown in place of replace, which RefreshButtons does for
		/// a catalog variant whose document matches the selected CAD standard part.
		/// </summary>
		public bool IsModify
		{
			get { return btnModify.Visible; }
		}

		protected override void BeforeClose()
		{
			base.BeforeClose();
		}

		#region refresh layout
		/// <summary>
		/// Place needs every variant characteristic selected, a file that exists or can be
		/// generated, and CAD's agreement for the document path.
		/// </summary>
		protected bool CanPlace()
		{
			return mAllVCharsSelected
				&& this.CanGetFile()
				&& CadServer.CADMan.pf_CanPlace(actDoc.DisplayPath());
		}

		/// <summary>
		/// Updated from the characteristic control's AreAllSelected in pfc_VCharSelectionChanged;
		/// starts as true.
		/// </summary>
		protected bool mAllVCharsSelected = true; 

		/// <summary>
		/// The form is enabled for the whole refresh and restored in the finally. Buttons are
		/// checked in the order open, place, replace, modify, and each enabled one takes over
		/// btnDefault, so the default ends up being the last enabled one. Afterwards the copy-part
		/// policy cwfBehavior is derived and applied, and AfterButtonsRefresh reports the final
		/// state.
		/// </summary>
		public override void RefreshButtons()
		{
			bool wasEnabled = Form.Enabled;
			try
			{
				Form.Enabled = true;
				if (CanLicense())
				{
					CADConnect();
					btnOpen.Enabled = CanGetFile();
					btnDefault = btnOpen;

					// The drop-down appears only when viewers were registered (more than one sub
					// item) and CAD supports the document's extension.
					if (btnOpen.SubItems.Count > 1
						&& CadServer.CADMan.IsExtensionSupported((actDoc).DisplayExtension()))
					{
						btnOpen.ShowSubItems = true;
					}
					else
					{
						btnOpen.ShowSubItems = false;
					}

					btnPlace.Enabled = CanPlace();
					if (btnPlace.Enabled)
						btnDefault = btnPlace;

					btnReplace.Enabled = (mAllVCharsSelected)
						&& this.CanGetFile()
						&& CadServer.CADMan.pf_CanReplace(actDoc.DisplayPath());
					if (btnReplace.Enabled)
						btnDefault = btnReplace;

					// Refreshes the cached CAD selection before the modify check reads mCADSelStd
					// and mCADSelOcc.
					CADrefresh();

					// additionally add direct properties of selected occ
					pfc.ShowOccurrenceProps(mCADSelOcc);

					// Modify applies only when the selected CAD occurrence belongs to the same
					// standard document as the finder selection; the variant panel then shows
					// mCADSelStd, whose variable properties CADrefresh filled from CAD.
					btnModify.Enabled = (mAllVCharsSelected)
						&& mCADSelStd.ID == actDoc.ID;
					if (btnModify.Enabled)
						pfc.ShowVariantProps(mCADSelStd);
					else
						pfc.ShowVariantProps(actDoc);

					// Replace is the visible button by default; only the catalog-variant branch
					// below swaps it for modify.
					btnReplace.Visible = true;
					btnModify.Visible = false;

					// cwfBehavior is chosen as follows: a catalog variant uses the license's
					// variant rule; a catalog constant part uses the license's constant rule,
					// which the FIXED_ON and FIXED_OFF settings override outside managed
					// platforms; a user document uses the license's user rule.
					if (actDoc.ID_Cat > 0)
					{
						if (((FileDocument)actDoc).HasVariant)
						{
							cwfBehavior = PFCore.LicMode.cwfStdVariantBehavior();
							if (btnModify.Enabled)
							{
								btnModify.Visible = true;
								btnReplace.Visible = false;
								btnDefault = btnModify;
							}
						}
						else
						{
							cwfBehavior = PFCore.LicMode.cwfStdConstBehavior();
							if (!Settings.ManagedPlatform && Settings.CopyToWorkingFolder != EConfigCheckBoxAccess.EDITABLE)
							{
								switch (Settings.CopyToWorkingFolder)
								{
									case EConfigCheckBoxAccess.FIXED_ON:
										cwfBehavior = CheckState.Checked;
										break;
									case EConfigCheckBoxAccess.FIXED_OFF:
										cwfBehavior = CheckState.Unchecked;
										break;
								}
							}
						}
					}
					else // document is not from catalog
					{	
						cwfBehavior = PFCore.LicMode.cwfUserBehavior();
					}
					
					// A document flagged for copying forces the box on, then a disabled place
					// forces it off, so the place check wins; a flagged document with place
					// disabled ends up Unchecked.
					if (actDoc.CopyToWorkingFolder)
					{
						cwfBehavior = CheckState.Checked;
					}

					if (!btnPlace.Enabled)
						cwfBehavior = CheckState.Unchecked;				
					applyCWFbehavior();
				}
				else
				{
					// Without a license every action is disabled and there is no default action.
					btnOpen.Enabled = false;
					btnPlace.Enabled = false;
					btnReplace.Enabled = false;
					btnModify.Enabled = false;

					chkCopyPart.Enabled = false;

					btnDefault = null;
				}

				base.RefreshButtons();

				OnAfterButtonsRefresh(new ButtonsRefreshEventArgs(btnOpen.Enabled, btnPlace.Enabled,
					System.Convert.ToBoolean(IsModify ? btnModify.Enabled : btnReplace.Enabled),
					btnHide.Enabled));
			}
			finally
			{
				Form.Enabled = wasEnabled;
			}
		}

		/// <summary>
		/// With copy-part on, the copy target is recomputed when the text box is read-only or the
		/// finder document changed since the last call; otherwise the user's typed path is kept.
		/// For example, toggling the assembly-folder box after editing the path for the same
		/// document reuses the edited text.
		/// </summary>
		protected override void refreshPartPath()
		{
			if (chkCopyPart.Checked)
			{
				if (cbpPartPath.txtPath.ReadOnly
					|| static_refreshPartPath_lastDoc != actDoc)
				{
					cbpPartPath.filePath = getCopyFilePath(actDoc.DisplayPath(), ((FileDocument)actDoc).HasVariant);
				}
				else
				{
					cbpPartPath.filePath = cbpPartPath.txtPath.Text;
				}

				cbpPartPath.txtPath.Text = FileServer.GetDisplayPath(cbpPartPath.filePath);

				// Editing the path needs both the setting and the license.
				cbpPartPath.btnBrowse.Enabled = Settings.AllowEditFilenameCptoWrk
					&& PFCore.LicMode.allowEditCopyPath();

				// The save dialog is limited to the target's extension, giving a filter such as
				// "*.ext|*.ext", and starts in the target's folder.
				string sExt = "*." + FileServer.GetExtensionName(cbpPartPath.filePath);
				cbpPartPath.strStartPath = FileServer.GetParentFolderName(cbpPartPath.filePath);
				cbpPartPath.sfdFile.Filter = sExt + "|" + sExt;
				cbpPartPath.sfdFile.DefaultExt = FileServer.GetExtensionName(cbpPartPath.filePath);
				cbpPartPath.sfdFile.FileName = cbpPartPath.filePath;

				// Assemblies get a folder browser and a read-only name, and the Fired handler
				// re-appends the file name. Other files get a save dialog and are editable only
				// when browsing is allowed.
				if (PDMCad.CADMaster.GetDocumentType(cbpPartPath.filePath) == UNICAD_OBJECT_TYPE.UOT_ASSEMBLY)
				{	
					cbpPartPath.txtPath.ReadOnly = true;
					cbpPartPath.BrowseStyle = ctrBrowsePath.browseStyle.bpPath;
				}
				else
				{
					cbpPartPath.txtPath.ReadOnly = !cbpPartPath.btnBrowse.Enabled;
					cbpPartPath.BrowseStyle = ctrBrowsePath.browseStyle.bpFileSave;
				}
			}
			else
			{
				// With copy-part off, any file name reserved for a copy is released, and the base
				// shows the normal path as read-only.
				PFCore.LicMode.UnreserveFileName();
				base.refreshPartPath();
				cbpPartPath.btnBrowse.Enabled = false;
				cbpPartPath.txtPath.ReadOnly = true;
			}

			// Remembered so that the next call can tell whether the finder document changed.
			static_refreshPartPath_lastDoc = actDoc;
		}

		/// <summary>
		/// Orphan documents qualify only when CAD can generate them, as TryGenerate does before
		/// they are used.
		/// </summary>
		protected bool CanGetFile()
		{
			return ((actDoc.StatusID != STATUS.ORPHAN) || CadServer.CADMan.pf_CanGenerate());
		}

		#endregion refresh layout

		/// <summary>
		/// The document seen by the previous refreshPartPath call; it is compared by reference.
		/// </summary>
		private DBDocument static_refreshPartPath_lastDoc;

		#region form
		public override PFForm Form
		{
			get	{ return base.Form; }
			// Keeps the variant dialog's icon in step with the host form and, unless the user set
			// TopMost explicitly, applies the topmost setting from the options.
			set
			{
				base.Form = value;
				if (value == null)
				{
					frmVariant.Icon = null;
				}
				else
				{
					frmVariant.Icon = value.Icon;
					if (!mUserTopMostSetting)
						value.TopMost = value.pfc.PFCoreOptions.PFTopMost;
				}
			}
		}

		/// <summary>
		/// Follows an option change only when the user has not set TopMost on their own.
		/// </summary>
		void pfOpt_PFTopMostChanged(object sender, EventArgs e)
		{
			if (!mUserTopMostSetting)
				Form.TopMost = pfOpt.PFTopMost;
		}

		/// <summary>
		/// Dialog used both for placing a variant and for modifying a selected one; the apply
		/// methods read its VarCharTable.
		/// </summary>
		protected EditVariant frmVariant = new EditVariant();
		#endregion form

		/// <summary>
		/// Disables the form and, depending on the options, hides or minimizes it so CAD is in
		/// front during the action; postActionWindowState reverses this.
		/// </summary>
		protected virtual void preActionWindowState()
		{
			Form.AllowExternShow = false;
			Form.Enabled = false;
			if (pfc.PFCoreOptions.rbHide.Checked)
			{
				Form.Hide();
			}
			else
			{
				Form.WindowState = FormWindowState.Minimized;
			}
		}

		/// <summary>
		/// The full comparer matches path or GUID plus characteristics, while the light comparer
		/// matches path or GUID only; both are stateless and shared by every dictionary.
		/// </summary>
		protected static ValueCVCComparer<string> cmpStringCVC = new ValueCVCComparer<string>();
		protected static ValueCVCLightComparer<string> cmpStringLightCVC = new ValueCVCLightComparer<string>();

		/// <summary>
		/// Pairs a file path, GUID or document with an occurrence's virtual characteristics, for
		/// use as a dictionary key or an entry.
		/// </summary>
		protected internal class ValueCVC<TValue>
		{
			public TValue Value;
			public CADVirtualCharacteristics CVC;

			public ValueCVC(TValue value, CADVirtualCharacteristics cvc)
			{
				Value = value;
				CVC = cvc;
			}
		}

		protected internal class ValueCVCComparer<TValue> : IEqualityComparer<ValueCVC<TValue>>
			where TValue : IEquatable<TValue>
		{

			public bool EqualsByContent(ValueCVC<TValue> x, ValueCVC<TValue> y)
			{
				return x.Value.Equals(y.Value) && CADVirtualCharacteristics.IsEqualByNamesValues(x.CVC, y.CVC);
			}

			#region IEqualityComparer<ValueCVC<TValue>> Members

			bool IEqualityComparer<ValueCVC<TValue>>.Equals(ValueCVC<TValue> x, ValueCVC<TValue> y)
			{
				return this.EqualsByContent(x, y);
			}

			/// <summary>
			/// XORs the value's hash with the number of characteristics in the current language, or
			/// 0 when that language is missing; a value hashing to 6 with 3 characteristics gives 6
			/// ^ 3 = 5.
			/// </summary>
			public int GetHashCodeForContent(ValueCVC<TValue> obj)
			{
				return obj.Value.GetHashCode() ^ ValueCVCComparer<TValue>.GetCVCHashCode(obj.CVC);
			}

			int IEqualityComparer<ValueCVC<TValue>>.GetHashCode(ValueCVC<TValue> obj)
			{
				return this.GetHashCodeForContent(obj);
			}

			#endregion IEqualityComparer<ValueCVC<TValue>> Members

			protected static int GetCVCHashCode(CADVirtualCharacteristics cvc)
			{
				if (!cvc.GetLanguages().Contains(LocalLRS.Lang))
					return 0;
				return cvc.GetCharacteristics(LocalLRS.Lang).Count;
			}
		}

		/// <summary>
		/// Ignores the characteristics altogether: two entries with the same value are equal
		/// whatever their CVC, and the hash is just the value's hash.
		/// </summary>
		protected internal class ValueCVCLightComparer<TValue> : IEqualityComparer<ValueCVC<TValue>>
			where TValue : IEquatable<TValue>
		{

			public bool EqualsByContent(ValueCVC<TValue> x, ValueCVC<TValue> y)
			{
				return x.Value.Equals(y.Value);
			}

			#region IEqualityComparer<ValueCVC<TValue>> Members

			bool IEqualityComparer<ValueCVC<TValue>>.Equals(ValueCVC<TValue> x, ValueCVC<TValue> y)
			{
				return this.EqualsByContent(x, y);
			}

			public int GetHashCode1(ValueCVC<TValue> obj)
			{
				return obj.Value.GetHashCode() ^ 0;
			}

			int IEqualityComparer<ValueCVC<TValue>>.GetHashCode(ValueCVC<TValue> obj)
			{
				return this.GetHashCode1(obj);
			}

			#endregion IEqualityComparer<ValueCVC<TValue>> Members
		}

		#region CAD
		/// <summary>
		/// Re-reads the CAD selection and selects its standard document in the finder if there is
		/// one. It then refreshes the buttons and the part view, and returns whether the selected
		/// standard document ID is unchanged.
		/// </summary>
		public override bool OnCADRefresh()
		{
			int oldDocId = mCADSelStd.ID;
			CADrefresh();
			bool isSameDoc = (oldDocId == mCADSelStd.ID);
			if (mCADSelStd.ID > 0)
				pfc.SelectDocument(mCADSelStd);
			RefreshButtons();
			pfc.dcpPart.Rebind(true);
			return isSameDoc;
		}

		/// <summary>
		/// Each getter refreshes the static selection first, so it never returns a stale value.
		/// </summary>
		protected static DBDocument GetCADSelDoc()
		{
			CADrefresh();
			return mCADSelDoc;
		}

		protected static DBDocument GetCADSelStd()
		{
			CADrefresh();
			return mCADSelStd;
		}

		protected static CADOccurrence GetCADSelOcc()
		{
			CADrefresh();
			return mCADSelOcc;
		}

		protected static void CADConnect()
		{
			CadServer.CADMan.EnsureConnect();
		}

		/// <summary>
		/// Resets the three cached fields, then fills them only when the active CAD document has
		/// exactly one selected item and that item is an occurrence. mCADSelDoc is loaded from the
		/// database by the occurrence's path. mCADSelStd is the standard document found from that
		/// file, read with all properties, with each SMAPVAR property overwritten by the current
		/// CAD variable value converted out of SI into the property's unit and format. A failure
		/// while finding or loading leaves mCADSelStd empty.
		/// </summary>
		protected static void CADrefresh()
		{
			CADConnect();

			mCADSelDoc = new DBDocument();
			mCADSelStd = new DBDocument();
			mCADSelOcc = null;

			CADDocumentBase doc = PDMCad.CADMaster.ActiveDocument;
			if ((doc == null) || (doc.SelectSet.Count != 1))
				return;
			// Select set access is 1-based.
			mCADSelOcc = doc.SelectSet[1, false, true] as CADOccurrence;

			if (mCADSelOcc == null)
				return;
			string fPath = mCADSelOcc.FullName;
			I_SMAPDocument doc1 = mCADSelDoc;

			DBDoc.GetDoc(fPath, doc1);
			mCADSelDoc = (DBDocument)doc1;

			DBDocument findDoc = null;
			try
			{
				findDoc = PFCore.FindDocument(StdDocument.GetStdDocFromStream(fPath));
			}
			catch (Exception) {}
			
			if (findDoc != null)
			{
				try
				{
					I_SMAPDocument doc2 = new DBDocument();
					DBDoc.GetDoc(findDoc.ID, doc2);
					((DBDocument)doc2).DB_ReadAll(true);
					foreach (PropValTwin tw in ((I_Document)doc2).Properties)
					{
						if (tw.SmapTyp == PROP_CLASS.SMAPVAR)
						{
							I_SMAPProperty prop = DBCache.CatProp[((I_Document)doc2).ID_Cat, tw.Id_prop];
							((DBDocument)doc2).Properties[tw.Id_prop].StrVal = Convert.ToString(UnitMan.ValueToString(
								UnitMan.ValueFromSI(Convert.ToDouble(CadServer.CADMan.GetVariable(prop.Variable)), prop.UnitClass),
								prop.UnitClass, prop.Unit, tw.ValFormat));
						}
					}
					mCADSelStd = (DBDocument)doc2;
				}
				catch (Exception) {}
			}
		}

		/// <summary>
		/// Copies the open options chosen in the part panel to the application at appIdx.
		/// </summary>
		protected void SetOpenParams(int appIdx)
		{
			CadServer.CADMan.SetDocumentOpenParams(
				pfc.dcpPart.GetOpenParameters(), appIdx);
		}

		/// <summary>
		/// Turns off the print, page setup, top-level, read-only and lightweight open options for
		/// appIdx before beforePlace opens a variant for editing.
		/// </summary>
		protected void SuppressOpenParams(int appIdx)
		{
			CadServer.CADMan.SetDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS.EDRAWINGS_PRINT_ON_OPEN, appIdx, false);
			CadServer.CADMan.SetDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS.OPEN_TOP_LEVEL, appIdx, false);
			CadServer.CADMan.SetDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS.EDRAWINGS_PAGE_SETUP, appIdx, false);
			CadServer.CADMan.SetDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS.AS_READONLY, appIdx, false);
			CadServer.CADMan.SetDocumentOpenParam(UNICAD_OPEN_DOCUMENT_PARAMS.LIGHTWEIGHT, appIdx, false);
		}

		protected DNFFilter GetQSFilter()
		{
			return null;
		}

		/// <summary>
		/// Sub items exist only for two or more viewers: the first (bold, tag 0) uses the main open
		/// handler, and the rest use miOpen_Click with their index as tag. For example, three
		/// viewers give tags 0, 1 and 2 and a fixedCount of 3, while a single viewer gives no sub
		/// items and a fixedCount of 0.
		/// </summary>
		protected void RegisterViewers(string[] viewers)
		{
			btnOpen.SubItems.Clear();
			if (viewers != null && viewers.Length > 1)
			{
				DevComponents.DotNetBar.ButtonItem smwItem = new DevComponents.DotNetBar.ButtonItem();
				smwItem.Text = viewers[0];
				smwItem.FontBold = true;
				smwItem.Tag = 0;
				smwItem.Click += new EventHandler(ddcOpen_Button_Click);
				btnOpen.SubItems.Add(smwItem);
				for (int i = 1; i <= viewers.GetUpperBound(0); i++)
				{
					DevComponents.DotNetBar.ButtonItem item = new DevComponents.DotNetBar.ButtonItem();
					item.Text = viewers[i];
					item.Tag = i;
					item.Click += new EventHandler(miOpen_Click);
					btnOpen.SubItems.Add(item);
				}
			}
			fixedCount = btnOpen.SubItems.Count;
		}

		protected static CADOccurrence mCADSelOcc;
		protected static DBDocument mCADSelDoc = new DBDocument();
		protected static DBDocument mCADSelStd = new DBDocument();
		#endregion CAD

		#region actions
		/// <summary>
		/// Opens with application index 0. preAction hides the window, takes a catalog license and
		/// generates an orphan before the old-links check. A read-only attribute (skipped when
		/// isIDW holds) or a lock prompts the user, and No skips the open. Setting startingLicID to
		/// -1 after a successful open keeps the license; otherwise the finally's EndLicense
		/// releases it. Early returns also run the finally, which re-enables the form.
		/// </summary>
		private void ddcOpen_Button_Click(object sender, EventArgs e)
		{
			try
			{
				if (!BeforeDocOpen((DBDocument)actDoc))
					return;
				preAction();
				if (DoAbortAction(LayoutElement.GetControlLayout(btnOpen).text))
					return;
				FileDocument oOpenDoc = actDoc;
				int idxViewers = 0;
				new ExtProgram(FunctionTypes.VIEWERS);
				FileDocument doc = new FileDocument(oOpenDoc.FilePath);
				bool warnRO = false;
				// Connects to CAD only for extensions it supports; other files are still passed to
				// DocumentOpen.
				if (CadServer.CADMan.IsExtensionSupported(oOpenDoc.Extension))
					CadServer.CADMan.Connect(true, true);
				bool isRO = FileServer.IsReadOnly(oOpenDoc.ViewPath());
				bool isIDW = (Unicad.CADMaster.CADType == CAD_TYPE.AUTOCAD);
				string strMessageboxText = "";
				if ((!isIDW) && isRO)
				{
					warnRO = true;
					strMessageboxText = LocalLRS.GetStr("strFileROAttr", null);
				}
				else if ((!isRO) && FileServer.IsLocked(oOpenDoc.ViewPath()))
				{
					warnRO = true;
					strMessageboxText = LocalLRS.GetStr("strFileROLocked", null);
				}
				if (warnRO)
				{
					warnRO = (showActionQuery(strMessageboxText + "\r\n" + oOpenDoc.FriendlyPath() + "\r\n"
						+ LocalLRS.GetStr("strFileROOpen", null), MessageBoxButtons.YesNo) == DialogResult.No);
				}
				if (!warnRO)
				{
					SetOpenParams(idxViewers);
					CadServer.CADMan.DocumentOpen(oOpenDoc.ViewPath());
					startingLicID = -1;
				}
				postAction();
				OnAfterDocumentOpen(new DBDocument.DocumentEventArgs(actDoc));
			}
			catch (Exception oExcept)
			{
				showActionMessage(LocalLRS.GetStr("strErrOpen", null) + "\r\n" + oExcept.Message, true);
			}
			finally
			{
				this.EndLicense();
				Form.AllowExternShow = true;
				Form.Enabled = true;
			}
		}

		/// <summary>
		/// Opens with the viewer whose index is in the clicked item's Tag. Orphans are generated
		/// first, and CAD started only for that is quit again when the viewer index is above 0. No
		/// license is taken here, and the finally only re-enables the form.
		/// </summary>
		private void miOpen_Click(object sender, EventArgs e)
		{
			try
			{
				if (!BeforeDocOpen((DBDocument)actDoc))
					return;

				preActionWindowState();

				int appIdx = System.Convert.ToInt32(((DevComponents.DotNetBar.ButtonItem)sender).Tag);

				TryGenerate((appIdx > 0), false);

				SetOpenParams(appIdx);
				CadServer.CADMan.DocumentOpen(actDoc.DisplayPath(), appIdx);

				postActionWindowState();
				OnAfterDocumentOpen(new DBDocument.DocumentEventArgs(actDoc));
			}
			catch (Exception oExcept)
			{
				showActionMessage(LocalLRS.GetStr("strErrOpen", null) + "\r\n" + oExcept.Message, true);
			}
			finally
			{
				Form.Enabled = true;
			}
		}

		/// <summary>
		/// Only catalog orphans are generated. CAD_Get_Object is read before generating, so when
		/// doCloseCreatedCAD is set, CAD is quit only if it was not already running.
		/// </summary>
		protected void TryGenerate(bool doCloseCreatedCAD, bool bRunCAdAsProcess = false)
		{
			if ((actDoc.ID_Cat > 0) && (actDoc.StatusID == STATUS.ORPHAN))
			{
				// check for existing doc (GenerateCalc would open a second one and fail thereafter !)
				bool wasDocGenerated = CadServer.CADMan.CAD_Get_Object();
				((StdDocument)actDoc).Generate(
					new LogMan(), true, null, true);

				if (!wasDocGenerated && doCloseCreatedCAD)
				{
					CadServer.CADMan.Quit();
				}
			}
		}
		
		/// <summary>
		/// Place is checked again before acting; if it is no longer possible, the button is
		/// disabled and the user is told. Otherwise the order is: Before event, old-links check,
		/// beforePlace, insert into CAD, write occurrence properties, offer to replace other
		/// versions, then keep the license and restore the window. A false result from beforePlace
		/// skips only the insert block.
		/// </summary>
		private void btnPlace_Click(object sender, EventArgs e)
		{
			if (!CanPlace())
			{
				showActionMessage(Singleton<LRS>.Instance["AlleVia.SMAP.PartFinderLib", "errPlaceNotAvailable",
					"Place is not available."], true);
				btnPlace.Enabled = false;
				return;
			}
			try
			{
				if (!BeforeDocPlace((DBDocument)actDoc))
					return;
				if (DoAbortAction(LayoutElement.GetControlLayout(btnPlace).text))
					return;

				if (beforePlace())
				{
					UNICAD_ADD_DOCUMENT_ERRORS errInsert = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
					// Pf_Place returns the new occurrence's index, which afterPlace and
					// ReplaceOldVersionsBySource use; the second argument is true when the draft
					// mode setting is INSIDE.
					int occurenceIndex = CadServer.CADMan.Pf_Place(placeDoc.DisplayPath(),
						Settings.PlaceToDraftMode == Settings.EPlaceToDraftMode.INSIDE,
						pfc.PFCoreOptions.chkSimplify.Checked,
						null, ref errInsert);
					if (errInsert != UNICAD_ADD_DOCUMENT_ERRORS.NONE)
						throw new CADPlaceException(LR_PLACE_ERRS[(int)errInsert]);

					afterPlace(occurenceIndex);

					ReplaceOldVersionsBySource(occurenceIndex);
				}

				startingLicID = -1;
				postAction();
				OnAfterDocumentPlace(new DBDocument.DocumentEventArgs(actDoc));
			}
			catch (CADPlaceException oExcept)
			{
				showActionMessage(oExcept.Message, true);
			}
			catch (Exception oExcept)
			{
				showActionMessage(LocalLRS.GetStr("strErrPlace", null) + "\r\n" + oExcept.Message, true);
			}
			finally
			{
				this.EndLicense();
				Form.Enabled = true;
				Form.AllowExternShow = true;
			}
		}

		/// <summary>
		/// For catalog documents, a license for the catalog's product is taken unless one is
		/// already held; UNDEF products are stored without asking for a license. startingLicID
		/// records only a newly taken license, so EndLicense releases that one and leaves licenses
		/// from earlier actions alone. A refused license throws LicenseException before any
		/// generation.
		/// </summary>
		private void preAction()
		{
			preActionWindowState();
			if (actDoc.ID_Cat > 0)
			{
				StdDocument stdDoc = (StdDocument)actDoc;
				LIC_PRODUCTS neededProduct = LicenseClient.TranslateCatalogID2Product(pfc.DocumentCategory.Catalog);
				if (!catalogLics.Contains(neededProduct))
				{
					LicenseClient lc = new LicenseClient(false);
					if ((neededProduct == LIC_PRODUCTS.UNDEF) || (lc.GetLicense(neededProduct, true)))
						catalogLics.Add(neededProduct, lc);
					else
						throw new LicenseException();
					startingLicID = (int)neededProduct;
				}
				TryGenerate(false, false);
			}
		}

		/// <summary>
		/// Prepares placeDoc and returns false to skip the insert when a managed document would go
		/// into an unmanaged assembly or when the variant dialog is cancelled; both checks come
		/// before preAction, so no license is taken in those cases. modifiedFilePath stays empty,
		/// so each ternary below takes its first branch.
		/// </summary>
		private bool beforePlace()
		{
			bool doPlace = true;
			DBDocument doc = actDoc;
			bool hasVariant = ((FileDocument)actDoc).HasVariant;
			string modifiedFilePath = "";

			if (FileServer.GetFileSystem(doc.FilePath) == FILE_SYSTEM.MANAGED
				&& FileServer.GetFileSystem(CadServer.CADMan.ActDocFullName) != FILE_SYSTEM.MANAGED)
			{
				showActionMessage(LocalLRS.GetStr("strASMUnmanaged", null), false);
				return false;
			}

			if (hasVariant)
			{
				frmVariant.SortString = pfc.dcpPart.SortString;
				frmVariant.Document = doc;
				if (frmVariant.ShowDialog(this) == DialogResult.Cancel)
					return false;
			}
			
			preAction();

			if (chkCopyPart.Checked)
			{
				string sNewDoc;
				// On managed platforms, the expected name comes from the stored filePath and the
				// copy path is recomputed from the document; otherwise both come from the text
				// box, which the user may have edited.
				if (Settings.ManagedPlatform)
				{
					sNewDoc = System.Convert.ToString((String.IsNullOrEmpty(modifiedFilePath) ? cbpPartPath.filePath : modifiedFilePath));
					placeDoc = PFCore.LicMode.CopyToWF(doc, 
						System.Convert.ToString((String.IsNullOrEmpty(modifiedFilePath) ? getCopyFilePath(doc.DisplayPath(), hasVariant) : modifiedFilePath)),
						hasVariant);
				}
				else
				{
					sNewDoc = System.Convert.ToString((String.IsNullOrEmpty(modifiedFilePath) ? cbpPartPath.txtPath.Text : modifiedFilePath));
					placeDoc = PFCore.LicMode.CopyToWF(doc,
						System.Convert.ToString((String.IsNullOrEmpty(modifiedFilePath) ? getCopyFilePath(sNewDoc, hasVariant) : modifiedFilePath)),
						hasVariant);
				}

				FileServer.ClearReadOnly(placeDoc.DisplayPath());
				FileServer.ClearLocal(placeDoc.DisplayPath());
				// CopyToWF can return a different name than the one asked for; the user is then
				// shown both paths.
				if (placeDoc.DisplayPath() != sNewDoc)
				{
					MessageBox.Show(LocalLRS.GetStr("strDifferentCopy1", null)
		                 + "\r\n" + sNewDoc + "\r\n"
		                 + LocalLRS.GetStr("strDifferentCopy2", null)
                         + "\r\n" + placeDoc.FriendlyPath(), 
                          Branding.AppName, MessageBoxButtons.OK, MessageBoxIcon.Information,
                          MessageBoxDefaultButton.Button1, (MessageBoxOptions)0x40000);
				}
				// Recomputed so the path box shows the next copy target.
				refreshPartPath(); 
			}
			else
				placeDoc = (string.IsNullOrEmpty(modifiedFilePath)) ? doc : new FileDocument(modifiedFilePath);

			// A variant is opened, given the chosen characteristic values and saved before it is
			// placed.
			if (hasVariant)
			{
				// load from DB
				SuppressOpenParams(0);
				CADDocumentBase openDoc = PDMCad.CADMaster.OpenTopLevelDocument(
					FileServer.GetCADPath(placeDoc.DisplayPath(), CAD_ACTION.CAD_Open),
					Unicad.CADMaster.CADType == CAD_TYPE.AUTOCAD);
				ApplyVariantOnOpenDoc(openDoc);

				// With ReleaseAfterGenerate on this target platform, the variant is saved under a
				// temporary name such as "~varmod_bolt.ext" in the temp folder, and its properties
				// and status are written. The temporary file is then copied over placeDoc's file
				// and deleted.
				if (Settings.TargetPlatform == Settings.ETargetPlatform.VAULT
						&& Settings.ReleaseAfterGenerate)
				{
					//do a modify and load back as modified from local
					string newPath = FileServer.BuildPath(
						FileServer.GetTempDirectory(),
						"~varmod_" + FileServer.GetFileName(placeDoc.FilePath));

					openDoc.SaveAs(newPath, false);
					CadServer.CADMan.WriteAllProps(newPath, placeDoc.Props, true, false);
					openDoc.SetStatus(0);
					openDoc.Save(false);
					openDoc.Close(false);

					FileServer.Copy(newPath, placeDoc.FilePath, true);
					FileServer.DeleteFile(newPath, false);
				}
				else
				{
					// modify as is orphan in db
					openDoc.Save(false);
					openDoc.Close(false);
					// On managed platforms, the saved file is checked in and copied to the local
					// path, and other local files sharing the name before the last underscore are
					// deleted. For "bolt_a1.ext" the pattern is "bolt*", so "bolt_b2.ext" is
					// removed while "bolt_a1.ext" stays. A name without an underscore makes
					// Substring throw, and the outer catch skips the cleanup.
					if (Settings.ManagedPlatform)
					{
						FileServer.CheckIn(placeDoc.DisplayPath());
						FileServer.Copy(
							FileServer.GetCADPath(placeDoc.FilePath, CAD_ACTION.CAD_Write),
							FileServer.GetLocalPath(placeDoc.FilePath), true);
						try
						{
							// remove local folder files which are not the modified variant
							string oriFilename = FileServer.GetFileNameWithoutExtension(placeDoc.FilePath);
							oriFilename = oriFilename.Substring(0, oriFilename.LastIndexOf('_'));
							foreach (string fullPath
								in FileServer.GetFiles(
									FileServer.GetLocalPath(FileServer.GetParentFolderName(placeDoc.FilePath)),
									oriFilename + "*"))
							{
								try
								{
									if (!fullPath.Equals(FileServer.GetLocalPath(placeDoc.FilePath),
										StringComparison.InvariantCultureIgnoreCase))
									{
										FileServer.DeleteFile(fullPath, true);
									}
								}
								catch (Exception) { } // path manipulation may throw an exception for weird look alikes to the standard hash names
							}
						}
						catch (Exception) { }
					}
				}

				if (chkCopyPart.Checked || String.IsNullOrEmpty(modifiedFilePath))
				{
					// only history items of standards belonging to DA can be modified
					// so if copied we just had a doc owned by DA
					// if not modified by user we always got belonging to DA back from query
					PFCore.LicMode.updateVariant((DBDocument)placeDoc);
				}
			}

			if (chkCopyPart.Checked)
			{
				// Raised only for copies, and carries the document actually placed.
				AfterCopyPlace?.Invoke(this, new PlaceEventArgs(placeDoc));
			}

			CadServer.CADMan.Connect(true, false);

			return doPlace;
		}

		/// <summary>
		/// Writes the finder's occurrence properties only when the active document is an assembly;
		/// the license-mode hook runs in every case.
		/// </summary>
		private void afterPlace(int occIdx)
		{
			CADAsmDocument asmDoc = PDMCad.CADMaster.ActiveDocument as CADAsmDocument;
			if (asmDoc != null)
				pfc.WriteOccurrenceProps(asmDoc.Occurrences[occIdx]);
			PFCore.LicMode.AfterOccPlace(occIdx, false);
		}

		/// <summary>
		/// Makes two passes over the dialog rows. The first writes each value with its unit, such
		/// as "12 mm", as a custom property of the selection. The second edits the CAD variable and
		/// re-adds the occurrence to the selection. The top-level assembly is then updated once.
		/// </summary>
		protected void applyVariantOnSelectedDoc()
		{
			SMAPPropDef prop = null;
			string val = "";
			foreach (EditVariantSet.VarCharRow varChar in frmVariant.VarCharTable)
			{
				GetPropVal(varChar, ref prop, ref val);
				CadServer.CADMan.Write_Custom_Prop_SELSET1(prop.Name, Convert.ToString(val) + " " + varChar.strUnit, 1);
			}
			foreach (EditVariantSet.VarCharRow varChar in frmVariant.VarCharTable)
			{
				GetPropVal(varChar, ref prop, ref val);
				CadServer.CADMan.ModifyActDoc(prop.Variable,
					Convert.ToString(val), varChar.strUnit);
				mCADSelOcc.AddToSelectSet(false);
			}
			((Unicad.CADAsmDocumentBase)mCADSelOcc.TopLevelDoc).UpdateAll(true);
			// note that plugin must mark modification for doc at CADWin::IsDocumentModified()
		}

		/// <summary>
		/// Loads the file properties first if they are not yet read. Each variable is edited in the
		/// document at oDoc's path, and the same value with its unit is recorded as a custom file
		/// property. Properties are written once after the loop.
		/// </summary>
		protected void ApplyVariantOnOpenDoc(CADDocumentBase oDoc)
		{
			SMAPPropDef prop = null;
			string val = "";

			if (!placeDoc.File_PropsLoaded)
				placeDoc.File_ReadProps(true, true);

			foreach (EditVariantSet.VarCharRow varChar in frmVariant.VarCharTable)
			{
				GetPropVal(varChar, ref prop, ref val);
				CadServer.CADMan.g_VariableEdit(prop.Variable,
					Convert.ToString(val), varChar.strUnit, prop.UnitClass, oDoc.FullName);

				((PropMan)placeDoc.Properties).NewCustom(prop.Name,
					Convert.ToString(val) + " " + varChar.strUnit);
			}
			placeDoc.File_WriteProps(true);

			if (oDoc != null)
				CadServer.CADMan.g_UpdateVariables(oDoc.FullName);
		}

		/// <summary>
		/// Same steps as ApplyVariantOnOpenDoc, but targets the active CAD document's path and does
		/// no final variable update.
		/// </summary>
		protected void applyVariantOnOpenDoc()
		{
			SMAPPropDef prop = null;
			string val = "";

			if (!placeDoc.File_PropsLoaded)
				placeDoc.File_ReadProps(true, true);

			foreach (EditVariantSet.VarCharRow varChar in frmVariant.VarCharTable)
			{
				GetPropVal(varChar, ref prop, ref val);
				CadServer.CADMan.g_VariableEdit(prop.Variable,
					Convert.ToString(val), varChar.strUnit, prop.UnitClass, CadServer.CADMan.ActDocFullName);

				((PropMan)placeDoc.Properties).NewCustom(prop.Name,
					Convert.ToString(val) + " " + varChar.strUnit);
			}
			placeDoc.File_WriteProps(true);

			CADDocumentBase oDoc = PDMCad.CADMaster.ActiveDocument;
		}

		/// <summary>
		/// Looks up the property definition by the variant document's category and the row's ID;
		/// both outputs are overwritten.
		/// </summary>
		protected void GetPropVal(EditVariantSet.VarCharRow varChar, ref SMAPPropDef prop, ref string val)
		{
			prop = (SMAPPropDef)DBCache.CatProp[frmVariant.Document.ID_Cat, varChar.ID];
			val = varChar.strVal;
		}

		/// <summary>
		/// By default the window is restored after the message, since the failed action hid it in
		/// preActionWindowState.
		/// </summary>
		protected void showActionMessage(string message, bool postWinState = true)
		{
			MessageBox.Show(message, Branding.AppName,
				MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1,
                (MessageBoxOptions)0x40000);
			if (postWinState)
				postActionWindowState();
		}

		protected DialogResult showActionQuery(string message, MessageBoxButtons buttonsONLY)
		{
			return MessageBox.Show(message, Branding.AppName,
				buttonsONLY, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1,
                (MessageBoxOptions)0x40000);
		}

		/// <summary>
		/// Lists the family member paths skipped by GetDocsByGUID_CVC; nothing is shown for null or
		/// empty input.
		/// </summary>
		protected void TryShowFMInfo(List<string> FMs)
		{
			if ((FMs == null) || (FMs.Count == 0))
				return;
			MessageBox.Show(LocalLRS.GetStr("strFOAPNotSupported", null) + "\r\n\r\n" + string.Join("\r\n", FMs.ToArray()),
				Branding.AppName,
				MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1,
                (MessageBoxOptions)0x40000);
		}
		/// <summary>
		/// The user's choice is remembered only under Indeterminate, where the checkbox is theirs
		/// to set.
		/// </summary>
		private void chkCopyPart_Click(object sender, System.EventArgs e)
		{
			if (cwfBehavior == CheckState.Indeterminate)
			{
				lastCheckedCWF = chkCopyPart.Checked;
			}
			applyCwfOnASMWorkingFolderCheckbox();
			this.refreshPartPath();
		}

		private void pfc_VCharSelectionChanged(object sender, EventArgs e)
		{
			mAllVCharsSelected = ((TrueVPM)sender).AreAllSelected;
			this.RefreshButtons();
		}

		/// <summary>
		/// Checked and Unchecked fix the box and disable it; Indeterminate restores lastCheckedCWF.
		/// The box then stays enabled only if place is enabled, the setting is EDITABLE and the
		/// platform is not managed. For example, Indeterminate with lastCheckedCWF true on a
		/// managed platform leaves the box checked but disabled.
		/// </summary>
		protected void applyCWFbehavior()
		{
			chkCopyPart.Enabled = true;
			switch (cwfBehavior)
			{
				case CheckState.Checked:
					chkCopyPart.Checked = true;
					chkCopyPart.Enabled = false;
					break;
				case CheckState.Unchecked:
					chkCopyPart.Checked = false;
					chkCopyPart.Enabled = false;
					break;
				case CheckState.Indeterminate:
					chkCopyPart.Checked = lastCheckedCWF;
					break;
			}
			
			// bPlace in case CWF Setting changes between dialogs in one session
			chkCopyPart.Enabled = btnPlace.Enabled && chkCopyPart.Enabled
				&& (Settings.CopyToWorkingFolder == EConfigCheckBoxAccess.EDITABLE)
				&& !Settings.ManagedPlatform;

			applyCwfOnASMWorkingFolderCheckbox();
		}

		/// <summary>
		/// On non-managed platforms with place enabled, the box is checked when the license allows
		/// assembly paths, copy-part is on, and the setting is FIXED_ON, or EDITABLE with
		/// lastCheckedAsmF true. It is editable only under EDITABLE with copy-part on, so FIXED_ON
		/// with copy-part on gives checked and disabled. In every other case the box is cleared and
		/// disabled.
		/// </summary>
		private void applyCwfOnASMWorkingFolderCheckbox()
		{
			if (!Settings.ManagedPlatform && btnPlace.Enabled)
			{
				chkASMfolder.Checked = PFCore.LicMode.allowASMpath()
					&& chkCopyPart.Checked
					&& (((Settings.UseASMWorkingFolder == EConfigCheckBoxAccess.EDITABLE) && lastCheckedAsmF)
						|| (Settings.UseASMWorkingFolder == EConfigCheckBoxAccess.FIXED_ON));

				chkASMfolder.Enabled =
					(Settings.UseASMWorkingFolder == EConfigCheckBoxAccess.EDITABLE)
					&& chkCopyPart.Checked;
			}
			else
			{
				chkASMfolder.Checked = false;
				chkASMfolder.Enabled = false;
			}
		}

		/// <summary>
		/// The folder is the active assembly's when that option is checked and an assembly is open,
		/// otherwise the working folder. The original file name is joined to it, and the license
		/// mode derives the final copy path.
		/// </summary>
		protected string getCopyFilePath(string origPath, bool isVariant)
		{
			string sFolder = null;
			if (chkASMfolder.Checked && CadServer.CADMan.IsAssemblyOpen())
			{
				sFolder = this.getASMFolder(Settings.WorkingFolder);
			}
			else
			{
				sFolder = Settings.WorkingFolder;
			}
			return PFCore.LicMode.getCopyPath(FileServer.BuildPath(sFolder,
				FileServer.GetFileName(origPath)),
				isVariant);
		}

		/// <summary>
		/// Returns the folder of the active assembly.
		/// If the assembly has not been saved yet, a save dialog with the given default folder appears
		/// and the assembly is saved there; if Cancel is pressed the default folder is returned.
		/// </summary>
		/// <returns></returns>
		protected string getASMFolder(string defaultFolder)
		{
			string sFullName = CadServer.CADMan.ActDocFullName;
			if (FileServer.FileExists(sFullName))
			{
				return FileServer.GetParentFolderName(sFullName);
			}
			else
			{
				sfdAsm.InitialDirectory = defaultFolder;
				sfdAsm.FileName = FileServer.GetFileName(sFullName);
				string sAsmFolder = null;
				// A failed save-as falls back to the default folder, just as Cancel does.
				if (sfdAsm.ShowDialog(BROWSE_STYLE.SAVE, this.FindForm()) == DialogResult.OK)
				{
					sFullName = sfdAsm.FileName;
					try
					{
						CadServer.CADMan.ActDocSaveAs(sFullName, DisplayAlerts.CADApp);
						sAsmFolder = FileServer.GetParentFolderName(sFullName);
					}
					catch (Exception)
					{
						sAsmFolder = defaultFolder;
					}
				}
				else
				{
					return defaultFolder;
				}
				return sAsmFolder;
			}
		}

		/// <summary>
		/// beforePlace may open and close documents, so the current selection is stored first and
		/// added back when the selection comes back empty. ReplaceInSelSet then works on that
		/// selection.
		/// </summary>
		private void btnReplace_Click(object sender, EventArgs e)
		{
			try
			{
				if (!BeforeDocReplace((DBDocument)actDoc))
					return;
				if (DoAbortAction(LayoutElement.GetControlLayout(btnReplace).text))
					return;

				/* if the user selects a sheet in a drawing the set consists of a 
				 * 'SELSET' occ representing the selected sheet.
				 * In this case we need to switch to the sheet temporarily for 
				 * replacing/pasting
				 * so we store the occurences and switch to the sheet.
				 * This only works for views in the same drawing.
				 */
				Microsoft.VisualBasic.Collection lstSelSetOccData = PDMCad.CADMaster.ActiveDocument.SelectSet.GetAll(false, true);

				if (beforePlace())
				{
					if ((lstSelSetOccData?.Count > 0) && (PDMCad.CADMaster.ActiveDocument.SelectSetCount == 0))
					{
						// re-add stored occs
						foreach (object o in lstSelSetOccData)
						{
							PDMCad.CADMaster.ActiveDocument.SelectSet.Add(o, false);
						}
					}
					
					ReplaceInSelSet();
					postAction();
					OnAfterDocumentReplace(new DBDocument.DocumentEventArgs(actDoc));
				}
			}
			catch (CADPlaceException oExcept)
			{
				showActionMessage(oExcept.Message, true);
			}
			catch (Exception oExcept)
			{
				showActionMessage(LocalLRS.GetStr("strErrReplace", null) + "\r\n" + oExcept.Message, true);
			}
			finally
			{
				this.EndLicense();
				Form.AllowExternShow = true;
			}
		}

		/// <summary>
		/// Works on the CAD selection rather than the finder, and returns when the selected
		/// occurrence has no standard document (ID of 0 or less). After the variant dialog, the
		/// values are applied to the selection, occurrence properties are written, and the variant
		/// is recorded for the selected occurrence's document. EndLicense runs after the try rather
		/// than in a finally.
		/// </summary>
		private void btnModify_Click(object sender, EventArgs e)
		{
			try
			{
				CADrefresh();
				if (mCADSelStd.ID <= 0)
					return;

				frmVariant.SortString = pfc.dcpPart.SortString;
				frmVariant.Document = mCADSelStd;
				if (frmVariant.ShowDialog(this) == DialogResult.Cancel)
					return;

				preActionWindowState();

				applyVariantOnSelectedDoc();
				pfc.WriteOccurrenceProps(mCADSelOcc);
				PFCore.LicMode.updateVariant(mCADSelDoc);

				startingLicID = -1;
				postAction();
			}
			catch (Exception oExcept)
			{
				showActionMessage(LocalLRS.GetStr("strErrModify", null) + "\r\n" + oExcept.Message, true);
			}
			this.EndLicense();
			Form.AllowExternShow = true;
		}

		/// <summary>
		/// The minimize option minimizes the form; with neither minimize nor hide the form is
		/// shown, and with hide it is closed.
		/// </summary>
		protected virtual void postActionWindowState()
		{
			if (pfc.PFCoreOptions.rbMinimize.Checked)
			{
				((DevComponents.DotNetBar.RibbonForm)Form).WindowState = FormWindowState.Minimized;
			}
			else if (!pfc.PFCoreOptions.rbHide.Checked)
			{
				Form.Show(pfc.PFCoreOptions.rbMinimize.Checked);
			}
			else if (pfc.PFCoreOptions.rbHide.Checked)
			{
				Form.Close();
			}
		}

		/// <summary>
		/// The common success path: re-enable the form, reconnect to CAD and restore the window.
		/// </summary>
		private void postAction()
		{
			Form.Enabled = true;
			CADConnect();
			postActionWindowState();
		}
		#endregion actions

		#region replace pasting
		/// <summary>
		/// Handles a quick-place source that is an occurrence, or a coordinate system whose parent
		/// is one: it writes the finder's properties to that occurrence, selects it and refreshes
		/// from CAD. Null values and other types do nothing.
		/// </summary>
		private void AfterQPlace()
		{
			if (qpSource.Value != null)
			{
				switch (qpSource.Type)
				{
					case CADHELPERTYPE.CADOCCURRENCE:
						if (qpSource.Value.Type == UNICAD_OBJECT_TYPE.OCCURRENCE)
						{
							CADOccurrence srcOcc = (CADOccurrence)qpSource.Value;
							pfc.WriteOccurrenceProps(srcOcc);
							srcOcc.AddToSelectSet(true);
							OnCADRefresh();
						}
						break;
					case CADHELPERTYPE.CADCO:
						CADDocumentBase srcDoc = ((CADCoordinateSystem)qpSource.Value).ParentDoc;
						if (srcDoc.Type == UNICAD_OBJECT_TYPE.OCCURRENCE)
						{
							CADOccurrence srcOcc = (CADOccurrence)srcDoc;
							pfc.WriteOccurrenceProps(srcOcc);
							srcOcc.AddToSelectSet(true);
							OnCADRefresh();
						}
						break;
				}
			}
		}

		/// <summary>
		/// Called after a place, this offers to swap other versions of the placed document in the
		/// active assembly. The new occurrence is keyed by the placed GUID and its characteristics,
		/// the assembly's occurrences are grouped by path, and their documents are grouped by GUID.
		/// The full comparer is used only when the new occurrence has characteristics in the
		/// current language. A negative index, a non-assembly document or a GUID missing from the
		/// lookup ends the method silently.
		/// </summary>
		protected void ReplaceOldVersionsBySource(int occIdx)
		{
			if (occIdx < 0)
				return;

			// get the new occ
			if (!(PDMCad.CADMaster.ActiveDocument is CADAsmDocument))
				return;
			CADAsmDocument asmDoc = (CADAsmDocument)PDMCad.CADMaster.ActiveDocument;

			// get FilePath and CVC of new occ
			ValueCVC<string> newFP_CVC = new ValueCVC<string>(
				placeDoc.GUIDVer.GUID,
				asmDoc.Occurrences[occIdx].VirtualCharacteristics);

			// get all other ol occs of same FilePath and CVC from newFP_CVC inside active doc
			IDictionary<ValueCVC<string>, IList<CADOccurrence>> occsByFP_CVC
				= GetOccsByFP_CVC(newFP_CVC.CVC.GetLanguages().Contains(LocalLRS.Lang));
			if (occsByFP_CVC == null)
				return;

			// get SMAPGUIDs of CAD FilePaths and go for DB data
			IDictionary<ValueCVC<string>, IList<ValueCVC<StdDocument>>> docsByGUID_CVC
				= GetDocsByGUID_CVC(occsByFP_CVC.Keys, null);
			// No dictionary for fake GUIDs is passed, so occurrences without a readable GUID are
			// left out here.
			if (docsByGUID_CVC == null)
				return;

			// do nothing if triggering occ was filemanager-opened
			if (!docsByGUID_CVC.ContainsKey(newFP_CVC))
				return;

			// ignore docs without VC
			List<ValueCVC<StdDocument>> docsByGUID_CVC_wVC = new List<ValueCVC<StdDocument>>();
			// Candidates are documents of the same GUID that have variants, whose version differs
			// from the placed one, and whose path and characteristics match occurrences in the
			// assembly. For example, placing version 3 while two occurrences of version 2 exist
			// makes version 2 a candidate, and after Yes both occurrences are replaced.
			foreach (ValueCVC<StdDocument> newGUID_CVC in GetDocsWVarChars(docsByGUID_CVC[newFP_CVC]))
			{
				// remove later versions
				if ((newGUID_CVC.Value.GUIDVer.Version.CompareTo(placeDoc.GUIDVer.Version) != 0)
					&& occsByFP_CVC.ContainsKey(new ValueCVC<string>(newGUID_CVC.Value.FilePath, newGUID_CVC.CVC)))
				{
					docsByGUID_CVC_wVC.Add(newGUID_CVC);
				}
			}

			// do nothing if none of the other occs match
			if (docsByGUID_CVC_wVC.Count == 0)
				return;

			// ask Q to user to replace older instances for candidate ovs
			if (showActionQuery(string.Format(LocalLRS.GetStr("strReplaceDiffVerBySrc", null), "\r\n")
				, MessageBoxButtons.YesNo) != DialogResult.Yes)
				return;

			// The license-mode place hooks wrap the whole replacement.
			PFCore.LicMode.BeforePlace();
			ReplaceOccs(docsByGUID_CVC_wVC, occsByFP_CVC);
			PFCore.LicMode.AfterPlace();
		}

		/// <summary>
		/// Replaces the selected occurrences with placeDoc. Selected occurrences are grouped by
		/// path and looked up as documents, and family members are reported and skipped. The same
		/// lookup is then done for the whole assembly. For each selected document group, the user
		/// may widen the replace to every occurrence of its variant documents.
		/// </summary>
		protected void ReplaceInSelSet()
		{
			CADDocumentBase activeDoc = PDMCad.CADMaster.ActiveDocument;
			if (activeDoc == null)
				return;

			List<CADOccurrence> occsInSRFUnion = activeDoc.SelectSet.GetOccurrences(true);

			// Fake GUIDs are shared by both lookups below, so a file without a readable GUID gets
			// the same GUID in the selection and in the whole assembly.
			Dictionary<string, string> fakeGuidByFP = new Dictionary<string, string>();

			// get all subselected occs and their doc guids
			bool cvcExistInSource = false;
			// cvcExistInSource stays false, so occurrences are grouped by path alone, and each
			// group is keyed with its first occurrence's characteristics.
			IDictionary<ValueCVC<string>, IList<CADOccurrence>> subSelOccsByFP_CVC
				= GetOccsByFP_CVC(occsInSRFUnion.ToArray(), cvcExistInSource);

            List<string> foundFMs = new List<string>();
			IDictionary<ValueCVC<string>, IList<ValueCVC<StdDocument>>> subSelDocsByGUID_CVC
				= GetDocsByGUID_CVC(subSelOccsByFP_CVC.Keys, fakeGuidByFP, foundFMs);

            TryShowFMInfo(foundFMs);

			if (subSelDocsByGUID_CVC == null)
				return;	// replacing canceled

			// get all occs and GUIDs
			IDictionary<ValueCVC<string>, IList<CADOccurrence>> allOccsByFP_CVC
				= GetOccsByFP_CVC(cvcExistInSource);

			// get SMAPGUIDs of CAD FilePaths and go for DB data
			IDictionary<ValueCVC<string>, IList<ValueCVC<StdDocument>>> allDocsByGUID_CVC
				= GetDocsByGUID_CVC(allOccsByFP_CVC.Keys, fakeGuidByFP);
			if (allDocsByGUID_CVC == null)
				return;	// replacing canceled

			PFCore.LicMode.BeforePlace();

			// there are new revision docs to replace older documents

			// replace all occs of the same vc
			foreach (KeyValuePair<ValueCVC<string>, IList<ValueCVC<StdDocument>>> kvp in subSelDocsByGUID_CVC)
			{
				// Collects every variant document of this GUID and characteristics in the whole
				// assembly. When some of their occurrences are not selected, the user chooses
				// between replacing all of them or only the selection.
				ICollection<ValueCVC<StdDocument>> newRevDocsWVarChars = GetDocsWVarChars(allDocsByGUID_CVC[kvp.Key]);
				bool replAllRevDocs = false;
				// ask to replace all if occs of newRevDocsWVarChars are not even
				if (!AreAllDocOccsInSelSet(kvp.Value, subSelOccsByFP_CVC,
					newRevDocsWVarChars, allOccsByFP_CVC))
				{
					string sMsg = LocalLRS.GetStr("strMultipleOccs", null)
						+ "\r\n" + kvp.Value[0].Value.PartName;
					replAllRevDocs = (showActionQuery(sMsg, MessageBoxButtons.YesNo) == DialogResult.Yes);
				}

				// replace selected occs
				ReplaceOccs(replAllRevDocs ? newRevDocsWVarChars : kvp.Value,
					replAllRevDocs ? allOccsByFP_CVC : subSelOccsByFP_CVC);
			}
			
			PFCore.LicMode.AfterPlace();
		}

		/// <summary>
		/// Replaces each occurrence matching a document's path and characteristics with placeDoc.
		/// The CAD replace is skipped for occurrences already at placeDoc's path, but afterPlace
		/// runs for every one. The first error throws CADPlaceException, so later occurrences stay
		/// unreplaced.
		/// </summary>
		protected void ReplaceOccs(ICollection<ValueCVC<StdDocument>> iclRplDocCVCs,
			IDictionary<ValueCVC<string>, IList<CADOccurrence>> idtRplOccsByFP_CVC)
		{
			foreach (ValueCVC<StdDocument> rplDocCVC in iclRplDocCVCs)
			{
				foreach (CADOccurrence occToReplace in idtRplOccsByFP_CVC[new ValueCVC<string>(rplDocCVC.Value.FilePath, rplDocCVC.CVC)])
				{
					if (occToReplace.FullName != placeDoc.DisplayPath())
					{
						// insert the new occ
						UNICAD_ADD_DOCUMENT_ERRORS o_err = UNICAD_ADD_DOCUMENT_ERRORS.NONE;
						CadServer.CADMan.ActDocOccurrenceReplace(occToReplace.Index,
							placeDoc.DisplayPath(), false, false, ref o_err);
						if (o_err != UNICAD_ADD_DOCUMENT_ERRORS.NONE)
							throw new CADPlaceException(LR_REPLACE_ERRS[(int)o_err]);
					}
					// do stuff with the new occ
					afterPlace(occToReplace.Index);
				}
			}
		}

		/// <summary>
		/// Returns null unless the active document is an assembly; otherwise copies its 1-based
		/// occurrences, RealCount of them, into a 0-based array and groups them.
		/// </summary>
		protected static IDictionary<ValueCVC<string>, IList<CADOccurrence>> GetOccsByFP_CVC(bool cvcExistInSource)
		{
			// null, if not in CADAsm doc
			CADDocumentBase activeDoc = PDMCad.CADMaster.ActiveDocument;
			if ((activeDoc == null) || (!typeof(CADAsmDocumentBase).IsInstanceOfType(activeDoc)))
				return null;
			CADAsmDocumentBase CADAsmDoc = (CADAsmDocumentBase)activeDoc;

			CADOccurrence[] occsInActiveDoc = new CADOccurrence[CADAsmDoc.Occurrences.RealCount];
			for (int i = 1; i <= CADAsmDoc.Occurrences.RealCount; i++)
				occsInActiveDoc[i - 1] = CADAsmDoc.Occurrences[i];

			return GetOccsByFP_CVC(occsInActiveDoc, cvcExistInSource);
		}

		/// <summary>
		/// Split set of occs into subsets by FilePath and CVC.
		/// </summary>
		/// <param name="iclOccs">occs to group</param>
		/// <returns>dictionary</returns>
		protected static IDictionary<ValueCVC<string>, IList<CADOccurrence>> GetOccsByFP_CVC(
			ICollection<CADOccurrence> iclOccs, bool cvcExistInSource)
		{
			if (iclOccs == null)
				return null;

			// The full comparer splits groups by characteristics too; the light comparer splits by
			// path only. Two occurrences of "a.ext" with different characteristics form two groups
			// with the full comparer and one group with the light comparer.
			Dictionary<ValueCVC<string>, IList<CADOccurrence>> oService = null;
			if (cvcExistInSource)
				oService = new Dictionary<ValueCVC<string>, IList<CADOccurrence>>(cmpStringCVC);
			else
				oService = new Dictionary<ValueCVC<string>, IList<CADOccurrence>>(cmpStringLightCVC);			

			// assign all occs to subsets
			foreach (CADOccurrence occ in iclOccs)
			{
				ValueCVC<string> valcvcOcc = new ValueCVC<string>(occ.FullName, occ.VirtualCharacteristics);

				if (oService.ContainsKey(valcvcOcc))
				{
					// append occ to existing subset
					oService[valcvcOcc].Add(occ);
				}
				else
				{
					// add new subset with occ
					oService.Add(valcvcOcc,
						new List<CADOccurrence>(new CADOccurrence[] { occ }));
				}
			}

			return oService;
		}

		/// <summary>
		/// Retrieves documents belonging to FilePaths, groups them by GUID and CVC.
		/// </summary>
		/// <param name="iclFPs">FilePaths as occurrence characteristic</param>
		/// <returns>dictionary</returns>
		protected static IDictionary<ValueCVC<string>, IList<ValueCVC<StdDocument>>> GetDocsByGUID_CVC(ICollection<ValueCVC<string>> iclFPs
			, IDictionary<string, string> idtFakeGUIDByFP, List<string> foundFMs = null)
		{
			// Family members are skipped and added to foundFMs. Files in the standard folder are
			// read as standard documents; missing ones, and those older than VERSION_WITH_GUID,
			// get a fake document, or none when idtFakeGUIDByFP is null. Documents with an empty
			// GUID are dropped, and the rest are grouped by GUID and characteristics with the full
			// comparer.
			if (iclFPs == null)
				return null;

			Dictionary<ValueCVC<string>, IList<ValueCVC<StdDocument>>> oService
								= new Dictionary<ValueCVC<string>, IList<ValueCVC<StdDocument>>>(cmpStringCVC);

			// assign all ol FP_CVCs docs to guids and subsets
			foreach (ValueCVC<string> valFP_CVC in iclFPs)
			{
                if (CadServer.CADMan.IsFamilyMember(valFP_CVC.Value))
                {
                    if (foundFMs != null)
                        foundFMs.Add(valFP_CVC.Value);
                    continue;
                }

                StdDocument doc = null;
				if (FileServer.IsStdFolder(valFP_CVC.Value))
					doc = StdDocument.GetStdDocFromStream(valFP_CVC.Value);
				if ((doc == null) || (doc.GUIDVer.Version.IsOlderThan(VERSION_WITH_GUID)))
				{
					// create service doc which does not represent belongsTo relation
					doc = CreateFakeDoc(valFP_CVC.Value, idtFakeGUIDByFP);
				}

				if ((doc != null) && (!(doc.GUIDVer.GUID.Equals(GUIDVer.EMPTY))))
				{
					ValueCVC<string> valGUID_CVC = new ValueCVC<string>(doc.GUIDVer.GUID, valFP_CVC.CVC);
                    ValueCVC<StdDocument> valDoc_CVC = new ValueCVC<StdDocument>(doc, valFP_CVC.CVC);
					if (oService.ContainsKey(valGUID_CVC))
					{
                        // append GUID_CVC doc to existing occ subset
                        oService[valGUID_CVC].Add(valDoc_CVC);
					}
					else
					{
                        // add new occ subset with new GUID_CVC doc
                        oService.Add(valGUID_CVC,
                            new List<ValueCVC<StdDocument>>(new ValueCVC<StdDocument>[] { valDoc_CVC }));
					}
				}
			}

			return oService;
		}

		/// <summary>
		/// Choose all docs with VC
		/// </summary>
		/// <param name="iclDocs"></param>
		/// <returns></returns>
		protected static ICollection<ValueCVC<StdDocument>> GetDocsWVarChars(ICollection<ValueCVC<StdDocument>> iclDocs)
		{
			// Keeps only entries whose document has variants.
			ICollection<ValueCVC<StdDocument>> oService = new List<ValueCVC<StdDocument>>();
			foreach (ValueCVC<StdDocument> docGUID_CVC in iclDocs)
			{
				if (((FileDocument)docGUID_CVC.Value).HasVariant)
					oService.Add(docGUID_CVC);
			}
			return oService;
		}

		/// <summary>
		/// Compares the occs of OL docs in active asm with the ones in selection set.
		/// </summary>
		/// <param name="iclSubSelDocCVCs"></param>
		/// <param name="idtSelOccsByFP_CVC"></param>
		/// <param name="iclAllGUIDDocCVCs"></param>
		/// <param name="idtAllOccsByFP_CVC"></param>
		/// <returns></returns>
		protected static bool AreAllDocOccsInSelSet(ICollection<ValueCVC<StdDocument>> iclSubSelDocCVCs,
			IDictionary<ValueCVC<string>, IList<CADOccurrence>> idtSelOccsByFP_CVC,
			ICollection<ValueCVC<StdDocument>> iclAllGUIDDocCVCs,
			IDictionary<ValueCVC<string>, IList<CADOccurrence>> idtAllOccsByFP_CVC)
		{
			// Returns false if the assembly has more variant documents of this GUID than the
			// selection does, or if any document's path has more occurrences in the assembly than
			// are selected; for example, 4 occurrences of a path with 2 selected gives false.
			if (iclAllGUIDDocCVCs.Count > iclSubSelDocCVCs.Count)
				return false;

			foreach (ValueCVC<StdDocument> docGUID_CVC in iclAllGUIDDocCVCs)
			{
				ValueCVC<string> valFP_CVC = new ValueCVC<string>(
								docGUID_CVC.Value.FilePath, docGUID_CVC.CVC);
				if (idtAllOccsByFP_CVC[valFP_CVC].Count > idtSelOccsByFP_CVC[valFP_CVC].Count)
					return false;
			}

			return true;
		}

		/// <summary>
		/// Returns null without a dictionary. Otherwise the path gets a random GUID the first time
		/// and keeps it on later calls, with version 0, status EXISTS, and the path as part name,
		/// which the multiple-occurrences prompt shows.
		/// </summary>
		protected static StdDocument CreateFakeDoc(string fPath, IDictionary<string, string> idtGUIDByFP)
		{
			if (idtGUIDByFP == null)
				return null;

			StdDocument oService = new StdDocument(fPath) { PartName = fPath };
			oService.StatusID = STATUS.EXISTS;
			// create service doc which does not represent belongsTo relation
			if (!idtGUIDByFP.ContainsKey(fPath))
				idtGUIDByFP.Add(fPath, System.Guid.NewGuid().ToString("N"));
			oService.GUIDVer = new GUIDVer(idtGUIDByFP[fPath], 0);
			return oService;
		}

		/// <summary>
		/// Standard documents older than this version are handled with fake documents in
		/// GetDocsByGUID_CVC.
		/// </summary>
		protected static AlleVia.Common.SmapVersion VERSION_WITH_GUID = new AlleVia.Common.SmapVersion("5.50");
		#endregion replace pasting

		#region license
		/// <summary>
		/// Releases every held catalog license and empties the table; Dispose calls it.
		/// </summary>
		public override void FreeAllLics()
		{
			foreach (DictionaryEntry de in catalogLics)
			{
				((LicenseClient)de.Value).ReleaseLicense();
			}
			catalogLics.Clear();
		}

		protected void RemoveLic(int licID)
		{
			// Keys are LIC_PRODUCTS values stored as boxed enums, so the ID is looked up as one.
			LIC_PRODUCTS product = (LIC_PRODUCTS)licID;
			if (!catalogLics.Contains(product))
				return;
			((LicenseClient)catalogLics[product]).ReleaseLicense();
			catalogLics.Remove(product);
		}

		protected int startingLicID = -1;
		/// <summary>
		/// Releases only the license preAction recorded for the current action. Actions that
		/// succeed set startingLicID to -1 first, so their license stays held until FreeAllLics.
		/// </summary>
		protected void EndLicense()
		{
			if (startingLicID >= 0)
			{
				RemoveLic(startingLicID);
				startingLicID = -1;
			}
		}

		/// <summary>
		/// Requires a saved document whose view file exists. Documents with no category, or in
		/// catalog 0, need no product license. Otherwise the catalog's product must appear in
		/// PFCore.availProdsSort, which Array.BinarySearch requires to be sorted.
		/// </summary>
		protected bool CanLicense()
		{
			if (actDoc.ID <= 0
				|| !FileServer.FileExists(actDoc.ViewPath()))
				return false;

			if (pfc.DocumentCategory.ID <= 0)
				return true;

			return (pfc.DocumentCategory.Catalog == 0)
				|| (Array.BinarySearch(PFCore.availProdsSort,
					LicenseClient.TranslateCatalogID2Product(pfc.DocumentCategory.Catalog)) >= 0);
		}
		#endregion license
		
		#region manage horizontal / vertical layout
		/// <summary>
		/// Each checkbox stores its label in Tag whenever it has text, because vertical mode clears
		/// the text and shows an icon, and horizontal mode restores the text from Tag. At a screen
		/// ratio of 1.5, vertical mode gives a width of 120 * 1.5 = 180 with zoomed icons.
		/// Horizontal width runs from the panel's left edge to btnPlace's right edge.
		/// </summary>
		public override void SetLayoutMode()
		{
			base.SetLayoutMode();
			this.tlpOptions.Left = this.btnHide.Left;

			foreach (AlleVia.SMAP.Base.Controls.ToolTip.CheckBox cb in this.tlpOptions.Controls)
			{
				if (!string.IsNullOrEmpty(cb.Text))
					cb.Tag = cb.Text;
				cb.ToolTipText = cb.Tag.ToString();
				switch (pfc.LayoutMode)
				{
					case PFCore.LayoutModeEnum.VERTICAL:
						if (cb == this.chkCopyPart)
							cb.BackgroundImage = Properties.Resources._16_CopyToWorkingFolder.ToBitmap();
						if (cb == this.chkASMfolder)
							cb.BackgroundImage = Properties.Resources._16_AssemblyFolder.ToBitmap();
						this.tlpOptions.ColumnStyles[0].Width = 50;
						this.tlpOptions.ColumnStyles[1].Width = 50;
						cb.Text = "";
						if (Utils.GetScreenRatioX2() >= 1.5)
							cb.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom;
						else
							cb.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
						break;
					case PFCore.LayoutModeEnum.HORIZONTAL:
						cb.BackgroundImage = null;
						cb.Text = cb.Tag.ToString();
						this.tlpOptions.ColumnStyles[0].Width = 60;
						this.tlpOptions.ColumnStyles[1].Width = 40;
						break;
				}
			}

			switch (pfc.LayoutMode)
			{
				case PFCore.LayoutModeEnum.VERTICAL:
					tlpOptions.Width = (int)(120 * Utils.GetScreenRatioX2());
					break;
				case PFCore.LayoutModeEnum.HORIZONTAL:
					tlpOptions.Width = (btnPlace.Left + btnPlace.Width - tlpOptions.Left);
					break;
			}
		}

		/// <summary>
		/// Links the action buttons in the order place, replace, modify, open, ahead of the
		/// existing firstButton chain.
		/// </summary>
		private void InitControlLayout()
		{
			// place + replace + open (+ modify)
			// Y axis the same for all actions
			firstButton = new LayoutButton(btnPlace,
					new LayoutButton(btnReplace,
						new LayoutButton(btnModify,
							new LayoutButton(btnOpen, firstButton, true), false), true), true);
		}
		#endregion manage horizontal / vertical layout
		
		#region component designer

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ActionCAD));
			this.btnReplace = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.btnPlace = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.btnModify = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.btnOpen = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.chkASMfolder = new AlleVia.SMAP.Base.Controls.ToolTip.CheckBox();
			this.chkCopyPart = new AlleVia.SMAP.Base.Controls.ToolTip.CheckBox();
			this.tlpOptions = new System.Windows.Forms.TableLayoutPanel();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.tlpOptions.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnHide
			// 
			this.btnHide.Image = ((System.Drawing.Image)(resources.GetObject("btnHide.Image")));
			this.btnHide.Location = new System.Drawing.Point(202, 59);
			this.langRes1.SetLRSable(this.btnHide, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.btnHide.TabIndex = 4;
			this.btnHide.Text = "@#Close";
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "ActionCAD";
			// 
			// btnReplace
			// 
			this.btnReplace.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnReplace.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnReplace.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnReplace.Enabled = false;
			this.btnReplace.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnReplace.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnReplace.Image = ((System.Drawing.Image)(resources.GetObject("btnReplace.Image")));
			this.btnReplace.Location = new System.Drawing.Point(470, 59);
			this.langRes1.SetLRSable(this.btnReplace, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.btnReplace.Name = "btnReplace";
			this.btnReplace.Size = new System.Drawing.Size(128, 28);
			this.btnReplace.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnReplace.TabIndex = 6;
			this.btnReplace.Text = "@#Replace";
			this.btnReplace.ToolTipText = "";
			// 
			// btnPlace
			// 
			this.btnPlace.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnPlace.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnPlace.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnPlace.Enabled = false;
			this.btnPlace.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnPlace.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnPlace.Image = ((System.Drawing.Image)(resources.GetObject("btnPlace.Image")));
			this.btnPlace.Location = new System.Drawing.Point(604, 59);
			this.langRes1.SetLRSable(this.btnPlace, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.btnPlace.Name = "btnPlace";
			this.btnPlace.Size = new System.Drawing.Size(128, 28);
			this.btnPlace.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnPlace.TabIndex = 7;
			this.btnPlace.Text = "@#Place";
			this.btnPlace.ToolTipText = "";
			// 
			// btnModify
			// 
			this.btnModify.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnModify.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnModify.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnModify.Enabled = false;
			this.btnModify.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnModify.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnModify.Location = new System.Drawing.Point(470, 59);
			this.langRes1.SetLRSable(this.btnModify, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.btnModify.Name = "btnModify";
			this.btnModify.Size = new System.Drawing.Size(128, 28);
			this.btnModify.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnModify.TabIndex = 1;
			this.btnModify.Text = "@#Modify";
			this.btnModify.ToolTipText = "";
			this.btnModify.Visible = false;
			// 
			// btnOpen
			// 
			this.btnOpen.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnOpen.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOpen.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnOpen.Enabled = false;
			this.btnOpen.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOpen.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.btnOpen.Image = ((System.Drawing.Image)(resources.GetObject("btnOpen.Image")));
			this.btnOpen.Location = new System.Drawing.Point(336, 59);
			this.langRes1.SetLRSable(this.btnOpen, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.btnOpen.Name = "btnOpen";
			this.btnOpen.Size = new System.Drawing.Size(128, 28);
			this.btnOpen.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnOpen.TabIndex = 5;
			this.btnOpen.Text = "@#Open2";
			// 
			// chkASMfolder
			// 
			this.chkASMfolder.Appearance = System.Windows.Forms.Appearance.Normal;
			this.chkASMfolder.AutoSize = false;
			this.chkASMfolder.BackColor = System.Drawing.Color.Transparent;
			// 
			// 
			// 
			this.chkASMfolder.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkASMfolder.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkASMfolder.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.chkASMfolder.ImageIndex = -1;
			this.chkASMfolder.ImageList = null;
			this.chkASMfolder.Location = new System.Drawing.Point(0, 3);
			this.langRes1.SetLRSable(this.chkASMfolder, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.chkASMfolder.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
			this.chkASMfolder.Name = "chkASMfolder";
			this.chkASMfolder.Size = new System.Drawing.Size(315, 21);
			this.chkASMfolder.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chkASMfolder.TabIndex = 0;
			this.chkASMfolder.Text = "Use assembly folder as working folder";
			this.chkASMfolder.ToolTipText = "";
			// 
			// chkCopyPart
			// 
			this.chkCopyPart.Appearance = System.Windows.Forms.Appearance.Normal;
			this.chkCopyPart.AutoSize = false;
			this.chkCopyPart.BackColor = System.Drawing.Color.Transparent;
			this.chkCopyPart.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
			// 
			// 
			// 
			this.chkCopyPart.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkCopyPart.Dock = System.Windows.Forms.DockStyle.Fill;
			this.chkCopyPart.Enabled = false;
			this.chkCopyPart.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.chkCopyPart.ImageIndex = -1;
			this.chkCopyPart.ImageList = null;
			this.chkCopyPart.Location = new System.Drawing.Point(318, 3);
			this.langRes1.SetLRSable(this.chkCopyPart, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.chkCopyPart.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
			this.chkCopyPart.Name = "chkCopyPart";
			this.chkCopyPart.Size = new System.Drawing.Size(209, 21);
			this.chkCopyPart.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chkCopyPart.TabIndex = 1;
			this.chkCopyPart.Text = "#Copy parts";
			this.chkCopyPart.ToolTipText = "";
			// 
			// tlpOptions
			// 
			this.tlpOptions.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.tlpOptions.ColumnCount = 2;
			this.tlpOptions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60F));
			this.tlpOptions.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
			this.tlpOptions.Controls.Add(this.chkASMfolder, 0, 0);
			this.tlpOptions.Controls.Add(this.chkCopyPart, 1, 0);
			this.tlpOptions.Location = new System.Drawing.Point(202, 26);
			this.langRes1.SetLRSable(this.tlpOptions, global::AlleVia.Common.LRSOption.NO_LRS);
			this.tlpOptions.Name = "tlpOptions";
			this.tlpOptions.RowCount = 1;
			this.tlpOptions.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpOptions.Size = new System.Drawing.Size(530, 27);
			this.tlpOptions.TabIndex = 3;
			// 
			// ActionCAD
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.Controls.Add(this.tlpOptions);
			this.Controls.Add(this.btnOpen);
			this.Controls.Add(this.btnReplace);
			this.Controls.Add(this.btnPlace);
			this.Controls.Add(this.btnModify);
			this.langRes1.SetLRSable(this, global::AlleVia.Common.LRSOption.SET_LRS_text);
			this.Name = "ActionCAD";
			this.Size = new System.Drawing.Size(736, 90);
			this.Controls.SetChildIndex(this.btnModify, 0);
			this.Controls.SetChildIndex(this.btnPlace, 0);
			this.Controls.SetChildIndex(this.btnReplace, 0);
			this.Controls.SetChildIndex(this.btnOpen, 0);
			this.Controls.SetChildIndex(this.btnHide, 0);
			this.Controls.SetChildIndex(this.tlpOptions, 0);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.tlpOptions.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
