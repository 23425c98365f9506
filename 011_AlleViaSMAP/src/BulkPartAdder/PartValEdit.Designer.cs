using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Resources;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.SMAP.BulkPartAdder;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
namespace AlleVia.SMAP.BulkPartAdder
{
	[DesignerGenerated()]
	public class PartValEdit : ControlC, I_SingleLangConsumer
	{
		#region "Windows Form Designer generated code "
		public PartValEdit() : base()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			//Add any initialization after the InitializeComponent() call
			mitRemoveRow.Click += mitRemoveRow_Click;
			chkSyncProps.CheckedChanged += chkSyncProps_CheckedChanged;
			chkAllProps.CheckedChanged += chkAllProps_CheckedChanged;
			fxgPartVal.AfterEdit += fxgPartVal_AfterEdit;
			fxgPartVal.SelChange += fxgPartVal_SelChange;
			fxgPartVal.MouseDown += fxgPartVal_MouseDown;
			
			if (!DesignMode)
			{
				contPartsGrid.SetContextMenuEx(fxgPartVal, mnuRemoveRow);
			}
		}

		public void RebindReport()
		{
			if (chkSyncProps.Checked)
			{
				Report.SyncProps();
			}

			Report.SyncPartName();
			Report.SyncMaterialProps();

			fxgPartVal.RebindReport();
		}

		#region common implementation

		public AlleVia.SMAP.BulkPartAdder.SingleLangEditReport Report
		{
			get
			{
				return (AlleVia.SMAP.BulkPartAdder.SingleLangEditReport) fxgPartVal.Report;
			}
			set
			{
				fxgPartVal.Report = value;
			}
		}

		public bool UpdateReport(bool onPrev)
		{
			return fxgPartVal.UpdateReport(onPrev);
		}

		#endregion

		private void chkAllProps_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			fxgPartVal.ShowAllProps = chkAllProps.Checked;
		}
		private void mitRemoveRow_Click(System.Object sender, System.EventArgs e)
		{
			try
			{
				if (fxgPartVal.SelectedVar >= 0)
				{
					Report.RemovePart(fxgPartVal.SelectedVar);
					fxgPartVal.UpdateView();
				}
			}
			catch (Exception)
			{
			}
		}


		private void fxgPartVal_AfterEdit(System.Object sender, C1.Win.C1FlexGrid.RowColEventArgs e)
		{
			try
			{
				if (chkSyncProps.Checked)
				{
					Report.SyncProps();
				}

				Report.SyncPartName();
				Report.SyncMaterialProps();
			}
			catch (Exception)
			{
			}
		}
		private void fxgPartVal_SelChange(System.Object sender, System.EventArgs e)
		{
			try
			{
				mnuRemoveRow.Enabled = Convert.ToBoolean(fxgPartVal.SelectedVar >= 0);
			}
			catch (Exception)
			{
				mnuRemoveRow.Enabled = false;
			}
		}
		private void fxgPartVal_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
            mnuRemoveRow.Enabled = Report.DataSource.VarCount >= 2;

			// Select row under the mouse
			if (e.Button ==  System.Windows.Forms.MouseButtons.Right)
			{
				fxgPartVal.ClickLeft(e);
			}
		}

		private void chkSyncProps_CheckedChanged(System.Object sender, System.EventArgs e)
		{
			try
			{
				if (this.Report != null && chkSyncProps.Checked)
				{
					this.Report.SyncProps();
				}

				if (this.Report != null)
				{
					this.Report.SyncMaterialProps();
				}
			}
			catch (Exception)
			{
			}
		}

		[DebuggerNonUserCode()]
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion 
		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
		internal AlleVia.SMAP.BulkPartAdder.EditPartGrid fxgPartVal;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkAllProps;
		internal AlleVia.Common.UserInterfaces.Controls.CheckBoxC chkSyncProps;
		internal AlleVia.Common.UserInterfaces.Controls.ContextMenuContainerC contPartsGrid;
		internal DevComponents.DotNetBar.ButtonItem mnuRemoveRow;
		internal DevComponents.DotNetBar.ButtonItem mitRemoveRow;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PartValEdit));
			fxgPartVal = new EditPartGrid();
			chkAllProps = new CheckBoxC();
			chkSyncProps = new CheckBoxC();
			contPartsGrid = new ContextMenuContainerC();
			mnuRemoveRow = new DevComponents.DotNetBar.ButtonItem();
			mitRemoveRow = new DevComponents.DotNetBar.ButtonItem();
			((System.ComponentModel.ISupportInitialize) this.langRes1).BeginInit();
			((System.ComponentModel.ISupportInitialize) this.fxgPartVal).BeginInit();
			((System.ComponentModel.ISupportInitialize) this.contPartsGrid).BeginInit();
			this.SuspendLayout();
			//
			//langRes1
			//
			this.langRes1.CallInEndInit = true;
			this.langRes1.ControlClass = "PartValEdit";
			//
			//fxgPartVal
			//
			this.fxgPartVal.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.fxgPartVal.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
			this.fxgPartVal.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.fxgPartVal.AutoClipboard = true;
			this.fxgPartVal.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
			this.fxgPartVal.ColumnInfo = "2,0,0,0,0,90,Columns:0{Width:122;}\t1{Width:124;Style:\"\";}\t";
			this.fxgPartVal.ExtendLastCol = true;
			this.fxgPartVal.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte) 238));
			this.fxgPartVal.Location = new System.Drawing.Point(3, 3);
			this.langRes1.SetLRSable(this.fxgPartVal, Common.LRSOption.LRSable);
			this.fxgPartVal.Name = "fxgPartVal";
			this.fxgPartVal.Rows.Count = 1;
			this.fxgPartVal.Rows.DefaultSize = 18;
			this.fxgPartVal.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell;
			this.fxgPartVal.ShowAllProps = false;
			this.fxgPartVal.Size = new System.Drawing.Size(449, 225);
			this.fxgPartVal.StyleInfo = resources.GetString("fxgPartVal.StyleInfo");
			this.fxgPartVal.TabIndex = 0;
			//
			//chkAllProps
			//
			this.chkAllProps.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.chkAllProps.BackColor = System.Drawing.Color.Transparent;
			//
			//
			//
			this.chkAllProps.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkAllProps.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte) 238));
			this.chkAllProps.Location = new System.Drawing.Point(10, 257);
			this.langRes1.SetLRSable(this.chkAllProps, Common.LRSOption.Inherit);
			this.chkAllProps.Name = "chkAllProps";
			this.chkAllProps.Size = new System.Drawing.Size(152, 16);
			this.chkAllProps.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
			this.chkAllProps.TabIndex = 2;
			this.chkAllProps.Text = "Show additional properties";
			//
			//chkSyncProps
			//
			this.chkSyncProps.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
			this.chkSyncProps.BackColor = System.Drawing.Color.Transparent;
			//
			//
			//
			this.chkSyncProps.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.chkSyncProps.Checked = true;
			this.chkSyncProps.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkSyncProps.CheckValue = "Y";
			this.chkSyncProps.Font = new System.Drawing.Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, ((byte) 238));
			this.chkSyncProps.Location = new System.Drawing.Point(10, 234);
			this.langRes1.SetLRSable(this.chkSyncProps, Common.LRSOption.Inherit);
			this.chkSyncProps.Name = "chkSyncProps";
			this.chkSyncProps.Size = new System.Drawing.Size(247, 16);
			this.chkSyncProps.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
			this.chkSyncProps.TabIndex = 1;
			this.chkSyncProps.Text = "Synchronize file properties with characteristics";
			//
			//contPartsGrid
			//
			this.contPartsGrid.AntiAlias = true;
			this.contPartsGrid.Font = new System.Drawing.Font("Tahoma", 9f);
			this.contPartsGrid.IsMaximized = false;
			this.contPartsGrid.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {this.mnuRemoveRow});
			this.contPartsGrid.Location = new System.Drawing.Point(110, 74);
			this.langRes1.SetLRSable(this.contPartsGrid, Common.LRSOption.Inherit);
			this.contPartsGrid.Name = "contPartsGrid";
			this.contPartsGrid.Size = new System.Drawing.Size(75, 27);
			this.contPartsGrid.Stretch = true;
			this.contPartsGrid.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
			this.contPartsGrid.TabIndex = 4;
			this.contPartsGrid.TabStop = false;
			this.contPartsGrid.Text = "ContextMenuContainerC1";
			//
			//mnuRemoveRow
			//
			this.mnuRemoveRow.AutoExpandOnClick = true;
			this.langRes1.SetLRSable(this.mnuRemoveRow, Common.LRSOption.LRSable);
			this.mnuRemoveRow.Name = "mnuRemoveRow";
			this.mnuRemoveRow.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {this.mitRemoveRow});
			//
			//mitRemoveRow
			//
			this.langRes1.SetLRSable(this.mitRemoveRow, Common.LRSOption.Inherit);
			this.mitRemoveRow.Name = "mitRemoveRow";
			this.mitRemoveRow.Text = "#Remove row";
			//
			//PartValEdit
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.Controls.Add(this.contPartsGrid);
			this.Controls.Add(this.chkSyncProps);
			this.Controls.Add(this.chkAllProps);
			this.Controls.Add(this.fxgPartVal);
			this.langRes1.SetLRSable(this, Common.LRSOption.Inherit);
			this.Name = "PartValEdit";
			this.Size = new System.Drawing.Size(455, 277);
			((System.ComponentModel.ISupportInitialize) this.langRes1).EndInit();
			((System.ComponentModel.ISupportInitialize) this.fxgPartVal).EndInit();
			((System.ComponentModel.ISupportInitialize) this.contPartsGrid).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
	}
}
