/*
 * An owner-drawn, drop-down-only combo that lists property rows from a
 * ReportQuerySet.PropDataTable. Assigning DataSource picks the display and value columns before
 * binding. OnDrawItem reads each item's row through GetDataRow and fills its background with the
 * colour of the row's property class.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using AlleVia.Common.UserInterfaces.Controls;
using AlleVia.Common.Streams;
using AlleVia.SMAP.Base.Controls;
using AlleVia.SMAP.Document;

namespace AlleVia.SMAP.Controls
{
	/// <summary>
	/// A combo to show a list of properties
	/// </summary>
	public class PropertyCombo : ComboC
	{

		private System.ComponentModel.IContainer components = null;

		public PropertyCombo()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.DrawMode = DrawMode.OwnerDrawFixed;
			this.DropDownStyle  = ComboBoxStyle.DropDownList;
		}
		#endregion

		public new ReportQuerySet.PropDataTable DataSource
		{
			get
			{
				return (ReportQuerySet.PropDataTable) base.DataSource;
			}
			set
			{
				if (value!=null)
				{
					// The display and value columns are set before base.DataSource so the binding
					// uses them; a null table skips this and simply unbinds.
					this.DisplayMember = value.DisplayNameUnitColumn.ColumnName;
					this.ValueMember = value._IDColumn.ColumnName;
				}
				base.DataSource = value;
			}
		}

		/// <summary>
		/// Return a data row for a line
		/// </summary>
		public ReportQuerySet.PropRow GetDataRow(int index)
		{
			// Bound items are DataRowView entries, so this cast holds only while a PropDataTable
			// is bound.
			return (ReportQuerySet.PropRow) ((DataRowView) this.Items[index]).Row;
		}

		/// <summary>
		/// Draw item
		/// </summary>
		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			// An index below zero means there is no item to paint, so nothing is drawn.
			if (this.DataSource==null | e.Index<0)
			{
				return;					
			}

			ReportQuerySet.PropRow row = this.GetDataRow(e.Index);

			Color backColor = Utils.GetPropColor((PROP_CLASS) row.SMAP_Type);

			Color onBackColor = Color.FromArgb(0, 0, 0, 0);
			Color onForeColor = Color.FromArgb(0, 0, 0, 0);

			// A highlighted item keeps the system highlight background and draws its text in the
			// property colour; other items are filled with the property colour and use the normal
			// text colour.
			if (e.BackColor.ToArgb()==SystemColors.Highlight.ToArgb())
			{
				onBackColor = e.BackColor;
				onForeColor = backColor;
			}
			else
			{
				onBackColor = backColor;
				onForeColor = e.ForeColor;
			}

			e.Graphics.FillRectangle(
				new SolidBrush(onBackColor),
				e.Bounds);

			// The text is offset 2 pixels right and down inside the item bounds.
			e.Graphics.DrawString(
				Convert.ToString(row[this.DisplayMember]),
				this.Font,
				new SolidBrush(onForeColor),
				e.Bounds.X+2,
				e.Bounds.Y+2);

		}
	}
}
