using System.Windows.Forms;
using System.Drawing;
using Microsoft.VisualBasic.CompilerServices;

namespace AlleVia.SMAP
{
	namespace Controls
	{
		[Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
		[global::System.ComponentModel.ToolboxItem(true)]
		public partial class FindManagerControl : AlleVia.Common.UserInterfaces.Controls.ControlC
		{
			//UserControl overrides dispose to clean up the component list.
			[System.Diagnostics.DebuggerNonUserCode()]
			protected override void Dispose(bool disposing)
			{
				try
				{
					if (disposing && components is object)
					{
						components.Dispose();
					}
				}
				finally
				{
					base.Dispose(disposing);
				}
			}

			//Required by the Windows Form Designer.  Do not modify
			//it using the code editor.
			private System.ComponentModel.IContainer components;
			internal System.Windows.Forms.ImageList imActions;
			internal AlleVia.Common.UserInterfaces.Controls.ButtonC btnFind;
			internal AlleVia.Common.UserInterfaces.Controls.TextBoxC txtFind;
			internal AlleVia.Common.LangRes lrControl;
			internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC flpnlFind;
			internal AlleVia.Common.UserInterfaces.Controls.ButtonC chkCaseSensitive;
			internal AlleVia.Common.UserInterfaces.Controls.ButtonC chkWholeWord;
			private System.Windows.Forms.ToolTip ttpFind;

			//NOTE: The following procedure is required by the Windows Form Designer
			//It can be modified using the Windows Form Designer.  Do not modify it using
			//the code editor.
			[System.Diagnostics.DebuggerStepThrough()]
			private void InitializeComponent()
			{
				this.components = new System.ComponentModel.Container();
				var resources = new System.ComponentModel.ComponentResourceManager(typeof(FindManagerControl));
				this.flpnlFind = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
				this.chkCaseSensitive = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
				this.chkWholeWord = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
				this.btnFind = new AlleVia.Common.UserInterfaces.Controls.ButtonC();
				this.txtFind = new AlleVia.Common.UserInterfaces.Controls.TextBoxC();
				this.imActions = new System.Windows.Forms.ImageList(this.components);
				this.lrControl = new AlleVia.Common.LangRes(this.components);
				this.ttpFind = new System.Windows.Forms.ToolTip(this.components);
				((System.ComponentModel.ISupportInitialize)this.langRes1).BeginInit();
				this.flpnlFind.SuspendLayout();
				((System.ComponentModel.ISupportInitialize)this.lrControl).BeginInit();
				this.SuspendLayout();
				// 
				// langRes1
				// 
				this.langRes1.ControlClass = "FindManagerControl";
				// 
				// flpnlFind
				// 
				this.flpnlFind.Controls.Add(this.chkCaseSensitive);
				this.flpnlFind.Controls.Add(this.chkWholeWord);
				this.flpnlFind.Controls.Add(this.btnFind);
				this.flpnlFind.Controls.Add(this.txtFind);
				this.flpnlFind.DisabledBackColor = Color.Empty;
				this.flpnlFind.Dock = DockStyle.Fill;
				this.flpnlFind.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
				this.flpnlFind.Location = new Point(0, 0);
				this.lrControl.SetLRSable(this.flpnlFind, AlleVia.Common.LRSOption.AutoSet);
				langRes1.SetLRSable(this.flpnlFind, AlleVia.Common.LRSOption.ClassLabel);
				this.flpnlFind.Margin = new Padding(0);
				this.flpnlFind.Name = "flpnlFind";
				this.flpnlFind.Size = new Size(194, 21);
				this.flpnlFind.TabIndex = 0;
				// 
				// chkCaseSensitive
				// 
				this.chkCaseSensitive.AccessibleRole = AccessibleRole.PushButton;
				this.chkCaseSensitive.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
				this.chkCaseSensitive.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
				this.chkCaseSensitive.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
				this.chkCaseSensitive.Location = new Point(173, 0);
				this.lrControl.SetLRSable(this.chkCaseSensitive, AlleVia.Common.LRSOption.AutoSet);
				langRes1.SetLRSable(this.chkCaseSensitive, AlleVia.Common.LRSOption.AutoSet);
				this.chkCaseSensitive.Name = "chkCaseSensitive";
				this.chkCaseSensitive.Size = new Size(21, 21);
				this.chkCaseSensitive.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2010;
				this.chkCaseSensitive.TabIndex = 6;
				// 
				// chkWholeWord
				// 
				this.chkWholeWord.AccessibleRole = AccessibleRole.PushButton;
				this.chkWholeWord.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
				this.chkWholeWord.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
				this.chkWholeWord.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
				this.chkWholeWord.Location = new Point(152, 0);
				this.lrControl.SetLRSable(this.chkWholeWord, AlleVia.Common.LRSOption.AutoSet);
				langRes1.SetLRSable(this.chkWholeWord, AlleVia.Common.LRSOption.AutoSet);
				this.chkWholeWord.Name = "chkWholeWord";
				this.chkWholeWord.Size = new Size(21, 21);
				this.chkWholeWord.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2010;
				this.chkWholeWord.TabIndex = 5;
				// 
				// btnFind
				// 
				this.btnFind.AccessibleRole = AccessibleRole.PushButton;
				this.btnFind.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
				this.btnFind.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
				this.btnFind.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
				this.btnFind.Image = (Image)resources.GetObject("btnFind.Image");
				this.btnFind.Location = new Point(128, 0);
				this.lrControl.SetLRSable(this.btnFind, AlleVia.Common.LRSOption.AutoSet);
				langRes1.SetLRSable(this.btnFind, AlleVia.Common.LRSOption.AutoSet);
				this.btnFind.Name = "btnFind";
				this.btnFind.Size = new Size(21, 21);
				this.btnFind.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2010;
				this.btnFind.TabIndex = 2;
				// 
				// txtFind
				// 
				this.txtFind.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right)));
				this.txtFind.BackColor = Color.White;
				// 
				// 
				// 
				this.txtFind.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
				this.txtFind.DisabledBackColor = Color.White;
				this.txtFind.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
				this.txtFind.ForeColor = Color.Black;
				this.txtFind.Location = new Point(0, 0);
				this.lrControl.SetLRSable(this.txtFind, AlleVia.Common.LRSOption.ClassLabel);
				langRes1.SetLRSable(this.txtFind, AlleVia.Common.LRSOption.AutoSet);
				this.txtFind.Name = "txtFind";
				this.txtFind.Size = new Size(127, 15);
				this.txtFind.TabIndex = 1;
				// 
				// imActions
				// 
				this.imActions.ImageStream = (ImageListStreamer)resources.GetObject("imActions.ImageStream");
				this.lrControl.SetLRSable(this.imActions, AlleVia.Common.LRSOption.ClassColorInfo);
				langRes1.SetLRSable(this.imActions, AlleVia.Common.LRSOption.ClassLabel);
				this.imActions.TransparentColor = Color.Transparent;
				this.imActions.Images.SetKeyName(0, "CaseInsensitive.ico");
				this.imActions.Images.SetKeyName(1, "CaseSensitive.ico");
				this.imActions.Images.SetKeyName(2, "MatchNoWholeWord.ico");
				this.imActions.Images.SetKeyName(3, "MatchWholeWord.ico");
				// 
				// lrControl
				// 
				this.lrControl.ControlClass = "FindManagerControl";
				this.lrControl.Namespace = "SMAP.Controls";
				this.lrControl.Parent = this;
				// 
				// ttpFind
				// 
				this.ttpFind.BackColor = SystemColors.Window;
				this.lrControl.SetLRSable(this.ttpFind, AlleVia.Common.LRSOption.ClassColorInfo);
				langRes1.SetLRSable(this.ttpFind, AlleVia.Common.LRSOption.ClassColorInfo);
				// 
				// FindManagerControl
				// 
				this.AutoScaleDimensions = new SizeF(96f, 96f);
				this.BackColor = Color.Transparent;
				this.Controls.Add(this.flpnlFind);
				langRes1.SetLRSable(this, AlleVia.Common.LRSOption.ClassLabel);
				this.lrControl.SetLRSable(this, AlleVia.Common.LRSOption.ClassColorInfo);
				this.Margin = new Padding(0);
				this.MinimumSize = new Size(0, 21);
				this.Name = "FindManagerControl";
				this.Size = new Size(194, 21);
				((System.ComponentModel.ISupportInitialize)this.langRes1).EndInit();
				this.flpnlFind.ResumeLayout(false);
				((System.ComponentModel.ISupportInitialize)this.lrControl).EndInit();
				this.ResumeLayout(false);
			}
		}
	}
}
