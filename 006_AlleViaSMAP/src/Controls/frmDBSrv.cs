/*
 * A dialog that lets the user pick or type a server name in a combo box filled from a server list
 * file in the temp directory, and writes that list back when it closes. The public constructor
 * takes its icon and title from the parent form after the private constructor has built the
 * controls, set up localization and help, and loaded the list. On closing, the typed text and then
 * each combo item are added as rows to the dataset, and the dataset is saved to the same file.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls
{
	public class frmDBSrv : AlleVia.Common.UserInterfaces.Controls.FormC
	{
		/// <summary>
		/// Chains to the private constructor first, so the parent's icon and title replace the
		/// designer values.
		/// </summary>
		public frmDBSrv(Form xparent) : this()
		{
			Icon = xparent.Icon;
			Text = xparent.Text;
		}
		
		
		internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbServer;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnOk;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnCancel;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC pnlMain;
		const string pathtoxml = "_serverlist.dat";
		internal dsServer DsServer1 = new dsServer();
		internal AlleVia.Common.UserInterfaces.Controls.RibbonMainC RibbonMainC1;
		AlleVia.Common.UserInterfaces.Controls.ToolStripMenuItemC btnHelp;
		
		private frmDBSrv() 
		{
			// Hooking Closing rather than a button means the list is saved on OK, Cancel or any
			// other close.
			Closing += frmDBSrv_Closing;
			
			//This call is required by the designer.
			InitializeComponent();
			
			//Add any initialization after the InitializeComponent() call.
            
			if (!DesignMode)
			{
				//Set base controls for language
				AlleVia.Common.UserInterfaces.Controls.HelpSettings hs = SMAP.Base.Settings.CreateHelpSettings("DBAdmin", "Database_Manager.htm");
				Initialize(SMAP.Base.LocalLRS.CreateILRSx(), SMAP.Base.BaseSettings.SettingsManagerRoaming, hs);
				
				btnHelp.Image = SMAP.Base.Resources._16_Help.ToBitmap();
				btnHelp.Tooltip = Common.Singleton<Common.LRS>.Instance["AlleVia.SMAP.Controls", "btnHelp.Tooltip", "#Help tooltip"];
				btnHelp.Click += (sender, e) =>
				{
					Help.ShowHelp(this, HelpNamespace, HelpKeyword);
				};
				
            
				try
				{	
					
					// If the file is missing or unreadable, the catch leaves the combo empty. If
					// it holds zero rows, setting SelectedIndex to 0 throws and is caught the same
					// way.
					DsServer1.ReadXml(AlleVia.SMAP.Base.FileServer.BuildPath(AlleVia.SMAP.Base.FileServer.GetTempDirectory(), pathtoxml));
					
					
					
					
					for (int i = 0; i <= DsServer1.Server.Count - 1; i++)
					{
						cmbServer.Items.Add(DsServer1.Server[i].location);
					}
					cmbServer.SelectedIndex = 0;
				}
				catch (System.Exception ex)
				{
				}
          
			}
		}
		
		
		//Form overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing){
				if (components != null){
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		
		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
		
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.langRes1 = new Common.LangRes(this.components);
			this.cmbServer = new Common.UserInterfaces.Controls.ComboC();
			this.lblServer = new Common.UserInterfaces.Controls.LabelC();
			this.btnOk = new Common.UserInterfaces.Controls.ButtonC();
			this.btnCancel = new Common.UserInterfaces.Controls.ButtonC();
			this.pnlMain = new Common.UserInterfaces.Controls.AbsolutePanelC();
			this.RibbonMainC1 = new Common.UserInterfaces.Controls.RibbonMainC();
			this.btnHelp = new Common.UserInterfaces.Controls.ToolStripMenuItemC();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.pnlMain.SuspendLayout();
			this.SuspendLayout();
			//langRes1
			this.langRes1.SetLRSable(this.vlValidator, Common.LRSOption.Text);
			this.langRes1.ControlClass = "frmDBSrv";
			this.langRes1.Namespace = "";
			this.langRes1.Parent = this;
			//cmbServer
			this.cmbServer.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.cmbServer.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
			this.cmbServer.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.cmbServer.ForeColor = Color.Black;
			this.cmbServer.Location = new System.Drawing.Point(8, 34);
			this.langRes1.SetLRSable(this.cmbServer, Common.LRSOption.DataSource);
			this.cmbServer.Name = "cmbServer";
			this.cmbServer.Size = new System.Drawing.Size(331, 21);
			this.cmbServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbServer.TabIndex = 1;
			//lblServer
			this.lblServer.BackColor = Color.Transparent;
			this.lblServer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblServer.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.lblServer.Location = new System.Drawing.Point(8, 12);
			this.langRes1.SetLRSable(this.lblServer, Common.LRSOption.Text);
			this.lblServer.Name = "lblServer";
			this.lblServer.Size = new System.Drawing.Size(34, 16);
			this.lblServer.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblServer.TabIndex = 0;
			this.lblServer.Text = "Server";
			//btnOk
			this.btnOk.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnOk.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnOk.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOk.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.btnOk.Location = new System.Drawing.Point(77, 76);
			this.langRes1.SetLRSable(this.btnOk, Common.LRSOption.Text);
			this.btnOk.Name = "btnOk";
			this.btnOk.Size = new System.Drawing.Size(128, 28);
			this.btnOk.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnOk.TabIndex = 2;
			this.btnOk.Text = "Ok";
			//btnCancel
			this.btnCancel.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
			this.btnCancel.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.btnCancel.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.btnCancel.Location = new System.Drawing.Point(211, 76);
			this.langRes1.SetLRSable(this.btnCancel, Common.LRSOption.Text);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(128, 28);
			this.btnCancel.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.btnCancel.TabIndex = 3;
			this.btnCancel.Text = "Cancel";
			//pnlMain
			this.pnlMain.CanvasColor = System.Drawing.SystemColors.Control;
			this.pnlMain.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.pnlMain.Controls.Add(this.lblServer);
			this.pnlMain.Controls.Add(this.btnCancel);
			this.pnlMain.Controls.Add(this.btnOk);
			this.pnlMain.Controls.Add(this.cmbServer);
			this.pnlMain.DisabledBackColor = Color.Empty;
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.pnlMain.Location = new System.Drawing.Point(5, 53);
			this.langRes1.SetLRSable(this.pnlMain, Common.LRSOption.None);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(348, 115);
			this.pnlMain.Style.Alignment = System.Drawing.StringAlignment.Center;
			this.pnlMain.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
			this.pnlMain.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
			this.pnlMain.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarDockedBorder;
			this.pnlMain.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
			this.pnlMain.Style.GradientAngle = 90;
			this.pnlMain.TabIndex = 0;
			this.pnlMain.Text = "AbsolutePanelC1";
			//RibbonMainC1
			this.RibbonMainC1.AutoExpand = false;
			this.RibbonMainC1.BackColor = Color.FromArgb(((255)), ((255)), ((255)));
			this.RibbonMainC1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.RibbonMainC1.CanCustomize = false;
			this.RibbonMainC1.CaptionHeight = 26;
			this.RibbonMainC1.CaptionVisible = true;
			this.RibbonMainC1.Dock = System.Windows.Forms.DockStyle.Top;
			this.RibbonMainC1.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.RibbonMainC1.ForeColor = Color.Black;
			this.RibbonMainC1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {this.btnHelp});
			this.RibbonMainC1.KeyTipsFont = new Font("Tahoma", 7f);
			this.RibbonMainC1.Location = new System.Drawing.Point(5, 1);
			this.langRes1.SetLRSable(this.RibbonMainC1, Common.LRSOption.None);
			this.RibbonMainC1.Name = "RibbonMainC1";
			this.RibbonMainC1.Size = new System.Drawing.Size(348, 52);
			this.RibbonMainC1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.RibbonMainC1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon";
			this.RibbonMainC1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon";
			this.RibbonMainC1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar";
			this.RibbonMainC1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>";
			this.RibbonMainC1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar...";
			this.RibbonMainC1.SystemText.QatDialogAddButton = "&Add >>";
			this.RibbonMainC1.SystemText.QatDialogCancelButton = "Cancel";
			this.RibbonMainC1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar";
			this.RibbonMainC1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:";
			this.RibbonMainC1.SystemText.QatDialogOkButton = "OK";
			this.RibbonMainC1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon";
			this.RibbonMainC1.SystemText.QatDialogRemoveButton = "&Remove";
			this.RibbonMainC1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon";
			this.RibbonMainC1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon";
			this.RibbonMainC1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar";
			this.RibbonMainC1.TabGroupHeight = 0;
			this.RibbonMainC1.TabIndex = 1;
			this.RibbonMainC1.Text = "@ribbonMainC1";
			//btnHelp
			this.btnHelp.AutoExpandOnClick = true;
			this.btnHelp.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
			this.btnHelp.ImageFixedSize = new System.Drawing.Size(16, 16);
			this.btnHelp.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far;
			this.langRes1.SetLRSable(this.btnHelp, Common.LRSOption.Text);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.F1);
			this.btnHelp.Tooltip = "Open the help file";
			this.btnHelp.ToolTipText = "Open the help file";
			//frmDBSrv
			this.AcceptButton = this.btnOk;
			this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(358, 173);
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.RibbonMainC1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.FormType = AlleVia.Common.UserInterfaces.Controls.FormC.eFormType.ToolForm;
			this.langRes1.SetLRSable(this, Common.LRSOption.Text);
			this.MaximizeBox = false;
			this.MaximumSize = new System.Drawing.Size(800, 173);
			this.MinimumSize = new System.Drawing.Size(289, 173);
			this.Name = "frmDBSrv";
			this.ShowIcon = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Select server";
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			this.ResumeLayout(false);
			
		}
		
		void frmDBSrv_Closing(object sender, CancelEventArgs e)
		{
			try
			{
				// Loaded rows stay in the table. Each add is wrapped on its own, so a failing row
				// does not stop the others.
				DsServer1.Server.AddServerRow(cmbServer.Text);
			}
			catch (System.Exception ex)
			{
			}
			
			for (int i = 0; i <= cmbServer.Items.Count - 1; i++)
			{
				try
				{
					DsServer1.Server.AddServerRow((string)cmbServer.Items[i]);
				}
				catch (System.Exception ex)
				{
				}
			}
			
			DsServer1.WriteXml(AlleVia.SMAP.Base.FileServer.BuildPath(AlleVia.SMAP.Base.FileServer.GetTempDirectory(), pathtoxml));
			
			
			
		}
		
		protected Common.LangRes langRes1;
		public override void Localize(Common.ILRS Lrs)
		{
			langRes1.CallInEndInit = true;
			langRes1.EndInit();
		}
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblServer;
	}
}
