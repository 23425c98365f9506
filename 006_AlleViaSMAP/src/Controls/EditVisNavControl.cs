/*
 * Turns the inherited visual navigation control into an editor for user nodes, with toolbar
 * buttons and a context menu on the level list to add, delete, rename and change the picture of a
 * node. Button and menu clicks both lead into the virtual OnAddNode, OnDeleteNode, OnChangePic and
 * OnRename methods, which edit the EditVisNavReport data source and then rebind the view. Edits
 * that mark the control as modified go through OnChange, which raises ChangePending once and keeps
 * a flag set until AcceptChanges saves the user nodes and clears it. Edit commands are enabled
 * only while the selected node is a user node according to VisNavHelper.IsUserNode.
 */
using System;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace AlleVia.SMAP.Controls
{

	public class EditVisNavControl : VisNavControl
	{

		public EditVisNavControl()
		{
			// The Load handler is subscribed before InitializeComponent runs, and it resizes the
			// buttons once the text box height is final.
			Load += EditVisNavControl_Load;

			// This call is required by the Component Designer.
			InitializeComponent();

			// Setup the ToolTops
			btnLevelTop.Tooltip = Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncLevelTopToolTip", ""];
			// These lookups run after InitializeComponent, so they replace the literal tooltips
			// that the designer code assigns.
			btnLevelUp.Tooltip = Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncLevelUpToolTip", ""];
			btnChangePic.Tooltip = Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncChangePicToolTip", ""];
			btnDeleteNode.Tooltip = Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncDeleteNodeToolTip", ""];
			btnNewNode.Tooltip = Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncNewNodeToolTip", ""];
			btnNorms.Tooltip = Common.Singleton<AlleVia.Common.LRS>.Instance["AlleVia.SMAP.Controls", "vncNormsToolTip", "#Norms"];
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if ((components != null))
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region " Windows Form Designer generated code "

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		private AlleVia.SMAP.Base.Controls.ToolTip.Button withEventsField_btnNewNode;
		/// <summary>
		/// Each of these wrapper properties removes the Click handler from the old instance and
		/// adds it to the new one, so the assignment in InitializeComponent is what wires the
		/// event, and reassigning never leaves two subscriptions.
		/// </summary>
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnNewNode {
			get { return withEventsField_btnNewNode; }
			set {
				if (withEventsField_btnNewNode != null) {
					withEventsField_btnNewNode.Click -= btnNewNode_Click;
				}
				withEventsField_btnNewNode = value;
				if (withEventsField_btnNewNode != null) {
					withEventsField_btnNewNode.Click += btnNewNode_Click;
				}
			}
		}
		private AlleVia.SMAP.Base.Controls.ToolTip.Button withEventsField_btnDeleteNode;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnDeleteNode {
			get { return withEventsField_btnDeleteNode; }
			set {
				if (withEventsField_btnDeleteNode != null) {
					withEventsField_btnDeleteNode.Click -= btnDeleteNode_Click;
				}
				withEventsField_btnDeleteNode = value;
				if (withEventsField_btnDeleteNode != null) {
					withEventsField_btnDeleteNode.Click += btnDeleteNode_Click;
				}
			}
		}
		private AlleVia.SMAP.Base.Controls.ToolTip.Button withEventsField_btnChangePic;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnChangePic {
			get { return withEventsField_btnChangePic; }
			set {
				if (withEventsField_btnChangePic != null) {
					withEventsField_btnChangePic.Click -= btnChangePic_Click;
				}
				withEventsField_btnChangePic = value;
				if (withEventsField_btnChangePic != null) {
					withEventsField_btnChangePic.Click += btnChangePic_Click;
				}
			}
		}
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.ContextMenu cmEdit;
		private System.Windows.Forms.MenuItem withEventsField_mnuChangePic;
		internal System.Windows.Forms.MenuItem mnuChangePic {
			get { return withEventsField_mnuChangePic; }
			set {
				if (withEventsField_mnuChangePic != null) {
					withEventsField_mnuChangePic.Click -= mnuChangePic_Click;
				}
				withEventsField_mnuChangePic = value;
				if (withEventsField_mnuChangePic != null) {
					withEventsField_mnuChangePic.Click += mnuChangePic_Click;
				}
			}
		}
		private System.Windows.Forms.MenuItem withEventsField_mnuAdd;
		internal System.Windows.Forms.MenuItem mnuAdd {
			get { return withEventsField_mnuAdd; }
			set {
				if (withEventsField_mnuAdd != null) {
					withEventsField_mnuAdd.Click -= mnuAdd_Click;
				}
				withEventsField_mnuAdd = value;
				if (withEventsField_mnuAdd != null) {
					withEventsField_mnuAdd.Click += mnuAdd_Click;
				}
			}
		}
		private System.Windows.Forms.MenuItem withEventsField_mnuDeleteNode;
		internal System.Windows.Forms.MenuItem mnuDeleteNode {
			get { return withEventsField_mnuDeleteNode; }
			set {
				if (withEventsField_mnuDeleteNode != null) {
					withEventsField_mnuDeleteNode.Click -= mnuDelete_Click;
				}
				withEventsField_mnuDeleteNode = value;
				if (withEventsField_mnuDeleteNode != null) {
					withEventsField_mnuDeleteNode.Click += mnuDelete_Click;
				}
			}
		}
		private System.Windows.Forms.MenuItem withEventsField_mnuRenameNode;
		internal System.Windows.Forms.MenuItem mnuRenameNode {
			get { return withEventsField_mnuRenameNode; }
			set {
				if (withEventsField_mnuRenameNode != null) {
					withEventsField_mnuRenameNode.Click -= mnuRenameNode_Click;
				}
				withEventsField_mnuRenameNode = value;
				if (withEventsField_mnuRenameNode != null) {
					withEventsField_mnuRenameNode.Click += mnuRenameNode_Click;
				}
			}
		}
		/// <summary>
		/// Adds the three new buttons to the inherited paNavig and attaches cmEdit to lvLevel with
		/// label editing on. Delete, rename and change-picture start disabled until
		/// OnSelectedNodeChanged enables them.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditVisNavControl));
			this.btnNewNode = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.btnDeleteNode = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.btnChangePic = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.cmEdit = new System.Windows.Forms.ContextMenu();
			this.mnuAdd = new System.Windows.Forms.MenuItem();
			this.mnuDeleteNode = new System.Windows.Forms.MenuItem();
			this.mnuRenameNode = new System.Windows.Forms.MenuItem();
			this.mnuChangePic = new System.Windows.Forms.MenuItem();
			this.paNavig.SuspendLayout();
			this.paVisual.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.dvNorm).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
			this.SuspendLayout();
			//
			//paNavig
			//
			this.paNavig.Controls.Add(this.btnChangePic);
			this.paNavig.Controls.Add(this.btnDeleteNode);
			this.paNavig.Controls.Add(this.btnNewNode);
			this.langRes1.SetLRSable(this.paNavig, AlleVia.Common.LRSOption.Normal);
			this.paNavig.Size = new System.Drawing.Size(368, 28);
			this.paNavig.Controls.SetChildIndex(this.btnLevelUp, 0);
			this.paNavig.Controls.SetChildIndex(this.btnLevelTop, 0);
			this.paNavig.Controls.SetChildIndex(this.txNavig, 0);
			this.paNavig.Controls.SetChildIndex(this.btnNewNode, 0);
			this.paNavig.Controls.SetChildIndex(this.btnDeleteNode, 0);
			this.paNavig.Controls.SetChildIndex(this.btnChangePic, 0);
			//
			//lvLevel
			//
			this.lvLevel.ContextMenu = this.cmEdit;
			this.lvLevel.LabelEdit = true;
			this.langRes1.SetLRSable(this.lvLevel, AlleVia.Common.LRSOption.Normal);
			this.lvLevel.Size = new System.Drawing.Size(368, 304);
			//
			//imView
			//
			this.langRes1.SetLRSable(this.imView, AlleVia.Common.LRSOption.Normal);
			//
			//btnLevelUp
			//
			this.btnLevelUp.Location = new System.Drawing.Point(242, 3);
			this.langRes1.SetLRSable(this.btnLevelUp, AlleVia.Common.LRSOption.Normal);
			//
			//imSigns
			//
			this.imSigns.ImageStream = ((System.Windows.Forms.ImageListStreamer)resources.GetObject("imSigns.ImageStream"));
			this.langRes1.SetLRSable(this.imSigns, AlleVia.Common.LRSOption.Normal);
			this.imSigns.Images.SetKeyName(0, "");
			this.imSigns.Images.SetKeyName(1, "");
			this.imSigns.Images.SetKeyName(2, "");
			this.imSigns.Images.SetKeyName(3, "");
			//
			//btnLevelTop
			//
			this.btnLevelTop.Location = new System.Drawing.Point(266, 3);
			this.langRes1.SetLRSable(this.btnLevelTop, AlleVia.Common.LRSOption.Normal);
			//
			//imBackground
			//
			this.imBackground.ImageStream = ((System.Windows.Forms.ImageListStreamer)resources.GetObject("imBackground.ImageStream"));
			this.langRes1.SetLRSable(this.imBackground, AlleVia.Common.LRSOption.Normal);
			this.imBackground.Images.SetKeyName(0, "");
			//
			//paVisual
			//
			this.langRes1.SetLRSable(this.paVisual, AlleVia.Common.LRSOption.Normal);
			this.paVisual.Size = new System.Drawing.Size(368, 308);
			//
			//txNavig
			//
			this.txNavig.Border.Class = "TextBoxBorder";
			this.txNavig.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txNavig.Location = new System.Drawing.Point(2, 3);
			this.langRes1.SetLRSable(this.txNavig, AlleVia.Common.LRSOption.Persistent);
			this.txNavig.Size = new System.Drawing.Size(234, 21);
			//
			//dvNorm
			//
			this.langRes1.SetLRSable(this.dvNorm, AlleVia.Common.LRSOption.Normal);
			//
			//cmNorms
			//
			this.langRes1.SetLRSable(this.cmNorms, AlleVia.Common.LRSOption.Normal);
			//
			//ttVN
			//
			this.langRes1.SetLRSable(this.ttVN, AlleVia.Common.LRSOption.Normal);
			//
			//langRes
			//
			this.langRes1.ControlClass = "EditVisNavControl";
			//
			//btnNewNode
			//
			this.btnNewNode.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnNewNode.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnNewNode.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
			this.btnNewNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnNewNode.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
			this.btnNewNode.Image = ((System.Drawing.Image)resources.GetObject("btnNewNode.Image"));
			this.btnNewNode.Location = new System.Drawing.Point(292, 3);
			this.langRes1.SetLRSable(this.btnNewNode, AlleVia.Common.LRSOption.Normal);
			this.btnNewNode.Name = "btnNewNode";
			this.btnNewNode.Size = new System.Drawing.Size(20, 20);
			this.btnNewNode.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.btnNewNode.TabIndex = 4;
			this.btnNewNode.Tooltip = "New category";
			this.btnNewNode.ToolTipText = "New category";
			//
			//btnDeleteNode
			//
			this.btnDeleteNode.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnDeleteNode.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnDeleteNode.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
			this.btnDeleteNode.Enabled = false;
			this.btnDeleteNode.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnDeleteNode.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
			this.btnDeleteNode.Image = ((System.Drawing.Image)resources.GetObject("btnDeleteNode.Image"));
			this.btnDeleteNode.Location = new System.Drawing.Point(316, 3);
			this.langRes1.SetLRSable(this.btnDeleteNode, AlleVia.Common.LRSOption.Normal);
			this.btnDeleteNode.Name = "btnDeleteNode";
			this.btnDeleteNode.Size = new System.Drawing.Size(20, 20);
			this.btnDeleteNode.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.btnDeleteNode.TabIndex = 5;
			this.btnDeleteNode.Tooltip = "Delete category";
			this.btnDeleteNode.ToolTipText = "Delete category";
			//
			//btnChangePic
			//
			this.btnChangePic.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnChangePic.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
			this.btnChangePic.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
			this.btnChangePic.Enabled = false;
			this.btnChangePic.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnChangePic.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, System.Convert.ToByte(238));
			this.btnChangePic.Image = ((System.Drawing.Image)resources.GetObject("btnChangePic.Image"));
			this.btnChangePic.Location = new System.Drawing.Point(340, 3);
			this.langRes1.SetLRSable(this.btnChangePic, AlleVia.Common.LRSOption.Normal);
			this.btnChangePic.Name = "btnChangePic";
			this.btnChangePic.Size = new System.Drawing.Size(20, 20);
			this.btnChangePic.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
			this.btnChangePic.TabIndex = 6;
			this.btnChangePic.Tooltip = "Change picture ...";
			this.btnChangePic.ToolTipText = "Change picture ...";
			//
			//cmEdit
			//
			this.langRes1.SetLRSable(this.cmEdit, AlleVia.Common.LRSOption.Normal);
			this.cmEdit.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuAdd,
				this.mnuDeleteNode,
				this.mnuRenameNode,
				this.mnuChangePic
			});
			//
			//mnuAdd
			//
			this.mnuAdd.Index = 0;
			this.langRes1.SetLRSable(this.mnuAdd, AlleVia.Common.LRSOption.Normal);
			this.mnuAdd.Shortcut = System.Windows.Forms.Shortcut.Ins;
			this.mnuAdd.Text = "Add node";
			//
			//mnuDeleteNode
			//
			this.mnuDeleteNode.Enabled = false;
			this.mnuDeleteNode.Index = 1;
			this.langRes1.SetLRSable(this.mnuDeleteNode, AlleVia.Common.LRSOption.Normal);
			this.mnuDeleteNode.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.mnuDeleteNode.Text = "Delete node";
			//
			//mnuRenameNode
			//
			this.mnuRenameNode.Enabled = false;
			this.mnuRenameNode.Index = 2;
			this.langRes1.SetLRSable(this.mnuRenameNode, AlleVia.Common.LRSOption.Normal);
			this.mnuRenameNode.Shortcut = System.Windows.Forms.Shortcut.F2;
			this.mnuRenameNode.Text = "Rename node";
			//
			//mnuChangePic
			//
			this.mnuChangePic.Enabled = false;
			this.mnuChangePic.Index = 3;
			this.langRes1.SetLRSable(this.mnuChangePic, AlleVia.Common.LRSOption.Normal);
			this.mnuChangePic.Shortcut = System.Windows.Forms.Shortcut.F3;
			this.mnuChangePic.Text = "Change picture...";
			//
			//EditVisNavControl
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(96.0f, 96.0f);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Normal);
			this.Name = "EditVisNavControl";
			this.Size = new System.Drawing.Size(368, 336);
			this.Controls.SetChildIndex(this.paNavig, 0);
			this.Controls.SetChildIndex(this.paVisual, 0);
			this.paNavig.ResumeLayout(false);
			this.paVisual.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.dvNorm).EndInit();
			((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
			this.ResumeLayout(false);
		}
		#endregion


		/// <summary>
		/// Hides the base property with a typed view, so it throws InvalidCastException if the base
		/// data source is any other type.
		/// </summary>
		protected new Document.EditVisNavReport DataSource
		{
			get { return (Document.EditVisNavReport)base.DataSource; }
		}

		/// <summary>
		/// Logger used by the catch blocks of the edit commands and AcceptChanges. It is not
		/// assigned anywhere in this class.
		/// </summary>
		public Base.LogMan lm;

		/// <summary>
		/// Hides the base member and reads and writes currVNC directly.
		/// </summary>
		public new string CurrentLevelVNC {
			get { return currVNC; }
			set { currVNC = value; }
		}

		/// <summary>
		/// Falls back to the current level when nothing is selected, whereas SelectedNodeVNC
		/// returns an empty string in that case.
		/// </summary>
		public string SelectedVNC {
			get {
				if (SelectedVisualNode == null) {
					return CurrentLevelVNC;
				} else {
					return SelectedVisualNode.VNC;
				}
			}
		}

		public string SelectedNodeVNC {
			get {
				if (SelectedVisualNode == null) {
					return "";
				} else {
					return SelectedVisualNode.VNC;
				}
			}
		}

		/// <summary>
		/// The file dialog opens at the selected node's current image path, and an empty result
		/// such as a cancel does nothing. The selection is captured before Rebind and reassigned
		/// afterwards. This path does not call OnChange.
		/// </summary>
		protected virtual async void OnChangePic() {
			try {
				string s = await Base.VisNavHelper.BrowseForVisNavImageAsync(Base.VisNavHelper.FindNodeImagePath(SelectedNodeVNC, true), FindForm());
				if (Strings.Len(s) > 0) {
					Document.VisNavSet.VisualNodeRow sel = SelectedVisualNode;
					if (Base.VisNavHelper.ChangeImage(s, SelectedNodeVNC, true)) {
						Rebind();
						SelectedVisualNode = sel;
					}
				}
			} catch (Exception ex) {
				lm.Log(ex, Base.LogMan.LOG_MODE.ALL);
			}
		}

		protected virtual void OnDeleteNode() {
			try {
				// Nodes added in this session are deleted without a prompt, and the short-circuit
				// skips the message box for them. Other nodes need a Yes. With no selection,
				// SelectedVisualNode.VNC throws and the exception is logged.
				if ((arrAddedNodes.Contains(SelectedVisualNode.VNC) || Base.Controls.MsgBox.Create().Show(Base.LocalLRS.GetStr("strVisNavConfirmDeleteNode"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, Base.LogMan.strApp) == DialogResult.Yes)) {
					DataSource.DeleteUserNode(SelectedNodeVNC);
					Rebind();
					OnChange();
				}
			} catch (Exception ex) {
				lm.Log(ex, Base.LogMan.LOG_MODE.ALL);
			}
		}

		protected virtual void OnAddNode() {
			try {
				// The dialog receives the data source and the current level as parent, so the new
				// node is created under the level being shown.
				AssignVNCForm frm = new AssignVNCForm(DataSource);
				frm.ParentVNC = CurrentLevelVNC;

				if (frm.ShowDialog(this) == DialogResult.OK) {
					Document.VisNavSet.VisualNodeRow newNode = DataSource.AddUserNode(frm.VNC);
					Rebind();
					// The new node is selected and put into label edit at once, so the user names
					// it right away. Its VNC is recorded once in arrAddedNodes.
					SelectedVisualNode = newNode;
					lvLevel.EditLabel();
					if (!arrAddedNodes.Contains(frm.VNC)) {
						arrAddedNodes.Add(frm.VNC);
					}
					OnChange();
				}
			} catch (Exception ex) {
				lm.Log(ex, Base.LogMan.LOG_MODE.ALL);
			}
		}

		#region "Changes pending?"

		public delegate void ChangePendingEventHandler();
		protected bool m_ChangesPending;

		public bool ChangesPending {
			get { return m_ChangesPending; }
		}

		public event ChangePendingEventHandler ChangePending;
		/// <summary>
		/// ChangePending fires only on the first change. Later changes do nothing until
		/// AcceptChanges clears the flag.
		/// </summary>
		protected void OnChange()
		{
			if (!m_ChangesPending) {
				if (ChangePending!= null) {
					ChangePending();
				}
				m_ChangesPending = true;
			}
		}

		/// <summary>
		/// If saving throws, the flag stays true and the error is only logged, so callers still see
		/// ChangesPending as true.
		/// </summary>
		public void AcceptChanges()
		{
			try {
				DataSource.SaveAllUserNodes();
				Base.VisNavHelper.AcceptChanges();
				m_ChangesPending = false;
			} catch (Exception ex) {
				lm.Log(ex, Base.LogMan.LOG_MODE.ALL);
			}
		}

		#endregion

		/// <summary>
		/// VNCs of nodes added through OnAddNode. Nothing in this class removes entries, not even
		/// AcceptChanges.
		/// </summary>
		protected System.Collections.ArrayList arrAddedNodes = new System.Collections.ArrayList();

		/// <summary>
		/// Only user nodes may be renamed, and any exception while checking also cancels the edit.
		/// </summary>
		protected override void OnBeforeLabelEdit(object sender, System.Windows.Forms.LabelEditEventArgs e)
		{
			try {
				if (!Base.VisNavHelper.IsUserNode(SelectedNodeVNC)) {
					e.CancelEdit = true;
				}
			} catch (Exception ex) {
				e.CancelEdit = true;
			}

			// The Del shortcut is removed while the label is being edited, and OnAfterLabelEdit
			// puts it back.
			if (!e.CancelEdit) {
				//Deaktivate the shortcut to avoid unintended deletions
				mnuDeleteNode.Shortcut = System.Windows.Forms.Shortcut.None;
			}
		}

		protected override void OnAfterLabelEdit(object sender, System.Windows.Forms.LabelEditEventArgs e)
		{
			try {
				// A null label means the edit was cancelled, so no description is stored and no
				// change is raised.
				if ((e.Label != null)) {
					SelectedVisualNode.LangDesc = e.Label;
					OnChange();
				}
			} catch (Exception ex) {
			}

			//Set the shortcut back
			mnuDeleteNode.Shortcut = System.Windows.Forms.Shortcut.Del;
		}

		/// <summary>
		/// All five edit commands share one rule: enabled only when a node is selected and it is a
		/// user node. If the check throws, the commands keep their previous states.
		/// </summary>
		protected override void OnSelectedNodeChanged(EventArgs e)
		{
			base.OnSelectedNodeChanged(e);

			try {
				btnDeleteNode.Enabled = SelectedVisualNode != null && Base.VisNavHelper.IsUserNode(SelectedVisualNode.VNC);
				mnuDeleteNode.Enabled = SelectedVisualNode != null && Base.VisNavHelper.IsUserNode(SelectedVisualNode.VNC);
				mnuRenameNode.Enabled = SelectedVisualNode != null && Base.VisNavHelper.IsUserNode(SelectedVisualNode.VNC);
				btnChangePic.Enabled = SelectedVisualNode != null && Base.VisNavHelper.IsUserNode(SelectedVisualNode.VNC);
				mnuChangePic.Enabled = SelectedVisualNode != null && Base.VisNavHelper.IsUserNode(SelectedVisualNode.VNC);
			} catch (Exception ex) {
			}
		}

		/// <summary>
		/// Only starts the edit, and OnBeforeLabelEdit then decides whether it may proceed.
		/// </summary>
		protected virtual void OnRename()
		{
			try {
				lvLevel.EditLabel();
			} catch (Exception ex) {
			}
		}

		/// <summary>
		/// The button and context-menu handlers below only forward to the shared virtual methods,
		/// so behaviour can be changed in one place.
		/// </summary>
		private void btnNewNode_Click(object sender, EventArgs e)
		{
			OnAddNode();
		}

		private void btnDeleteNode_Click(object sender, EventArgs e)
		{
			OnDeleteNode();
		}

		private void btnChangePic_Click(object sender, EventArgs e)
		{
			OnChangePic();
		}

		private void mnuDelete_Click(object sender, EventArgs e)
		{
			OnDeleteNode();
		}

		private void mnuChangePic_Click(object sender, EventArgs e)
		{
			OnChangePic();
		}

		private void mnuAdd_Click(object sender, EventArgs e)
		{
			OnAddNode();
		}

		private void mnuRenameNode_Click(object sender, EventArgs e)
		{
			OnRename();
		}

		/// <summary>
		/// The empty body replaces the base implementation, and base.SetLevelMenu is not called.
		/// </summary>
		protected override void SetLevelMenu()
		{
		}

		private void EditVisNavControl_Load(object sender, EventArgs e)
		{
			//to make the control more symmetrical but look the same, adapt the three buttons to the height of the textbox:
			this.btnChangePic.Height = this.txNavig.Height;
			// Every navigation button takes the text box height, and this runs on Load, when that
			// height is known.
			this.btnDeleteNode.Height = this.txNavig.Height;
			this.btnLevelTop.Height = this.txNavig.Height;
			this.btnLevelUp.Height = this.txNavig.Height;
			this.btnNewNode.Height = this.txNavig.Height;
			this.btnNorms.Height = this.txNavig.Height;
		}
	}
}
