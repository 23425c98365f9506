using System.CodeDom.Compiler;
using DevComponents.DotNetBar;

using System.Windows.Forms;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Controls.Visibility;

namespace AlleVia.SMAP.Controls
{
	[System.ComponentModel.ToolboxItem(true)]
	[global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
	public partial class EditReportControl : AlleVia.Common.UserInterfaces.Controls.ControlC
	{

		[global::System.Diagnostics.DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		[global::System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.components = new global::System.ComponentModel.Container();
			var resources = new System.ComponentModel.ComponentResourceManager(typeof(EditReportControl));
			this.paButtons = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.btnSync = new AlleVia.SMAP.Base.Controls.ToolTip.Button();
			this.rbInsertSuffix = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbInsertPrefix = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbFind = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbFill = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbReplace = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbInsertAfter = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbInsertBefore = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbInsertAt = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbDelete = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.paCommit = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.btnCommit = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
			this.tlpAction = new System.Windows.Forms.TableLayoutPanel();
			this.swcWhatLength = new SwitchContainer();
			this.ccLength = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
			this.nudLength = new AlleVia.Common.UserInterfaces.Controls.IntegerInputC();
			this.lblLength = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.ccWhat = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
			this.txtWhat = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
			this.lblWhat = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.swcFindIndex = new SwitchContainer();
			this.ccIndex = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
			this.nudIndex = new AlleVia.Common.UserInterfaces.Controls.IntegerInputC();
			this.rbIndexEnd = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.rbIndexPos = new AlleVia.SMAP.Base.Controls.ToolTip.RadioButton();
			this.lblIndex = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.ccFind = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
			this.txtAction = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
			this.ccCase = new AlleVia.SMAP.Controls.Visibility.ContainerControl();
			this.chkCase = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
			this.lblAction = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.ToolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.ToolTip2 = new System.Windows.Forms.ToolTip(this.components);
			this.imlCS = new System.Windows.Forms.ImageList(this.components);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.paButtons.SuspendLayout();
			this.paCommit.SuspendLayout();
			this.tlpAction.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.swcWhatLength)).BeginInit();
			this.swcWhatLength.SuspendLayout();
			this.ccLength.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudLength)).BeginInit();
			this.ccWhat.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.swcFindIndex)).BeginInit();
			this.swcFindIndex.SuspendLayout();
			this.ccIndex.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudIndex)).BeginInit();
			this.ccFind.SuspendLayout();
			this.ccCase.SuspendLayout();
			this.SuspendLayout();
			//
			//langRes1
			//
			this.langRes1.ControlClass = "EditReportControl";
			//
			//paButtons
			//
			this.paButtons.Controls.Add(this.btnSync);
			this.paButtons.Controls.Add(this.rbInsertSuffix);
			this.paButtons.Controls.Add(this.rbInsertPrefix);
			this.paButtons.Controls.Add(this.rbFind);
			this.paButtons.Controls.Add(this.rbFill);
			this.paButtons.Controls.Add(this.rbReplace);
			this.paButtons.Controls.Add(this.rbInsertAfter);
			this.paButtons.Controls.Add(this.rbInsertBefore);
			this.paButtons.Controls.Add(this.rbInsertAt);
			this.paButtons.Controls.Add(this.rbDelete);
			this.paButtons.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.paButtons.Dock = global::System.Windows.Forms.DockStyle.Left;
			this.paButtons.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.paButtons.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.paButtons, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.paButtons.Name = "paButtons";
			this.paButtons.Size = new global::System.Drawing.Size(217, 21);
			this.paButtons.TabIndex = 0;
			//
			//btnSync
			//
			this.btnSync.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.btnSync.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnSync.FlatStyle = global::System.Windows.Forms.FlatStyle.Flat;
			this.btnSync.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.btnSync.Image = (global::System.Drawing.Image) resources.GetObject("btnSync.Image");
			this.btnSync.Location = new global::System.Drawing.Point(7, 0);
			this.langRes1.SetLRSable(this.btnSync, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.btnSync.Name = "btnSync";
			this.btnSync.Size = new global::System.Drawing.Size(21, 21);
			this.btnSync.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.btnSync.TabIndex = 0;
			this.btnSync.Tooltip = "tooltip";
			this.btnSync.ToolTipText = "tooltip";
			//
			//rbInsertSuffix
			//
			this.rbInsertSuffix.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbInsertSuffix.AutoCheckOnClick = true;
			this.rbInsertSuffix.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbInsertSuffix.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbInsertSuffix.Image = (global::System.Drawing.Image) resources.GetObject("rbInsertSuffix.Image");
			this.rbInsertSuffix.Location = new global::System.Drawing.Point(131, 0);
			this.langRes1.SetLRSable(this.rbInsertSuffix, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbInsertSuffix.Name = "rbInsertSuffix";
			this.rbInsertSuffix.Size = new global::System.Drawing.Size(21, 21);
			this.rbInsertSuffix.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbInsertSuffix.TabIndex = 4;
			this.rbInsertSuffix.Tooltip = "tooltip";
			//
			//rbInsertPrefix
			//
			this.rbInsertPrefix.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbInsertPrefix.AutoCheckOnClick = true;
			this.rbInsertPrefix.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbInsertPrefix.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbInsertPrefix.Image = (global::System.Drawing.Image) resources.GetObject("rbInsertPrefix.Image");
			this.rbInsertPrefix.Location = new global::System.Drawing.Point(105, 0);
			this.langRes1.SetLRSable(this.rbInsertPrefix, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbInsertPrefix.Name = "rbInsertPrefix";
			this.rbInsertPrefix.Size = new global::System.Drawing.Size(21, 21);
			this.rbInsertPrefix.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbInsertPrefix.TabIndex = 3;
			this.rbInsertPrefix.Tooltip = "tooltip";
			//
			//rbFind
			//
			this.rbFind.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbFind.AutoCheckOnClick = true;
			this.rbFind.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbFind.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbFind.Image = (global::System.Drawing.Image) resources.GetObject("rbFind.Image");
			this.rbFind.Location = new global::System.Drawing.Point(192, 0);
			this.langRes1.SetLRSable(this.rbFind, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbFind.Name = "rbFind";
			this.rbFind.Size = new global::System.Drawing.Size(21, 21);
			this.rbFind.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbFind.TabIndex = 6;
			this.rbFind.Tooltip = "tooltip";
			//
			//rbFill
			//
			this.rbFill.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbFill.AutoCheckOnClick = true;
			this.rbFill.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbFill.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbFill.Image = (global::System.Drawing.Image) resources.GetObject("rbFill.Image");
			this.rbFill.Location = new global::System.Drawing.Point(43, 0);
			this.langRes1.SetLRSable(this.rbFill, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbFill.Name = "rbFill";
			this.rbFill.Size = new global::System.Drawing.Size(21, 21);
			this.rbFill.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbFill.TabIndex = 1;
			this.rbFill.Tooltip = "tooltip";
			//
			//rbReplace
			//
			this.rbReplace.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbReplace.AutoCheckOnClick = true;
			this.rbReplace.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbReplace.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbReplace.Image = (global::System.Drawing.Image) resources.GetObject("rbReplace.Image");
			this.rbReplace.Location = new global::System.Drawing.Point(69, 0);
			this.langRes1.SetLRSable(this.rbReplace, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbReplace.Name = "rbReplace";
			this.rbReplace.Size = new global::System.Drawing.Size(21, 21);
			this.rbReplace.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbReplace.TabIndex = 2;
			this.rbReplace.Tooltip = "tooltip";
			//
			//rbInsertAfter
			//
			this.rbInsertAfter.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbInsertAfter.AutoCheckOnClick = true;
			this.rbInsertAfter.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbInsertAfter.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbInsertAfter.Location = new global::System.Drawing.Point(43, 0);
			this.langRes1.SetLRSable(this.rbInsertAfter, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbInsertAfter.Name = "rbInsertAfter";
			this.rbInsertAfter.Size = new global::System.Drawing.Size(20, 20);
			this.rbInsertAfter.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbInsertAfter.TabIndex = 4;
			this.rbInsertAfter.Text = "#Insert after";
			this.rbInsertAfter.Tooltip = "#Insert text after the specified finding.";
			this.rbInsertAfter.Visible = false;
			//
			//rbInsertBefore
			//
			this.rbInsertBefore.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbInsertBefore.AutoCheckOnClick = true;
			this.rbInsertBefore.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbInsertBefore.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbInsertBefore.Location = new global::System.Drawing.Point(43, 0);
			this.langRes1.SetLRSable(this.rbInsertBefore, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbInsertBefore.Name = "rbInsertBefore";
			this.rbInsertBefore.Size = new global::System.Drawing.Size(20, 20);
			this.rbInsertBefore.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbInsertBefore.TabIndex = 3;
			this.rbInsertBefore.Text = "#Insert before";
			this.rbInsertBefore.Tooltip = "#Insert text before the specified finding.";
			this.rbInsertBefore.Visible = false;
			//
			//rbInsertAt
			//
			this.rbInsertAt.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbInsertAt.AutoCheckOnClick = true;
			this.rbInsertAt.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbInsertAt.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbInsertAt.Image = (global::System.Drawing.Image) resources.GetObject("rbInsertAt.Image");
			this.rbInsertAt.Location = new global::System.Drawing.Point(157, 0);
			this.langRes1.SetLRSable(this.rbInsertAt, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbInsertAt.Name = "rbInsertAt";
			this.rbInsertAt.Size = new global::System.Drawing.Size(21, 21);
			this.rbInsertAt.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbInsertAt.TabIndex = 5;
			this.rbInsertAt.Tooltip = "tooltip";
			//
			//rbDelete
			//
			this.rbDelete.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbDelete.AutoCheckOnClick = true;
			this.rbDelete.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbDelete.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbDelete.Location = new global::System.Drawing.Point(43, 0);
			this.langRes1.SetLRSable(this.rbDelete, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbDelete.Name = "rbDelete";
			this.rbDelete.Size = new global::System.Drawing.Size(20, 20);
			this.rbDelete.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbDelete.TabIndex = 1;
			this.rbDelete.Text = "#Delete";
			this.rbDelete.Tooltip = "#Delete text at specified position and length.";
			this.rbDelete.Visible = false;
			//
			//paCommit
			//
			this.paCommit.Controls.Add(this.btnCommit);
			this.paCommit.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.paCommit.Dock = global::System.Windows.Forms.DockStyle.Right;
			this.paCommit.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.paCommit.Location = new global::System.Drawing.Point(652, 0);
			this.langRes1.SetLRSable(this.paCommit, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.paCommit.Name = "paCommit";
			this.paCommit.Size = new global::System.Drawing.Size(98, 21);
			this.paCommit.TabIndex = 2;
			//
			//btnCommit
			//
			this.btnCommit.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.btnCommit.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.btnCommit.Enabled = false;
			this.btnCommit.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.btnCommit.Location = new global::System.Drawing.Point(3, 0);
			this.langRes1.SetLRSable(this.btnCommit, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.btnCommit.Name = "btnCommit";
			this.btnCommit.Size = new global::System.Drawing.Size(91, 21);
			this.btnCommit.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.btnCommit.TabIndex = 0;
			this.btnCommit.Tooltip = "#Commit the find operation.";
			//
			//tlpAction
			//
			this.tlpAction.BackColor = global::System.Drawing.Color.Transparent;
			this.tlpAction.ColumnCount = 2;
			this.tlpAction.ColumnStyles.Add(new global::System.Windows.Forms.ColumnStyle(global::System.Windows.Forms.SizeType.Percent, 50f));
			this.tlpAction.ColumnStyles.Add(new global::System.Windows.Forms.ColumnStyle(global::System.Windows.Forms.SizeType.Percent, 50f));
			this.tlpAction.Controls.Add(this.swcWhatLength, 1, 0);
			this.tlpAction.Controls.Add(this.swcFindIndex, 0, 0);
			this.tlpAction.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.tlpAction.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.tlpAction.Location = new global::System.Drawing.Point(217, 0);
			this.langRes1.SetLRSable(this.tlpAction, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.tlpAction.Margin = new global::System.Windows.Forms.Padding(0);
			this.tlpAction.Name = "tlpAction";
			this.tlpAction.RowCount = 1;
			this.tlpAction.RowStyles.Add(new global::System.Windows.Forms.RowStyle(global::System.Windows.Forms.SizeType.Percent, 100f));
			this.tlpAction.RowStyles.Add(new global::System.Windows.Forms.RowStyle(global::System.Windows.Forms.SizeType.Absolute, 20f));
			this.tlpAction.Size = new global::System.Drawing.Size(435, 21);
			this.tlpAction.TabIndex = 1;
			//
			//swcWhatLength
			//
			this.swcWhatLength.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.swcWhatLength.Controls.Add(this.ccLength);
			this.swcWhatLength.Controls.Add(this.ccWhat);
			this.swcWhatLength.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.swcWhatLength.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.swcWhatLength.Enabled = false;
			this.swcWhatLength.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.swcWhatLength.Location = new global::System.Drawing.Point(217, 0);
			this.langRes1.SetLRSable(this.swcWhatLength, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.swcWhatLength.Margin = new global::System.Windows.Forms.Padding(0);
			this.swcWhatLength.MinSize = new global::System.Drawing.Size(25, 25);
			this.swcWhatLength.Name = "swcWhatLength";
			this.swcWhatLength.SelectedControl = this.ccWhat;
			this.swcWhatLength.Size = new global::System.Drawing.Size(218, 21);
			this.swcWhatLength.TabIndex = 1;
			//
			//ccLength
			//
			this.ccLength.CanvasColor = global::System.Drawing.Color.Transparent;
			this.ccLength.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.ccLength.Controls.Add(this.nudLength);
			this.ccLength.Controls.Add(this.lblLength);
			this.ccLength.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.ccLength.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.ccLength.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.ccLength.Location = new global::System.Drawing.Point(2, 0);
			this.langRes1.SetLRSable(this.ccLength, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.ccLength.Margin = new global::System.Windows.Forms.Padding(0);
			this.ccLength.MinSize = new global::System.Drawing.Size(25, 25);
			this.ccLength.Name = "ccLength";
			this.ccLength.Size = new global::System.Drawing.Size(150, 33);
			this.ccLength.TabIndex = 1;
			//
			//nudLength
			//
			this.nudLength.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
			this.nudLength.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.nudLength.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.nudLength.Location = new global::System.Drawing.Point(68, 0);
			this.langRes1.SetLRSable(this.nudLength, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.nudLength.Name = "nudLength";
			this.nudLength.ShowUpDown = true;
			this.nudLength.Size = new global::System.Drawing.Size(62, 21);
			this.nudLength.TabIndex = 2;
			//
			//lblLength
			//
			this.lblLength.BackColor = global::System.Drawing.Color.Transparent;
			this.lblLength.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblLength.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.lblLength.Location = new global::System.Drawing.Point(-3, 0);
			this.langRes1.SetLRSable(this.lblLength, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.lblLength.Name = "lblLength";
			this.lblLength.Padding = new global::System.Windows.Forms.Padding(0, 2, 0, 0);
			this.lblLength.PaddingRight = 4;
			this.lblLength.Size = new global::System.Drawing.Size(0, 0);
			this.lblLength.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.lblLength.TabIndex = 1;
			this.lblLength.TextAlignment = global::System.Drawing.StringAlignment.Far;
			this.lblLength.TextLineAlignment = global::System.Drawing.StringAlignment.Far;
			//
			//ccWhat
			//
			this.ccWhat.CanvasColor = global::System.Drawing.Color.Transparent;
			this.ccWhat.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.ccWhat.Controls.Add(this.txtWhat);
			this.ccWhat.Controls.Add(this.lblWhat);
			this.ccWhat.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.ccWhat.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.ccWhat.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.ccWhat.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.ccWhat, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.ccWhat.Margin = new global::System.Windows.Forms.Padding(0);
			this.ccWhat.MinSize = new global::System.Drawing.Size(25, 25);
			this.ccWhat.Name = "ccWhat";
			this.ccWhat.Size = new global::System.Drawing.Size(218, 21);
			this.ccWhat.TabIndex = 0;
			//
			//txtWhat
			//
			this.txtWhat.BackColor = global::System.Drawing.Color.White;
			this.txtWhat.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtWhat.DisabledBackColor = global::System.Drawing.Color.White;
			this.txtWhat.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.txtWhat.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.txtWhat.ForeColor = global::System.Drawing.Color.Black;
			this.txtWhat.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.txtWhat, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.LocalizingAndMultiLineWithScrollBars);
			this.txtWhat.Name = "txtWhat";
			this.txtWhat.Size = new global::System.Drawing.Size(218, 15);
			this.txtWhat.TabIndex = 3;
			//
			//lblWhat
			//
			this.lblWhat.BackColor = global::System.Drawing.Color.Transparent;
			this.lblWhat.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblWhat.Dock = global::System.Windows.Forms.DockStyle.Left;
			this.lblWhat.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.lblWhat.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.lblWhat, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.lblWhat.Name = "lblWhat";
			this.lblWhat.Padding = new global::System.Windows.Forms.Padding(0, 4, 0, 0);
			this.lblWhat.PaddingRight = 4;
			this.lblWhat.Size = new global::System.Drawing.Size(0, 0);
			this.lblWhat.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.lblWhat.TabIndex = 2;
			this.lblWhat.TextAlignment = global::System.Drawing.StringAlignment.Far;
			this.lblWhat.TextLineAlignment = global::System.Drawing.StringAlignment.Far;
			//
			//swcFindIndex
			//
			this.swcFindIndex.CanvasColor = global::System.Drawing.Color.Transparent;
			this.swcFindIndex.Controls.Add(this.ccIndex);
			this.swcFindIndex.Controls.Add(this.ccFind);
			this.swcFindIndex.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.swcFindIndex.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.swcFindIndex.Enabled = false;
			this.swcFindIndex.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.swcFindIndex.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.swcFindIndex, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.swcFindIndex.Margin = new global::System.Windows.Forms.Padding(0);
			this.swcFindIndex.MinSize = new global::System.Drawing.Size(25, 25);
			this.swcFindIndex.Name = "swcFindIndex";
			this.swcFindIndex.SelectedControl = this.ccFind;
			this.swcFindIndex.Size = new global::System.Drawing.Size(217, 21);
			this.swcFindIndex.TabIndex = 0;
			//
			//ccIndex
			//
			this.ccIndex.CanvasColor = global::System.Drawing.Color.Transparent;
			this.ccIndex.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.ccIndex.Controls.Add(this.nudIndex);
			this.ccIndex.Controls.Add(this.rbIndexEnd);
			this.ccIndex.Controls.Add(this.rbIndexPos);
			this.ccIndex.Controls.Add(this.lblIndex);
			this.ccIndex.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.ccIndex.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.ccIndex.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.ccIndex.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.ccIndex, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.ccIndex.Margin = new global::System.Windows.Forms.Padding(0);
			this.ccIndex.MinSize = new global::System.Drawing.Size(25, 20);
			this.ccIndex.Name = "ccIndex";
			this.ccIndex.Size = new global::System.Drawing.Size(150, 20);
			this.ccIndex.TabIndex = 1;
			//
			//nudIndex
			//
			this.nudIndex.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Left | global::System.Windows.Forms.AnchorStyles.Right;
			this.nudIndex.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.nudIndex.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.nudIndex.Location = new global::System.Drawing.Point(78, 0);
			this.langRes1.SetLRSable(this.nudIndex, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.nudIndex.MinValue = 1;
			this.nudIndex.Name = "nudIndex";
			this.nudIndex.ShowUpDown = true;
			this.nudIndex.Size = new global::System.Drawing.Size(0, 21);
			this.nudIndex.TabIndex = 4;
			this.nudIndex.Value = 1;
			//
			//rbIndexEnd
			//
			this.rbIndexEnd.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbIndexEnd.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Right;
			this.rbIndexEnd.AutoCheckOnClick = true;
			this.rbIndexEnd.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbIndexEnd.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbIndexEnd.Location = new global::System.Drawing.Point(-41, -3);
			this.langRes1.SetLRSable(this.rbIndexEnd, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbIndexEnd.Name = "rbIndexEnd";
			this.rbIndexEnd.Size = new global::System.Drawing.Size(72, 20);
			this.rbIndexEnd.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbIndexEnd.TabIndex = 6;
			this.rbIndexEnd.Text = "#End";
			this.rbIndexEnd.Tooltip = "#Position at the end of text.";
			this.rbIndexEnd.Visible = false;
			//
			//rbIndexPos
			//
			this.rbIndexPos.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.rbIndexPos.Anchor = global::System.Windows.Forms.AnchorStyles.Top | global::System.Windows.Forms.AnchorStyles.Right;
			this.rbIndexPos.AutoCheckOnClick = true;
			this.rbIndexPos.Checked = true;
			this.rbIndexPos.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.rbIndexPos.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.rbIndexPos.Location = new global::System.Drawing.Point(-41, -3);
			this.langRes1.SetLRSable(this.rbIndexPos, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.rbIndexPos.Name = "rbIndexPos";
			this.rbIndexPos.Size = new global::System.Drawing.Size(72, 20);
			this.rbIndexPos.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.rbIndexPos.TabIndex = 5;
			this.rbIndexPos.Text = "#Position";
			this.rbIndexPos.Tooltip = "#Specified position in text.";
			this.rbIndexPos.Visible = false;
			//
			//lblIndex
			//
			this.lblIndex.BackColor = global::System.Drawing.Color.Transparent;
			this.lblIndex.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblIndex.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.lblIndex.Location = new global::System.Drawing.Point(-3, 0);
			this.langRes1.SetLRSable(this.lblIndex, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.lblIndex.Name = "lblIndex";
			this.lblIndex.Padding = new global::System.Windows.Forms.Padding(0, 2, 0, 0);
			this.lblIndex.Size = new global::System.Drawing.Size(0, 0);
			this.lblIndex.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.lblIndex.TabIndex = 3;
			this.lblIndex.TextAlignment = global::System.Drawing.StringAlignment.Far;
			this.lblIndex.TextLineAlignment = global::System.Drawing.StringAlignment.Far;
			//
			//ccFind
			//
			this.ccFind.CanvasColor = global::System.Drawing.Color.Transparent;
			this.ccFind.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.ccFind.Controls.Add(this.txtAction);
			this.ccFind.Controls.Add(this.ccCase);
			this.ccFind.Controls.Add(this.lblAction);
			this.ccFind.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.ccFind.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.ccFind.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.ccFind.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.ccFind, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.ccFind.Margin = new global::System.Windows.Forms.Padding(0);
			this.ccFind.MinSize = new global::System.Drawing.Size(25, 25);
			this.ccFind.Name = "ccFind";
			this.ccFind.Size = new global::System.Drawing.Size(217, 21);
			this.ccFind.TabIndex = 0;
			//
			//txtAction
			//
			this.txtAction.BackColor = global::System.Drawing.Color.White;
			this.txtAction.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.txtAction.DisabledBackColor = global::System.Drawing.Color.White;
			this.txtAction.Dock = global::System.Windows.Forms.DockStyle.Fill;
			this.txtAction.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.txtAction.ForeColor = global::System.Drawing.Color.Black;
			this.txtAction.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.txtAction, AlleVia.Common.LRSOption.LocalizingAndMultiLineWithScrollBars);
			this.txtAction.Name = "txtAction";
			this.txtAction.Size = new global::System.Drawing.Size(191, 15);
			this.txtAction.TabIndex = 1;
			this.txtAction.ToolTipC = "AAAAA";
			//
			//ccCase
			//
			this.ccCase.Controls.Add(this.chkCase);
			this.ccCase.DisabledBackColor = global::System.Drawing.Color.Empty;
			this.ccCase.Dock = global::System.Windows.Forms.DockStyle.Right;
			this.ccCase.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.ccCase.Location = new global::System.Drawing.Point(191, 0);
			this.langRes1.SetLRSable(this.ccCase, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.ccCase.MinSize = new global::System.Drawing.Size(25, 20);
			this.ccCase.Name = "ccCase";
			this.ccCase.Size = new global::System.Drawing.Size(26, 21);
			this.ccCase.TabIndex = 2;
			//
			//chkCase
			//
			this.chkCase.AccessibleRole = global::System.Windows.Forms.AccessibleRole.PushButton;
			this.chkCase.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
			this.chkCase.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.chkCase.Image = (global::System.Drawing.Image) resources.GetObject("chkCase.Image");
			this.chkCase.Location = new global::System.Drawing.Point(3, 0);
			this.langRes1.SetLRSable(this.chkCase, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Localized);
			this.chkCase.MinimumSize = new global::System.Drawing.Size(16, 16);
			this.chkCase.Name = "chkCase";
			this.chkCase.Size = new global::System.Drawing.Size(21, 21);
			this.chkCase.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.chkCase.TabIndex = 0;
			this.chkCase.Tooltip = "#Case insensitive";
			//
			//lblAction
			//
			this.lblAction.BackColor = global::System.Drawing.Color.Transparent;
			this.lblAction.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblAction.Dock = global::System.Windows.Forms.DockStyle.Left;
			this.lblAction.Font = new System.Drawing.Font("Tahoma", 8.25f, global::System.Drawing.FontStyle.Regular, global::System.Drawing.GraphicsUnit.Point, System.Convert.ToByte( 238));
			this.lblAction.Location = new global::System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.lblAction, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.lblAction.Name = "lblAction";
			this.lblAction.Padding = new global::System.Windows.Forms.Padding(0, 4, 0, 0);
			this.lblAction.PaddingRight = 4;
			this.lblAction.Size = new global::System.Drawing.Size(0, 0);
			this.lblAction.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
			this.lblAction.TabIndex = 0;
			this.lblAction.TextAlignment = global::System.Drawing.StringAlignment.Far;
			this.lblAction.TextLineAlignment = global::System.Drawing.StringAlignment.Far;
			//
			//ToolTip1
			//
			this.langRes1.SetLRSable(this.ToolTip1, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Localized);
			//
			//ToolTip2
			//
			this.langRes1.SetLRSable(this.ToolTip2, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Localized);
			//
			//imlCS
			//
			this.imlCS.ImageStream = (global::System.Windows.Forms.ImageListStreamer) resources.GetObject("imlCS.ImageStream");
			this.langRes1.SetLRSable(this.imlCS, (AlleVia.Common.LRSOption) AlleVia.Common.LRSOption.Unlrsable);
			this.imlCS.TransparentColor = global::System.Drawing.Color.Transparent;
			this.imlCS.Images.SetKeyName(0, "16_CaseSensitive.ico");
			this.imlCS.Images.SetKeyName(1, "16_CaseInsensitive.ico");
			//
			//EditReportControl
			//
			this.AutoScaleDimensions = new global::System.Drawing.SizeF(96f, 96f);
			this.Controls.Add(this.tlpAction);
			this.Controls.Add(this.paCommit);
			this.Controls.Add(this.paButtons);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Unlrsable );
			this.Margin = new global::System.Windows.Forms.Padding(4, 8, 4, 4);
			this.Name = "EditReportControl";
			this.Size = new global::System.Drawing.Size(750, 21);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.paButtons.ResumeLayout(false);
			this.paCommit.ResumeLayout(false);
			this.tlpAction.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.swcWhatLength)).EndInit();
			this.swcWhatLength.ResumeLayout(false);
			this.ccLength.ResumeLayout(false);
			this.ccLength.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudLength)).EndInit();
			this.ccWhat.ResumeLayout(false);
			this.ccWhat.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.swcFindIndex)).EndInit();
			this.swcFindIndex.ResumeLayout(false);
			this.ccIndex.ResumeLayout(false);
			this.ccIndex.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudIndex)).EndInit();
			this.ccFind.ResumeLayout(false);
			this.ccFind.PerformLayout();
			this.ccCase.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC paButtons;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbDelete;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbInsertBefore;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbInsertAt;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbReplace;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbInsertAfter;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC paCommit;
		internal System.Windows.Forms.TableLayoutPanel tlpAction;
		internal SwitchContainer swcWhatLength;
		internal SwitchContainer swcFindIndex;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbFill;
		internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccFind;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblAction;
		internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtAction;
		internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccWhat;
		internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtWhat;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblWhat;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnCommit;
		internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccIndex;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblIndex;
		internal AlleVia.Common.UserInterfaces.Controls.IntegerInputC nudIndex;
		internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbIndexPos;
		internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbIndexEnd;
		internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccLength;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblLength;
		internal AlleVia.Common.UserInterfaces.Controls.IntegerInputC nudLength;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbFind;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbInsertPrefix;
		protected internal AlleVia.SMAP.Base.Controls.ToolTip.RadioButton rbInsertSuffix;
		internal AlleVia.SMAP.Controls.Visibility.ContainerControl ccCase;
		internal AlleVia.Common.UserInterfaces.Controls.ButtonC chkCase;
		internal AlleVia.SMAP.Base.Controls.ToolTip.Button btnSync;
		internal System.Windows.Forms.ToolTip ToolTip1;
		internal System.Windows.Forms.ToolTip ToolTip2;
		internal System.Windows.Forms.ImageList imlCS;
	}
}
