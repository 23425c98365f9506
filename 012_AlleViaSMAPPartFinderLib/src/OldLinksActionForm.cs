/*
 * Shows a fixed-size, top-most dialog saying a document is old or has old links, or is invalid,
 * and offers three buttons. Each click handler sets its own DialogResult and hides the form, so
 * the caller reads the choice once ShowDialog returns. Set ActionText and PowerAction before
 * showing to relabel the action and power buttons.
 */
namespace AlleVia.SMAP.PartFinderLib;

/// <summary>
/// Provides a form with a close button a power action button and an update anyway button
/// </summary>
[System.Runtime.InteropServices.ComVisible(false)]
public class OldLinksActionForm : System.Windows.Forms.Form {
	internal Common.UserInterfaces.Controls.ButtonC btnAction;
	private System.ComponentModel.IContainer components;
	internal Common.UserInterfaces.Controls.ButtonC btnPowerAct;
	internal Common.UserInterfaces.Controls.LabelC lblOldLinks;
	internal Common.UserInterfaces.Controls.ButtonC btnAbort;
	internal Controls.SwitchContainer swcMessage;
	internal Common.UserInterfaces.Controls.LabelC lblInvalidDoc;
	protected ActionCAD.PowerActionEnum powerAct;

	protected string mActionText = "";
	/// <summary>
	/// Initializes a new instance of the <see cref="OldLinksActionForm"/> class
	/// </summary>
	public OldLinksActionForm() {

		// Must run first because it creates the buttons and sets the designer title and icon that
		// the lines below replace.
		InitializeComponent();

		btnAbort.Click += new System.EventHandler(this.btnAbort_Click);
		btnPowerAct.Click += new System.EventHandler(this.btnPowerAct_Click);
		btnAction.Click += new System.EventHandler(this.btnAction_Click);

		//Check for custom application title
		if(!string.IsNullOrEmpty(SMAP.Base.FormSet.AppProductName))
			Text = SMAP.Base.FormSet.AppProductName;

		if(SMAP.Base.FormSet.AppIcon is object)
			Icon = Base.FormSet.AppIcon;
	}

	/// <summary> 
	/// Clean up any resources being used.
	/// </summary>
	protected override void Dispose(bool disposing) {
		if(disposing) {
			if(components is object) {
				components.Dispose();
			}
		}
		base.Dispose(disposing);
	}

	#region "Windows Form Designer generated code"
	/// <summary> 
	/// Required method for Designer support - do not modify 
	/// the contents of this method with the code editor.
	/// </summary>
	[System.Diagnostics.DebuggerStepThrough()]
	private void InitializeComponent() {
		var resources = new System.ComponentModel.ComponentResourceManager(typeof(OldLinksActionForm));
		this.btnAbort = new Common.UserInterfaces.Controls.ButtonC();
		this.btnAction = new Common.UserInterfaces.Controls.ButtonC();
		this.btnPowerAct = new Common.UserInterfaces.Controls.ButtonC();
		this.lblOldLinks = new Common.UserInterfaces.Controls.LabelC();
		this.swcMessage = new Controls.SwitchContainer();
		this.lblInvalidDoc = new Common.UserInterfaces.Controls.LabelC();
		((System.ComponentModel.ISupportInitialize)this.swcMessage).BeginInit();
		this.swcMessage.SuspendLayout();
		this.SuspendLayout();
		//
		//btnAbort
		//
		this.btnAbort.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
		this.btnAbort.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
		this.btnAbort.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
		this.btnAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		this.btnAbort.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)238);
		this.btnAbort.Location = new System.Drawing.Point(11, 68);
		this.btnAbort.Name = "btnAbort";
		this.btnAbort.Size = new System.Drawing.Size(128, 28);
		this.btnAbort.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2000;
		this.btnAbort.TabIndex = 1;
		this.btnAbort.Text = "#Abort";
		//
		//btnAction
		//
		this.btnAction.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
		this.btnAction.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
		this.btnAction.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
		this.btnAction.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)238);
		this.btnAction.Location = new System.Drawing.Point(151, 68);
		this.btnAction.Name = "btnAction";
		this.btnAction.Size = new System.Drawing.Size(128, 28);
		this.btnAction.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2000;
		this.btnAction.TabIndex = 2;
		this.btnAction.Text = "#Action";
		//
		//btnPowerAct
		//
		this.btnPowerAct.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
		this.btnPowerAct.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
		this.btnPowerAct.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
		this.btnPowerAct.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)238);
		this.btnPowerAct.Location = new System.Drawing.Point(291, 68);
		this.btnPowerAct.Name = "btnPowerAct";
		this.btnPowerAct.Size = new System.Drawing.Size(128, 28);
		this.btnPowerAct.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2000;
		this.btnPowerAct.TabIndex = 3;
		this.btnPowerAct.Text = "#PowerAct";
		//
		//lblOldLinks
		//
		this.lblOldLinks.BackColor = System.Drawing.Color.Transparent;
		this.lblOldLinks.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblOldLinks.Dock = System.Windows.Forms.DockStyle.Fill;
		this.lblOldLinks.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)238);
		this.lblOldLinks.Location = new System.Drawing.Point(0, 0);
		this.lblOldLinks.Name = "lblOldLinks";
		this.lblOldLinks.Size = new System.Drawing.Size(215, 16);
		this.lblOldLinks.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2000;
		this.lblOldLinks.TabIndex = 0;
		this.lblOldLinks.Text = "#This document is old or has old links.";
		this.lblOldLinks.TextAlignment = System.Drawing.StringAlignment.Center;
		//
		//swcMessage
		//
		this.swcMessage.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
		this.swcMessage.Controls.Add(this.lblInvalidDoc);
		this.swcMessage.Controls.Add(this.lblOldLinks);
		this.swcMessage.DisabledBackColor = System.Drawing.Color.Empty;
		this.swcMessage.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (byte)0);
		this.swcMessage.Location = new System.Drawing.Point(8, 12);
		this.swcMessage.MinSize = new System.Drawing.Size(25, 25);
		this.swcMessage.Name = "swcMessage";
		this.swcMessage.SelectedControl = this.lblOldLinks;
		this.swcMessage.Size = new System.Drawing.Size(416, 48);
		this.swcMessage.TabIndex = 0;
		//
		//lblInvalidDoc
		//
		this.lblInvalidDoc.BackColor = System.Drawing.Color.Transparent;
		this.lblInvalidDoc.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
		this.lblInvalidDoc.Dock = System.Windows.Forms.DockStyle.Fill;
		this.lblInvalidDoc.Font = new System.Drawing.Font("Tahoma", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)238);
		this.lblInvalidDoc.Location = new System.Drawing.Point(0, 0);
		this.lblInvalidDoc.Name = "lblInvalidDoc";
		this.lblInvalidDoc.Size = new System.Drawing.Size(148, 16);
		this.lblInvalidDoc.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2000;
		this.lblInvalidDoc.TabIndex = 4;
		this.lblInvalidDoc.Text = "#This document is invalid.";
		this.lblInvalidDoc.TextAlignment = System.Drawing.StringAlignment.Center;
		//
		//OldLinksActionForm
		//
		this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
		this.CancelButton = this.btnAbort;
		this.ClientSize = new System.Drawing.Size(430, 109);
		this.Controls.Add(this.swcMessage);
		this.Controls.Add(this.btnPowerAct);
		this.Controls.Add(this.btnAction);
		this.Controls.Add(this.btnAbort);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
		this.Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = "OldLinksActionForm";
		this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "PartFinder";
		this.TopMost = true;
		((System.ComponentModel.ISupportInitialize)this.swcMessage).EndInit();
		this.swcMessage.ResumeLayout(false);
		this.swcMessage.PerformLayout();
		this.ResumeLayout(false);

	}
	#endregion

	/// <summary>
	/// Escape also reaches this handler, because btnAbort is the form's CancelButton, so the caller
	/// sees Abort.
	/// </summary>
	private void btnAbort_Click(object sender, System.EventArgs e) {
		DialogResult = System.Windows.Forms.DialogResult.Abort;
		Hide();
	}

	/// <summary>
	/// Ignore signals the choice labeled by ActionText.
	/// </summary>
	private void btnAction_Click(object sender, System.EventArgs e) {
		DialogResult = System.Windows.Forms.DialogResult.Ignore;
		Hide();
	}

	private void btnPowerAct_Click(object sender, System.EventArgs e) {
		DialogResult = System.Windows.Forms.DialogResult.OK;
		Hide();
	}

	/// <summary>
	/// Built once when the type initializes, so the texts come from the language loaded then. The
	/// order must match the PowerActionEnum values.
	/// </summary>
	protected static string[] LR_POWER_ACTION = {
		SMAP.Base.LocalLRS.GetStr("strPowerReplace"),
		SMAP.Base.LocalLRS.GetStr("strPowerRevision"),
		SMAP.Base.LocalLRS.GetStr("strPowerCopy")
	};
	[System.ComponentModel.DefaultValue("")]
	public string ActionText {
		get { return mActionText; }
		set {
			mActionText = value;
			btnAction.Text = value;
		}
	}
	[System.ComponentModel.DefaultValue(ActionCAD.PowerActionEnum.REPLACE)]
	public ActionCAD.PowerActionEnum PowerAction {
		get { return powerAct; }
		set {
			powerAct = value;
			// The enum value is used directly as an index, so only 0 to 2 are in range. Any other
			// value throws IndexOutOfRangeException.
			btnPowerAct.Text = LR_POWER_ACTION[(int)value];
		}
	}
	[System.ComponentModel.DefaultValue(true)]
	public bool PowerActionEnabled {
		get { return btnPowerAct.Enabled; }
		set {
			btnPowerAct.Enabled = value;
		}
	}
}
