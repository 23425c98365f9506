/*
 * Radio-button page that lets the user choose how bulk parts are entered and stores that choice in
 * the Mapping of a SingleLangEditReport. Setting Report keeps the report and calls RebindReport,
 * which checks the button that matches its Mapping. UpdateReport later reads the checked button
 * back into the same report. A report must therefore be assigned before either method is called.
 */
using AlleVia.Base;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base.Unicad;
using DevComponents.DotNetBar.Controls;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class InputMethod : ControlC, I_SingleLangConsumer
	{
		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbFamily;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbSheet;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbConfigurations;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbIPart;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbContentCenter;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbExisting;
		internal AlleVia.Common.UserInterfaces.Controls.RadioButtonC rdbManual;

		/// <summary>
		/// Report shared by this page. RebindReport and UpdateReport read and write its Mapping
		/// through this field and throw if it is null.
		/// </summary>
		protected SingleLangEditReport er;

		public InputMethod()
		{
			InitializeComponent();
			// Grows the control from the designer's 127 pixels to 166. The Content Center button
			// sits at y 143 and is 16 high, so it ends at 159 and now fits inside the control.
			if (CADMaster.CADType == CAD_TYPE.SPI_PLANCADX)
			{
				base.Height = 166;
			}
			// Replaces the designer's English captions with strings from the LRS singleton, looked
			// up by section and key. The Inventor and SolidWorks options use their own sections.
			rdbExisting.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaInputMethodExisting", "#bpaInputMethodExisting"];
			rdbContentCenter.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder.Inventor", "bpaInputMethodContentCenter", "#bpaInputMethodContentCenter"];
			rdbIPart.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder.Inventor", "bpaInputMethodIPart", "#bpaInputMethodIPart"];
			rdbConfigurations.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder.SolidWorks", "bpaInputMethodConfigurations", "#bpaInputMethodConfigurations"];
			rdbManual.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaInputMethodManual", "#bpaInputMethodManual"];
			rdbSheet.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaInputMethodSheet", "#bpaInputMethodSheet"];
			rdbFamily.Text = Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder", "bpaInputMethodFamily", "#bpaInputMethodFamily"];
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		[DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.rdbFamily = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbSheet = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbManual = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbConfigurations = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbIPart = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbContentCenter = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			this.rdbExisting = new AlleVia.Common.UserInterfaces.Controls.RadioButtonC();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.SuspendLayout();
            // 
            // langRes1
            // 
            this.langRes1.CallInEndInit = true;
            this.langRes1.ControlClass = "InputMethod";
            // 
            // rdbFamily
            // 
            this.rdbFamily.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbFamily.BackColor = System.Drawing.Color.Transparent;
            this.rdbFamily.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbFamily.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbFamily.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbFamily.Location = new System.Drawing.Point(16, 12);
            this.langRes1.SetLRSable(this.rdbFamily, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbFamily.Name = "rdbFamily";
            this.rdbFamily.Size = new System.Drawing.Size(161, 16);
            this.rdbFamily.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbFamily.TabIndex = 2;
            this.rdbFamily.Text = "Add from Family Part Master";
            this.rdbFamily.Visible = false;
            // 
            // rdbSheet
            // 
            this.rdbSheet.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbSheet.BackColor = System.Drawing.Color.Transparent;
            this.rdbSheet.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbSheet.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbSheet.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbSheet.Location = new System.Drawing.Point(16, 44);
            this.langRes1.SetLRSable(this.rdbSheet, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbSheet.Name = "rdbSheet";
            this.rdbSheet.Size = new System.Drawing.Size(228, 16);
            this.rdbSheet.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbSheet.TabIndex = 3;
            this.rdbSheet.Text = "Add from active Microsoft Excel worksheet";
            // 
            // rdbManual
            // 
            this.rdbManual.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbManual.BackColor = System.Drawing.Color.Transparent;
            this.rdbManual.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbManual.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbManual.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbManual.Location = new System.Drawing.Point(16, 77);
            this.langRes1.SetLRSable(this.rdbManual, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbManual.Name = "rdbManual";
            this.rdbManual.Size = new System.Drawing.Size(160, 16);
            this.rdbManual.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbManual.TabIndex = 4;
            this.rdbManual.Text = "Add from manual data entry";
            // 
            // rdbConfigurations
            // 
            this.rdbConfigurations.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbConfigurations.BackColor = System.Drawing.Color.Transparent;
            this.rdbConfigurations.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbConfigurations.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbConfigurations.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbConfigurations.Location = new System.Drawing.Point(16, 12);
            this.langRes1.SetLRSable(this.rdbConfigurations, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbConfigurations.Name = "rdbConfigurations";
            this.rdbConfigurations.Size = new System.Drawing.Size(196, 16);
            this.rdbConfigurations.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbConfigurations.TabIndex = 1;
            this.rdbConfigurations.Text = "Add from SolidWorks configurations";
            this.rdbConfigurations.Visible = false;
            // 
            // rdbIPart
            // 
            this.rdbIPart.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbIPart.BackColor = System.Drawing.Color.Transparent;
            this.rdbIPart.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbIPart.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbIPart.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbIPart.Location = new System.Drawing.Point(16, 12);
            this.langRes1.SetLRSable(this.rdbIPart, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbIPart.Name = "rdbIPart";
            this.rdbIPart.Size = new System.Drawing.Size(94, 16);
            this.rdbIPart.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbIPart.TabIndex = 0;
            this.rdbIPart.Text = "Add from IPart";
            this.rdbIPart.Visible = false;
            // 
            // rdbContentCenter
            // 
            this.rdbContentCenter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbContentCenter.BackColor = System.Drawing.Color.Transparent;
            this.rdbContentCenter.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbContentCenter.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbContentCenter.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbContentCenter.Location = new System.Drawing.Point(16, 143);
            this.langRes1.SetLRSable(this.rdbContentCenter, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbContentCenter.Name = "rdbContentCenter";
            this.rdbContentCenter.Size = new System.Drawing.Size(144, 16);
            this.rdbContentCenter.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbContentCenter.TabIndex = 6;
            this.rdbContentCenter.Text = "Add from Content Center";
            this.rdbContentCenter.Visible = false;
            // 
            // rdbExisting
            // 
            this.rdbExisting.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.rdbExisting.BackColor = System.Drawing.Color.Transparent;
            this.rdbExisting.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.rdbExisting.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.rdbExisting.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.rdbExisting.Location = new System.Drawing.Point(16, 110);
            this.langRes1.SetLRSable(this.rdbExisting, AlleVia.Common.LRSOption.Lrs_All);
            this.rdbExisting.Name = "rdbExisting";
            this.rdbExisting.Size = new System.Drawing.Size(348, 16);
            this.rdbExisting.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.rdbExisting.TabIndex = 5;
            this.rdbExisting.Text = "Add from existing parts by extending characteristics and properties";
            // 
            // InputMethod
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.Controls.Add(this.rdbExisting);
            this.Controls.Add(this.rdbContentCenter);
            this.Controls.Add(this.rdbIPart);
            this.Controls.Add(this.rdbConfigurations);
            this.Controls.Add(this.rdbManual);
            this.Controls.Add(this.rdbSheet);
            this.Controls.Add(this.rdbFamily);
            this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Lrs_Text);
            this.Name = "InputMethod";
            this.Size = new System.Drawing.Size(448, 127);
            ((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
            this.ResumeLayout(false);
			base.PerformLayout();
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual SingleLangEditReport Report
		{
			get
			{
				return er;
			}
			set
			{
				er = value;
				// Called right away so the checked button follows the newly assigned report.
				RebindReport();
			}
		}

		public void RebindReport()
		{
			// A Mapping with no case here, such as None, checks nothing and leaves the buttons as
			// they were.
			switch (er.Mapping)
			{
			case InputMappingType.SwConfiguration:
				rdbConfigurations.Checked = true;
				break;
			case InputMappingType.IPart:
				rdbIPart.Checked = true;
				break;
			case InputMappingType.ContentCenter:
				rdbContentCenter.Checked = true;
				break;
			case InputMappingType.FamilyOfParts:
				rdbFamily.Checked = true;
				break;
			case InputMappingType.WorkSheet:
				rdbSheet.Checked = true;
				break;
			case InputMappingType.ExtendExisting:
				rdbExisting.Checked = true;
				break;
			}
		}

		/// <summary>
		/// Buttons are tested in a fixed order, and the first checked one wins. The manual button
		/// writes None. If no button is checked, Mapping keeps its old value. The method always
		/// returns true.
		/// </summary>
		public bool UpdateReport(bool onPrev)
		{
			if (rdbFamily.Checked)
			{
				er.Mapping = InputMappingType.FamilyOfParts;
			}
			else if (rdbSheet.Checked)
			{
				er.Mapping = InputMappingType.WorkSheet;
			}
			else if (rdbManual.Checked)
			{
				er.Mapping = InputMappingType.None;
			}
			else if (rdbConfigurations.Checked)
			{
				er.Mapping = InputMappingType.SwConfiguration;
			}
			else if (rdbExisting.Checked)
			{
				er.Mapping = InputMappingType.ExtendExisting;
			}
			else if (rdbIPart.Checked)
			{
				er.Mapping = InputMappingType.IPart;
			}
			else if (rdbContentCenter.Checked)
			{
				er.Mapping = InputMappingType.ContentCenter;
			}
			return true;
		}
	}
}
