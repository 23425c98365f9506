/*
 * Language picker that fills a drop-down from Settings.SupportedLanguages when the control loads
 * and preselects the current LocalLRS language. It then raises SelectedLangChanged with the
 * Language the user picks. The handler reads combo indices as indices into SupportedLanguages, so
 * the items must be added in that list's order.
 */
using AlleVia.Base;
using AlleVia.Common;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.Base;
using DevComponents.DotNetBar.Controls;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace AlleVia.SMAP.BulkPartAdder
{
	[DesignerGenerated]
	public class LangSelect : ControlC
	{
		public delegate void SelectedLangChangedEventHandler(Language l);

		private System.ComponentModel.IContainer components;
		internal AlleVia.Common.UserInterfaces.Controls.LabelC lblLanguage;
		internal AlleVia.Common.UserInterfaces.Controls.ComboC cmbLanguage;

		public LangSelect()
		{
			base.Load += LangSelect_Load;
			InitializeComponent();
			// Attached after InitializeComponent, so designer setup raises no event. The selection
			// made later in Load does reach the handler.
			cmbLanguage.SelectedIndexChanged += cmbLanguage_SelectedIndexChanged;
		}

		private void LangSelect_Load(object sender, EventArgs e)
		{
			for (int i = 0; i <= Settings.SupportedLanguages.Count - 1; i++)
			{
				cmbLanguage.Items.Add(LocalLRS.LangToString(Settings.SupportedLanguages[i]));
			}
			try
			{
				// Selects by display text, which matches the strings added in the loop above.
				cmbLanguage.SelectedItem = LocalLRS.LangToString(LocalLRS.Lang);
			}
			catch (Exception)
			{
				cmbLanguage.SelectedItem = 0;
			}
		}

		public event SelectedLangChangedEventHandler SelectedLangChanged;

		private void cmbLanguage_SelectedIndexChanged(object sender, EventArgs e)
		{
			// An index of -1 means nothing is selected, so no event is raised.
			if (cmbLanguage.SelectedIndex >= 0)
			{
				// zh_cn is used only when the index lies beyond SupportedLanguages.
				Language language = Language.zh_cn;
				if (cmbLanguage.SelectedIndex < Settings.SupportedLanguages.Count)
				{
					language = Settings.SupportedLanguages[cmbLanguage.SelectedIndex];
				}
				this.SelectedLangChanged?.Invoke(language);
			}
		}

		[DebuggerNonUserCode]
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
			this.components = new System.ComponentModel.Container();
			this.lblLanguage = new AlleVia.Common.UserInterfaces.Controls.LabelC();
			this.cmbLanguage = new AlleVia.Common.UserInterfaces.Controls.ComboC();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "LangSelect";
			this.langRes1.CallInEndInit = true;
			// 
			// lblLanguage
			// 
			this.lblLanguage.BackColor = System.Drawing.Color.Transparent;
			this.lblLanguage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.lblLanguage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.lblLanguage.Location = new System.Drawing.Point(10, 9);
			this.langRes1.SetLRSable(this.lblLanguage, AlleVia.Common.LRSOption.Lrs_Text);
			this.lblLanguage.Name = "lblLanguage";
			this.lblLanguage.Size = new System.Drawing.Size(54, 16);
			this.lblLanguage.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.lblLanguage.TabIndex = 0;
			this.lblLanguage.Text = "Language:";
			// 
			// cmbLanguage
			// 
			this.cmbLanguage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.cmbLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cmbLanguage.FlatStyle = System.Windows.Forms.FlatStyle.Standard;
			this.cmbLanguage.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.cmbLanguage.FormattingEnabled = true;
			this.cmbLanguage.Location = new System.Drawing.Point(154, 6);
			this.langRes1.SetLRSable(this.cmbLanguage, AlleVia.Common.LRSOption.Lrs_None);
			this.cmbLanguage.Name = "cmbLanguage";
			this.cmbLanguage.Size = new System.Drawing.Size(276, 21);
			this.cmbLanguage.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
			this.cmbLanguage.TabIndex = 1;
			// 
			// LangSelect
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.Controls.Add(this.cmbLanguage);
			this.Controls.Add(this.lblLanguage);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Lrs_Text);
			this.Name = "LangSelect";
			this.Size = new System.Drawing.Size(438, 34);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			this.ResumeLayout(false);
			base.PerformLayout();
		}
	}
}
