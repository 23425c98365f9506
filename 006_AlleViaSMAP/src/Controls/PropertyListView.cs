/*
 * A report grid that shows a BasePropReport and colours each row by the property's SMAP type.
 * Assigning DataSource_NEW stores the report in mBPR, which supplies column captions and handles
 * right-click edit requests. Each time a row is drawn, its style is looked up by property id,
 * either from DBCache or from the bound FileDocument. While that happens, the isDrawing flag drops
 * Invalidate calls.
 */
using System;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// Property list view grid
	/// </summary>
	public class PropertyListView : ReportGrid
	{

		protected bool isDrawing = false;
		protected BasePropReport mBPR;

		public PropertyListView()
		{
			InitializeComponent();
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.AllowDragging = AllowDraggingEnum.None;
			this.AllowSorting = AllowSortingEnum.None;
			this.HighLight = HighLightEnum.Never;
			this.IDColumnName = "id_prop";
			this.ShowSort = false;
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
		}
		#endregion

		protected override void SetGridColHeader(Column col)
		{
			base.SetGridColHeader (col);
			// Captions come from the report's display column of the same name, so the report must
			// also be a TableReport_NEW.
			col.Caption = ((TableReport_NEW)this.mBPR).DataDisplayColumn(col.Name).Caption;
		}

		protected virtual void SetGridRow(Row row)
		{
			//set the style from db when found
			if(DBCache.UseDB)
			{
				// Any lookup failure, such as an unknown id or a missing style, is ignored and the
				// row keeps its current style.
				try
				{
					row.Style = this.Styles[
						((PropsDict)DBCache.Properties)[(Int32) row[idColName]].SmapType.ToString()];
				}
				catch
				{
				}
			}
			else
			{
				// Without a database, the report's own DataSource must be a FileDocument holding
				// the property definitions.
				FileDocument document = (FileDocument) this.DataSource_NEW.DataSource;

				row.Style = this.Styles[
					document.Props.GetPropDef(Convert.ToInt32(row[idColName])).SmapType.ToString()];
			}
		}


		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);

			// An edit request is raised only on a right click, and only when a report with
			// property storage is bound.
			if (e.Button == MouseButtons.Right & this.mBPR != null && this.mBPR.PropertyStorage != null)
			{
				mBPR.PropertyStorage.OnEditRequest();
			}
		}

		protected override void DrawRow(PaintEventArgs e, int row)
		{
			if(this.ValidateRowIdx(row))
			{
				// The flag makes Invalidate ignore repaint requests raised by changing the row
				// style while the row is being painted.
				this.isDrawing = true;
				this.SetGridRow(Rows[row]);
				this.isDrawing = false;
			}
			
			base.DrawRow (e, row);
		}

		public override void Invalidate(CellRange rg)
		{
			if(!isDrawing)
				base.Invalidate (rg);
		}

		#region overrides for I_Report_NEW
		public override I_Report_NEW DataSource_NEW
		{
			get
			{
				return base.DataSource_NEW;
			}
			set
			{
				base.DataSource_NEW = value;
				// IsDataSourceSupported accepts only BasePropReport values, which is why this cast
				// holds.
				this.mBPR = (BasePropReport) value;
			}
		}

		public override bool IsDataSourceSupported(object value)
		{
			if (value is BasePropReport)
				return true;

			return false;
		}
		#endregion



	}
}
