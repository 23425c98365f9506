using System;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using C1.Win.C1FlexGrid;
using C1.Win.C1FlexGrid.Util;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Document;


namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// Tree grid of related documents from a RelationReport; type and, under PFA, status cells
	/// carry icons or status text.
	/// </summary>
	public class DocumentTreeView : DocumentListView
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		protected bool mHighLightSourceDoc;
		protected RelationReport mRR;

		// Variables for special columns
		protected int iTypeCol;
		protected int iStatusCol;
		protected int iSortStatusCol;
		protected int iHasIPLinksCol;
		protected int iPipTypeCol;
		protected int iIDCol;


		protected bool showIcons;
			
		protected ctrIconStorage icons = new ctrIconStorage();


		// =================================================================
		/// <summary>
		/// Constructor
		/// </summary>
		// =================================================================
		public DocumentTreeView()
		{			
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();


			// to center icons vertically
			Styles.Normal.ImageAlign = ImageAlignEnum.CenterCenter;
			Styles.Alternate.ImageAlign = ImageAlignEnum.CenterCenter;

			// go ahead and hide column
			HideColumns.AddRange(new string[]{"NODE_"});
			// and don't allow sorting
			NonMovableColumns.Add("DOC_");
		
		}


		// =================================================================
		/// <summary>
		/// Override
		/// </summary>
		/// <param name="disposing"></param>
		// =================================================================
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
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
			this.AllowEditing = false;
			this.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None;
			this.TreeDataColumn = DocGroupReport.GetDADisplayColName(DOCATTRIB.REVISION);
			this.TreeLevelColumn = "NODE_level";
			this.Rows.Count = 1;
		}
		#endregion


		[DefaultValue(false)]
		public bool HighLightSourceDoc
		{
			get { return mHighLightSourceDoc; }
			set { mHighLightSourceDoc = value; }
		}

		public Node SelectedNode
		{
			get
			{
				if (!GeneralBase.IsInRange(Row, Rows.Fixed, Rows.Count - 1))
					return null;
				return Rows[Row].Node;
			}
		}

		[ DefaultValue( typeof(RelationReport), null ) ]
		public override I_Report_NEW DataSource_NEW
		{
			get { return mRR; }
			set
			{
				base.DataSource_NEW = value;
				// A value that is not a RelationReport fails this cast; IsDataSourceSupported
				// tells callers which values pass.
				mRR = (RelationReport)value;
			}
		}

		// =================================================================
		/// <summary>
		/// Checks if the assigned object can be used as data
		/// </summary>
		/// <param name="value">Object to be checked</param>
		/// <returns></returns>
		// =================================================================
		public override bool IsDataSourceSupported ( object value)
		{
			return (typeof (RelationReport).IsInstanceOfType(value));
		}

		// =================================================================
		/// <summary>
		/// Reset Columns
		/// </summary>
		// =================================================================
		protected override void SetUpColumns()
		{
			base.SetUpColumns();


			// Indexes are cached once per column setup, and LoadNode relies on them, so every
			// named column must be present in the report.
			iTypeCol = Cols[DocGroupReport.GetDADisplayColName(DOCATTRIB.TYPE)].Index;
			iStatusCol = Cols[DocGroupReport.GetDADisplayColName(DOCATTRIB.STATUS)].Index;
			iSortStatusCol = Cols[DocGroupReport.GetDANum0ColName(DOCATTRIB.STATUS)].Index;
			iHasIPLinksCol = Cols["NODE_HasInterpartLink"].Index;
			iPipTypeCol = Cols["NODE_PipingType"].Index;
			
			iIDCol = Cols ["id_doc"].Index;

			showIcons = false;
		}

		protected override Node LoadNode(DataRow row, int iRow)
		{
			Node nRet = base.LoadNode (row, iRow);
			
			// Set Type Image/Icon
			string s = null;
			// A piping type of -1 or less means none. Otherwise the icon key is built from it,
			// e.g. type 2 with interpart links gives "/PIP2+I".
			int pipType = Convert.ToInt32(base[iRow, iPipTypeCol]);
			if (pipType > -1)
				s = "/PIP" + pipType.ToString();
			else
				s = Convert.ToString(base[iRow, iTypeCol]);
			// Check for assembly
			if (Convert.ToBoolean(base[iRow, iHasIPLinksCol]))
				s += "+I";

			
			SetCellImage(iRow, iTypeCol, icons.GetDocTypeIcon(s));
			// and clear the value
			base [iRow, iTypeCol] = null;

			if (Settings.PFA)
			{
				// Since Status has been converted to images, load text value too for sorting
				STATUS stat = (STATUS) base[iRow, iSortStatusCol];
				ADVANCED_STATUS advstat = ADVANCED_STATUS.Other;
				DBDocument doc = null;
				// lazy init... otherwise the db gets hit on every row from the LoadFile
				if (stat == STATUS.UNKNOWN)
				{
					doc = mRR.GetDocument (Convert.ToInt32(base [iRow, iIDCol]));
					doc.PowerInfo.SetStatus (FileServer.GetFileSMAPLocation(doc.FilePath), FileServer.GetFileSMAPStatus(doc.FilePath));
					advstat = doc.PowerInfo.Status;
				}
				else
					advstat = DBDocument.PowerInformation.GetAdvancedStatus (stat);
			
				if (showIcons)
				{
                    SetCellImage(iRow, iStatusCol, icons.GetStatusIcon(advstat));
					// and clear the value
					base [iRow, iStatusCol] = null;
				}
				else
				{
					// doc is set only on the UNKNOWN path, so other rows keep their stored status
					// text.
					if (doc != null)
						base[iRow, iStatusCol] = doc.PowerInfo.DisplayStatus;
				}
			}			

			return nRet;
		}

		protected bool IsSourceDocRow (int iRow)
		{
			// False for fixed rows and when there is no report or no source document.
			return iRow >= Rows.Fixed && mRR != null && mRR.Document != null && Convert.ToInt32 (base [iRow, "id_doc"]) == mRR.Document.ID;
		}

		protected override C1.Win.C1FlexGrid.CellStyle GetCustomCellStyle(int row, int col, bool isAlter)
		{
			CellStyle base_style = base.GetCustomCellStyle (row, col, isAlter);
			Color base_color = new Color ();
			// Without a custom style, take the row's displayed color so the bold highlight keeps
			// the row background.
			if (base_style == null)
				base_color = Rows [row].StyleDisplay.BackColor;
			else
				base_color = base_style.BackColor;

			if (HighLightSourceDoc && IsSourceDocRow (row))
				return GetMixedStyle (BoldStyle, base_color);
			else
				return base_style;
		}
		
		// =================================================================
		/// <summary>
		/// Determines whether a column should be exported or not 
		/// </summary>
		/// <param name="dCol">Column to be checked</param>
		/// <returns>
		/// TRUE if Column can be exported
		/// FALSE if Column cannot be exported
		/// </returns>
		// =================================================================
		protected override bool IsExportColumn (DataColumn dCol)
		{

			// The tree level column is always exported, whatever the base decides, so the
			// hierarchy survives export.
			return dCol.ColumnName == "NODE_level" || base.IsExportColumn (dCol);

		}
	}
}
