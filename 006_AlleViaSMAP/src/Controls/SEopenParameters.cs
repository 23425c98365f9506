/*
 * Presents a set of on/off options: a standalone hide-all-components checkbox and three panels,
 * each pairing an override checkbox with two radio buttons. The public boolean properties read and
 * write those controls directly, so the controls themselves hold all state.
 * SetAvailability4checkboxes enables each radio pair only while its panel's checkbox is ticked. It
 * runs once on Load and again whenever one of the three override checkboxes changes. Radio values
 * are reported whether or not their pair is enabled, so callers should read each radio property
 * together with its matching Apply property.
 */
using System;
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.Controls
{
	[System.ComponentModel.ToolboxItem(true)]
	[Microsoft.VisualBasic.CompilerServices.DesignerGenerated]
	public partial class SEopenParameters: AlleVia.Common.UserInterfaces.Controls.ControlC
	{
		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC Panel1;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chcActivParts;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chcHideAllComponents;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbActPartsInac;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbActPartsAc;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC Panel3;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbSimpSubAsmSimp;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbSimpSubAsmDes;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chcSimpSubAsms;
		internal AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC Panel2;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbSimpPartsSimp;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbSimpPartsDes;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chcSimpParts;

		public SEopenParameters()
		{
			// Enablement is applied on Load rather than here, so it reflects any property values
			// the host sets between construction and loading.
			this.Load += new System.EventHandler(SEopenParameters_Load);
			InitializeComponent();
		}

		private void SEopenParameters_Load(System.Object sender, System.EventArgs e)
		{
			Init();
		}

		private void chcActivParts_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			SetAvailability4checkboxes();
		}

		private void chcSimpParts_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			SetAvailability4checkboxes();
		}

		private void chcSimpSubAsms_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			SetAvailability4checkboxes();
		}


		private void Init()
		{
			SetAvailability4checkboxes();
		}

		/// <summary>
		/// The hide checkbox has no CheckedChanged handler, so toggling it never changes which
		/// other controls are enabled.
		/// </summary>
		[System.ComponentModel.DefaultValue(false)]
		public bool HideAllComponents
		{
			get
			{
				// Any exception while reading the control yields false instead of propagating;
				// every getter below follows the same pattern.
				try
				{
					return chcHideAllComponents.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}
			set { chcHideAllComponents.Checked = value; }
		}



		[System.ComponentModel.DefaultValue(false)]
		public bool ApplyActivationOverridesToParts
		{
			get
			{
				try
				{
					return chcActivParts.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}
			set { chcActivParts.Checked = value; }
		}

		[System.ComponentModel.DefaultValue(true)]
		public bool ActivateAllParts
		{
			get
			{
				try
				{
					return rdbActPartsAc.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}

			// Both buttons are set explicitly so exactly one of the pair ends up checked. For
			// example, false checks "Inactivate all" and clears "Activate all".
			set
			{
				rdbActPartsAc.Checked = value;
				rdbActPartsInac.Checked = !value;
			}
		}

		[System.ComponentModel.DefaultValue(false)]
		public bool ApplySimplifyOverrideToParts
		{
			get
			{
				try
				{
					return chcSimpParts.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}
			set { chcSimpParts.Checked = value; }
		}

		[System.ComponentModel.DefaultValue(true)]
		public bool UseAllPartsSimplify
		{
			get
			{
				try
				{
					return rdbSimpPartsSimp.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}

			set
			{
				rdbSimpPartsSimp.Checked = value;
				rdbSimpPartsDes.Checked = !value;
			}
		}

		[System.ComponentModel.DefaultValue(false)]
		public bool ApplySimplifyOverideToSubAsm
		{
			get 
			{
				try
				{
					return chcSimpSubAsms.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}
			set { chcSimpSubAsms.Checked = value; }
		}

		[System.ComponentModel.DefaultValue(true)]
		public bool UseAllSubAsmSimplified
		{
			get
			{
				try
				{
					return rdbSimpSubAsmSimp.Checked;
				}
				catch (System.Exception)
				{
					return false;
				}
			}

			set
			{
				rdbSimpSubAsmSimp.Checked = value;
				rdbSimpSubAsmDes.Checked = !value;
			}
		}

		/// <summary>
		/// Each radio pair follows its own checkbox only. With chcSimpParts ticked and the other
		/// two clear, only rdbSimpPartsSimp and rdbSimpPartsDes are enabled.
		/// </summary>
		private void SetAvailability4checkboxes()
		{
			rdbActPartsAc.Enabled = chcActivParts.Checked;
			rdbActPartsInac.Enabled = chcActivParts.Checked;

			rdbSimpPartsSimp.Enabled = chcSimpParts.Checked;
			rdbSimpPartsDes.Enabled = chcSimpParts.Checked;

			rdbSimpSubAsmSimp.Enabled = chcSimpSubAsms.Checked;
			rdbSimpSubAsmDes.Enabled = chcSimpSubAsms.Checked;
		}

		/// <summary>
		/// The finally block makes base.Dispose run even if disposing the component container
		/// throws.
		/// </summary>
		[System.Diagnostics.DebuggerNonUserCode]
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		/// <summary>
		/// The designer starts every checkbox unchecked, so all radio pairs are disabled after
		/// Init. The first radio of each pair starts checked, which matches the DefaultValue(true)
		/// attributes on the radio properties.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.langRes1 = new AlleVia.Common.LangRes(this.components);
			this.Panel3 = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.rdbSimpSubAsmSimp = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbSimpSubAsmDes = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.chcSimpSubAsms = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
			this.Panel2 = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.rdbSimpPartsSimp = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbSimpPartsDes = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.chcSimpParts = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
			this.Panel1 = new AlleVia.Common.UserInterfaces.Controls.AbsolutePanelC();
			this.rdbActPartsInac = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbActPartsAc = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.chcActivParts = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
			this.chcHideAllComponents = new AlleVia.Common.UserInterfaces.Controls.CheckBoxC();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.Panel3.SuspendLayout();
			this.Panel2.SuspendLayout();
			this.Panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "SEopenParameters";
			this.langRes1.CallInEndInit = true;
			this.langRes1.Parent = this;
			// 
			// Panel3
			// 
			this.Panel3.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.Panel3.AutoSize = true;
			this.Panel3.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.Panel3.Controls.Add(this.rdbSimpSubAsmSimp);
			this.Panel3.Controls.Add(this.rdbSimpSubAsmDes);
			this.Panel3.Controls.Add(this.chcSimpSubAsms);
			this.Panel3.DisabledBackColor = System.Drawing.Color.Empty;
			this.Panel3.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Panel3.Location = new System.Drawing.Point(0, 170);
			this.langRes1.SetLRSable(this.Panel3, AlleVia.Common.LRSOption.Yes);
			this.Panel3.Name = "Panel3";
			this.Panel3.Size = new System.Drawing.Size(234, 65);
			this.Panel3.TabIndex = 1;
			// 
			// rdbSimpSubAsmSimp
			// 
			this.rdbSimpSubAsmSimp.BackColor = System.Drawing.Color.Transparent;
			this.rdbSimpSubAsmSimp.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbSimpSubAsmSimp.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbSimpSubAsmSimp.Checked = true;
			this.rdbSimpSubAsmSimp.CheckState = System.Windows.Forms.CheckState.Checked;
			this.rdbSimpSubAsmSimp.CheckValue = "Y";
			this.rdbSimpSubAsmSimp.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.rdbSimpSubAsmSimp.Location = new System.Drawing.Point(38, 46);
			this.langRes1.SetLRSable(this.rdbSimpSubAsmSimp, AlleVia.Common.LRSOption.Yes);
			this.rdbSimpSubAsmSimp.Name = "rdbSimpSubAsmSimp";
			this.rdbSimpSubAsmSimp.Size = new System.Drawing.Size(112, 16);
			this.rdbSimpSubAsmSimp.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.rdbSimpSubAsmSimp.TabIndex = 1;
			this.rdbSimpSubAsmSimp.Text = "#Use all simplified";
			// 
			// rdbSimpSubAsmDes
			// 
			this.rdbSimpSubAsmDes.BackColor = System.Drawing.Color.Transparent;
			this.rdbSimpSubAsmDes.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbSimpSubAsmDes.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbSimpSubAsmDes.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.rdbSimpSubAsmDes.Location = new System.Drawing.Point(38, 25);
			this.langRes1.SetLRSable(this.rdbSimpSubAsmDes, AlleVia.Common.LRSOption.Yes);
			this.rdbSimpSubAsmDes.Name = "rdbSimpSubAsmDes";
			this.rdbSimpSubAsmDes.Size = new System.Drawing.Size(98, 16);
			this.rdbSimpSubAsmDes.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.rdbSimpSubAsmDes.TabIndex = 1;
			this.rdbSimpSubAsmDes.Text = "#Use all design";
			// 
			// chcSimpSubAsms
			// 
			this.chcSimpSubAsms.BackColor = System.Drawing.Color.Transparent;
			this.chcSimpSubAsms.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chcSimpSubAsms.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.chcSimpSubAsms.Location = new System.Drawing.Point(4, 4);
			this.langRes1.SetLRSable(this.chcSimpSubAsms, AlleVia.Common.LRSOption.Yes);
			this.chcSimpSubAsms.Name = "chcSimpSubAsms";
			this.chcSimpSubAsms.Size = new System.Drawing.Size(227, 16);
			this.chcSimpSubAsms.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chcSimpSubAsms.TabIndex = 0;
			this.chcSimpSubAsms.Text = "#Apply simplify override to subassemblies";
			this.chcSimpSubAsms.CheckedChanged += new System.EventHandler(this.chcSimpSubAsms_CheckedChanged);
			// 
			// Panel2
			// 
			this.Panel2.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.Panel2.AutoSize = true;
			this.Panel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.Panel2.Controls.Add(this.rdbSimpPartsSimp);
			this.Panel2.Controls.Add(this.rdbSimpPartsDes);
			this.Panel2.Controls.Add(this.chcSimpParts);
			this.Panel2.DisabledBackColor = System.Drawing.Color.Empty;
			this.Panel2.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Panel2.Location = new System.Drawing.Point(0, 98);
			this.langRes1.SetLRSable(this.Panel2, AlleVia.Common.LRSOption.Yes);
			this.Panel2.Name = "Panel2";
			this.Panel2.Size = new System.Drawing.Size(188, 65);
			this.Panel2.TabIndex = 1;
			// 
			// rdbSimpPartsSimp
			// 
			this.rdbSimpPartsSimp.BackColor = System.Drawing.Color.Transparent;
			this.rdbSimpPartsSimp.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbSimpPartsSimp.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbSimpPartsSimp.Checked = true;
			this.rdbSimpPartsSimp.CheckState = System.Windows.Forms.CheckState.Checked;
			this.rdbSimpPartsSimp.CheckValue = "Y";
			this.rdbSimpPartsSimp.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.rdbSimpPartsSimp.Location = new System.Drawing.Point(38, 46);
			this.langRes1.SetLRSable(this.rdbSimpPartsSimp, AlleVia.Common.LRSOption.Yes);
			this.rdbSimpPartsSimp.Name = "rdbSimpPartsSimp";
			this.rdbSimpPartsSimp.Size = new System.Drawing.Size(112, 16);
			this.rdbSimpPartsSimp.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.rdbSimpPartsSimp.TabIndex = 1;
			this.rdbSimpPartsSimp.Text = "#Use all simplified";
			// 
			// rdbSimpPartsDes
			// 
			this.rdbSimpPartsDes.BackColor = System.Drawing.Color.Transparent;
			this.rdbSimpPartsDes.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbSimpPartsDes.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbSimpPartsDes.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.rdbSimpPartsDes.Location = new System.Drawing.Point(38, 25);
			this.langRes1.SetLRSable(this.rdbSimpPartsDes, AlleVia.Common.LRSOption.Yes);
			this.rdbSimpPartsDes.Name = "rdbSimpPartsDes";
			this.rdbSimpPartsDes.Size = new System.Drawing.Size(98, 16);
			this.rdbSimpPartsDes.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.rdbSimpPartsDes.TabIndex = 1;
			this.rdbSimpPartsDes.Text = "#Use all design";
			// 
			// chcSimpParts
			// 
			this.chcSimpParts.BackColor = System.Drawing.Color.Transparent;
			this.chcSimpParts.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chcSimpParts.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.chcSimpParts.Location = new System.Drawing.Point(4, 4);
			this.langRes1.SetLRSable(this.chcSimpParts, AlleVia.Common.LRSOption.Yes);
			this.chcSimpParts.Name = "chcSimpParts";
			this.chcSimpParts.Size = new System.Drawing.Size(181, 16);
			this.chcSimpParts.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chcSimpParts.TabIndex = 0;
			this.chcSimpParts.Text = "#Apply simplify override to parts";
			this.chcSimpParts.CheckedChanged += new System.EventHandler(this.chcSimpParts_CheckedChanged);
			// 
			// Panel1
			// 
			this.Panel1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.Panel1.AutoSize = true;
			this.Panel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.Panel1.Controls.Add(this.rdbActPartsInac);
			this.Panel1.Controls.Add(this.rdbActPartsAc);
			this.Panel1.Controls.Add(this.chcActivParts);
			this.Panel1.DisabledBackColor = System.Drawing.Color.Empty;
			this.Panel1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.Panel1.Location = new System.Drawing.Point(0, 26);
			this.langRes1.SetLRSable(this.Panel1, AlleVia.Common.LRSOption.Yes);
			this.Panel1.Name = "Panel1";
			this.Panel1.Size = new System.Drawing.Size(198, 65);
			this.Panel1.TabIndex = 1;
			// 
			// rdbActPartsInac
			// 
			this.rdbActPartsInac.BackColor = System.Drawing.Color.Transparent;
			this.rdbActPartsInac.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbActPartsInac.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbActPartsInac.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.rdbActPartsInac.Location = new System.Drawing.Point(38, 46);
			this.langRes1.SetLRSable(this.rdbActPartsInac, AlleVia.Common.LRSOption.Yes);
			this.rdbActPartsInac.Name = "rdbActPartsInac";
			this.rdbActPartsInac.Size = new System.Drawing.Size(93, 16);
			this.rdbActPartsInac.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.rdbActPartsInac.TabIndex = 1;
			this.rdbActPartsInac.Text = "#Inactivate all";
			// 
			// rdbActPartsAc
			// 
			this.rdbActPartsAc.BackColor = System.Drawing.Color.Transparent;
			this.rdbActPartsAc.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.rdbActPartsAc.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
			this.rdbActPartsAc.Checked = true;
			this.rdbActPartsAc.CheckState = System.Windows.Forms.CheckState.Checked;
			this.rdbActPartsAc.CheckValue = "Y";
			this.rdbActPartsAc.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.rdbActPartsAc.Location = new System.Drawing.Point(38, 25);
			this.langRes1.SetLRSable(this.rdbActPartsAc, AlleVia.Common.LRSOption.Yes);
			this.rdbActPartsAc.Name = "rdbActPartsAc";
			this.rdbActPartsAc.Size = new System.Drawing.Size(83, 16);
			this.rdbActPartsAc.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.rdbActPartsAc.TabIndex = 1;
			this.rdbActPartsAc.Text = "#Activate all";
			// 
			// chcActivParts
			// 
			this.chcActivParts.BackColor = System.Drawing.Color.Transparent;
			this.chcActivParts.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chcActivParts.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.chcActivParts.Location = new System.Drawing.Point(4, 4);
			this.langRes1.SetLRSable(this.chcActivParts, AlleVia.Common.LRSOption.Yes);
			this.chcActivParts.Name = "chcActivParts";
			this.chcActivParts.Size = new System.Drawing.Size(191, 16);
			this.chcActivParts.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chcActivParts.TabIndex = 0;
			this.chcActivParts.Text = "#Apply activation override to parts";
			this.chcActivParts.CheckedChanged += new System.EventHandler(this.chcActivParts_CheckedChanged);
			// 
			// chcHideAllComponents
			// 
			this.chcHideAllComponents.BackColor = System.Drawing.Color.Transparent;
			this.chcHideAllComponents.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chcHideAllComponents.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.chcHideAllComponents.Location = new System.Drawing.Point(4, 3);
			this.langRes1.SetLRSable(this.chcHideAllComponents, AlleVia.Common.LRSOption.Yes);
			this.chcHideAllComponents.Name = "chcHideAllComponents";
			this.chcHideAllComponents.Size = new System.Drawing.Size(129, 16);
			this.chcHideAllComponents.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.chcHideAllComponents.TabIndex = 0;
			this.chcHideAllComponents.Text = "#Hide all components";
			// 
			// SEopenParameters
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.Controls.Add(this.Panel3);
			this.Controls.Add(this.Panel2);
			this.Controls.Add(this.Panel1);
			this.Controls.Add(this.chcHideAllComponents);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Yes);
			this.Name = "SEopenParameters";
			this.Size = new System.Drawing.Size(231, 239);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.Panel3.ResumeLayout(false);
			this.Panel3.PerformLayout();
			this.Panel2.ResumeLayout(false);
			this.Panel2.PerformLayout();
			this.Panel1.ResumeLayout(false);
			this.Panel1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

	}
}
