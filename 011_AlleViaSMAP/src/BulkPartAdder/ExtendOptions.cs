/*
 * Shows a category tree beside a document list and turns the user's picks into a load request on a
 * shared edit report. Choosing a category resets the document report's property filter to that
 * category's properties. It also narrows the document source to documents whose category ID
 * matches. RebindReport links the tree and list to their reports the first time it runs.
 * UpdateReport then checks that a category was picked and hands the category ID and selected
 * document IDs to the assigned report.
 */
using System;
using AlleVia.Common;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Controls;
using AlleVia.SMAP.Document;
using AlleVia.Common.Streams;
using AlleVia.Common.UserInterfaces.Controls;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace AlleVia.SMAP.BulkPartAdder
{
	public class ExtendOptions : AlleVia.Common.UserInterfaces.Controls.ControlC,I_SingleLangConsumer
	{
		private System.ComponentModel.IContainer components;
		internal AlleVia.SMAP.Controls.DocumentListView ctrPartList;
		internal AlleVia.Common.UserInterfaces.Controls.SplitterC splSep;
		internal AlleVia.SMAP.Controls.CatViewer ctrCatTree;

		/// <summary>
		/// Edit report set through Report; UpdateReport loads the chosen category and documents
		/// into it.
		/// </summary>
		protected SingleLangEditReport er;
		// Labeling: e-extendreport s-standard r-reportbinder d_docgroup c_category g_groupdocreport cd-catdictreport
		protected AlleVia.SMAP.Document.CatDictReport catRep;
		protected AlleVia.SMAP.Document.DocGroupReport docRep;
		protected AlleVia.SMAP.Document.MultiDocArray stdDocs;
		/// <summary>
		/// Copied into docRep.DAfilter by the constructor, limiting the document attributes the
		/// list report carries.
		/// </summary>
		private readonly AlleVia.SMAP.Base.DOCATTRIB[] docAttrs = new AlleVia.SMAP.Base.DOCATTRIB[] {DOCATTRIB.ID, DOCATTRIB.partfile, DOCATTRIB.NAME, DOCATTRIB.REVISION, DOCATTRIB.check_status, DOCATTRIB.STATUS, DOCATTRIB.LASTMODIFICATION, DOCATTRIB.checked_out_to};

		public ExtendOptions()
		{
			InitializeComponent();
			catRep = new AlleVia.SMAP.Document.CatDictReport();
			docRep = new AlleVia.SMAP.Document.DocGroupReport();
			stdDocs = new AlleVia.SMAP.Document.MultiDocArray();
			docRep.DAfilter.AddRange(docAttrs);
			// Must follow InitializeComponent, which creates ctrCatTree.
			ctrCatTree.EndCategorySelected += ctrCatTree_EndCategorySelected;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}

			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.ctrCatTree = new AlleVia.SMAP.Controls.CatViewer();
			this.splSep = new AlleVia.Common.UserInterfaces.Controls.SplitterC();
			this.ctrPartList = new AlleVia.SMAP.Controls.DocumentListView();
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ctrPartList)).BeginInit();
			this.SuspendLayout();
			// 
			// langRes1
			// 
			this.langRes1.ControlClass = "ExtendOptions";
			this.langRes1.CallInEndInit = true;
			// 
			// ctrCatTree
			// 
			this.ctrCatTree.Dock = System.Windows.Forms.DockStyle.Left;
			this.ctrCatTree.Location = new System.Drawing.Point(0, 0);
			this.langRes1.SetLRSable(this.ctrCatTree, AlleVia.Common.LRSOption.Normal);
			this.ctrCatTree.Name = "ctrCatTree";
			this.ctrCatTree.SaveFileName = null;
			this.ctrCatTree.Size = new System.Drawing.Size(200, 340);
			this.ctrCatTree.TabIndex = 0;
			// 
			// splSep
			// 
			this.splSep.BackColor2 = System.Drawing.Color.FromArgb(((System.Byte)(48)), ((System.Byte)(48)), ((System.Byte)(48)));
			this.splSep.BackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.SplitterBackground2;
			this.splSep.BackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.SplitterBackground;
			this.splSep.ExpandFillColor = System.Drawing.Color.FromArgb(((System.Byte)(48)), ((System.Byte)(48)), ((System.Byte)(48)));
			this.splSep.ExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.SplitterBackground2;
			this.splSep.ExpandLineColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.splSep.ExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarItemImageSeparator;
			this.splSep.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.splSep.GripDarkColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.splSep.GripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarItemImageSeparator;
			this.splSep.GripLightColor = System.Drawing.Color.FromArgb(((System.Byte)(201)), ((System.Byte)(201)), ((System.Byte)(201)));
			this.splSep.GripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarSeparatorBorderLight;
			this.splSep.HotBackColor = System.Drawing.Color.FromArgb(((System.Byte)(252)), ((System.Byte)(151)), ((System.Byte)(61)));
			this.splSep.HotBackColor2 = System.Drawing.Color.FromArgb(((System.Byte)(255)), ((System.Byte)(184)), ((System.Byte)(94)));
			this.splSep.HotBackColor2SchemePart = DevComponents.DotNetBar.eColorSchemePart.ButtonSplitHoverBackground2;
			this.splSep.HotBackColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ButtonSplitHoverBackground;
			this.splSep.HotExpandFillColor = System.Drawing.Color.FromArgb(((System.Byte)(48)), ((System.Byte)(48)), ((System.Byte)(48)));
			this.splSep.HotExpandFillColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.SplitterBackground2;
			this.splSep.HotExpandLineColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.splSep.HotExpandLineColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarItemImageSeparator;
			this.splSep.HotGripDarkColor = System.Drawing.Color.FromArgb(((System.Byte)(48)), ((System.Byte)(48)), ((System.Byte)(48)));
			this.splSep.HotGripDarkColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.SplitterBackground2;
			this.splSep.HotGripLightColor = System.Drawing.Color.FromArgb(((System.Byte)(201)), ((System.Byte)(201)), ((System.Byte)(201)));
			this.splSep.HotGripLightColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarSeparatorBorderLight;
			this.splSep.Location = new System.Drawing.Point(200, 0);
			this.langRes1.SetLRSable(this.splSep, AlleVia.Common.LRSOption.Normal);
			this.splSep.Name = "splSep";
			this.splSep.Size = new System.Drawing.Size(5, 340);
			this.splSep.Style = DevComponents.DotNetBar.eSplitterStyle.Mozilla;
			this.splSep.TabIndex = 1;
			this.splSep.TabStop = false;
			// 
			// ctrPartList
			// 
			this.ctrPartList.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None;
			this.ctrPartList.AllowEditing = false;
			this.ctrPartList.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.FixedSingle;
			this.ctrPartList.ColumnInfo = "10,0,0,0,0,90,Columns:0{Width:113;}\t1{Width:113;}\t2{Width:113;}\t3{Width:113;}\t4{Wid" +
				"th:113;}\t5{Width:113;}\t6{Width:113;}\t7{Width:113;}\t8{Width:113;}\t";
			this.ctrPartList.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctrPartList.ExtendLastCol = true;
			this.ctrPartList.ExtraExportableColumns = new string[0];
			this.ctrPartList.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None;
			this.ctrPartList.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.ctrPartList.HidePropClasses = new AlleVia.Common.Streams.PROP_CLASS[0];
			this.ctrPartList.IDColumnName = "id_doc";
			this.ctrPartList.Location = new System.Drawing.Point(205, 0);
			this.langRes1.SetLRSable(this.ctrPartList, AlleVia.Common.LRSOption.Normal);
			this.ctrPartList.Name = "ctrPartList";
			this.ctrPartList.Rows.DefaultSize = 18;
			this.ctrPartList.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox;
			this.ctrPartList.Size = new System.Drawing.Size(228, 340);
			this.ctrPartList.TabIndex = 2;
			// 
			// ExtendOptions
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.Controls.Add(this.ctrPartList);
			this.Controls.Add(this.splSep);
			this.Controls.Add(this.ctrCatTree);
			this.langRes1.SetLRSable(this, AlleVia.Common.LRSOption.Normal);
			this.Name = "ExtendOptions";
			this.Size = new System.Drawing.Size(433, 340);
			((System.ComponentModel.ISupportInitialize)(this.langRes1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ctrPartList)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#region I_SingleLangConsumer Members
		[Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual SingleLangEditReport Report
		{
			get
			{
				return er;
			}
			set
			{
				er = value;
				// Rebinding on every assignment keeps the tree and list bound, but existing
				// bindings are not replaced.
				RebindReport();
			}
		}
		#endregion

		#region Implementation
		public void RebindReport()
		{
			// Binds only a side whose report or control still lacks a source. Each report is
			// disabled while its source is swapped in.
			if ( catRep.DataSource == null | ctrCatTree.Datasource_NEW == null )
			{
				catRep.Enabled = false;
				// The tree reads the static category set, not the report assigned through Report.
				catRep.DataSource = SingleLangEditReport.Categories;
				ctrCatTree.Datasource_NEW = catRep;
				catRep.Enabled = true;
			}

			if (docRep.DataSource == null | ctrPartList.DataSource_NEW == null)
			{
				docRep.Enabled = false;
				docRep.DataSource = stdDocs;
				ctrPartList.DataSource_NEW = docRep;
				docRep.Enabled = true;
			}
		}

		/// <summary>
		/// Calls to update selections in our report.
		/// </summary>
		/// <returns>False if the operation must be cancelled</returns>
		public bool UpdateReport(bool onPrev)
		{
			// Moving back skips validation, so the user can leave without choosing a category.
			if ( onPrev ) return true;

			// A missing node or an ID of zero or less counts as no category and blocks going on.
			if ( ctrCatTree.SelectedNode == null || ctrCatTree.SelectedNode.ID <= 0 )
			{
				MsgBox.Create().Show(Singleton<LRS>.Instance["AlleVia.SMAP.BulkPartAdder",
					   										"bpaSelectCategory",
															"#<bpaSelectCategory>"],
															MessageBoxIcon.Warning,
															LogMan.strApp);
				return false;
			}

			// Passes the category ID and every selected row's ID, so an empty selection still
			// loads the category.
			Report.LoadExt(ctrCatTree.SelectedNode.ID, ctrPartList.SelectedIDs, null);

			return true;
		}

		#endregion

		#region Events
		private void ctrCatTree_EndCategorySelected(AlleVia.SMAP.Base.CatNode cnode)
		{
			// Change cursor
			if (this.FindForm() != null)
				this.FindForm().Cursor = Cursors.WaitCursor;

			// Set category selection
			docRep.Pfilter.Clear();
			// Clears and then refills the property filter, so properties from the previous
			// category never remain.
			docRep.Pfilter.AddFrom(DBCache.CatProp.FindByID_CAT(cnode.ID));
			docRep.onRepFilterChanged();

			// Force deallocation
			GC.Collect();

			// Redo doc filter
			stdDocs.Filter.DocFilter.Clear();

			// A single term with one clause, category ID equal to the chosen one, replaces any
			// earlier document filter before the content is refreshed.
			DocDNFTerm docFilter = new DocDNFTerm();
			docFilter.AddDocClause(DOCATTRIB.ID_CAT, Comparation.C_EQUAL, cnode.ID);
			stdDocs.Filter.DocFilter.Add(docFilter);

			stdDocs.Filter.UpdateFilterContent();

			// Reset cursor
			if (this.FindForm() != null)
				this.FindForm().Cursor = Cursors.Default;
		}
		#endregion
	}
}
