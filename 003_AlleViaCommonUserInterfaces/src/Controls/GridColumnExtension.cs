/*
 * Applies one alignment to every cell visual style of a SuperGrid column.
 */
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;
using System.Windows.Forms;

namespace AlleVia.Common.UserInterfaces.Controls
{
	public static class GridColumnExtension
	{
		/// <summary>
		/// Sets each named state style and then every non-null entry of CellStyles.Styles, so no
		/// state of a cell keeps a different alignment. Image alignment changes only when ImageToo
		/// is true; otherwise images keep their own alignment.
		/// </summary>
		public static void AllCellStylesAlignment(this GridColumn that, Alignment Align, bool ImageToo = false)
		{
			that.CellStyles.Default.Alignment = Align;
			that.CellStyles.Empty.Alignment = Align;
			that.CellStyles.MouseOver.Alignment = Align;
			that.CellStyles.NotSelectable.Alignment = Align;
			that.CellStyles.ReadOnly.Alignment = Align;
			that.CellStyles.ReadOnlyMouseOver.Alignment = Align;
			that.CellStyles.ReadOnlySelected.Alignment = Align;
			that.CellStyles.ReadOnlySelectedMouseOver.Alignment = Align;
			that.CellStyles.Selected.Alignment = Align;
			that.CellStyles.SelectedMouseOver.Alignment = Align;
			foreach (CellVisualStyle s in that.CellStyles.Styles)
			{
				if (s != null)
				{
					s.Alignment = Align;
				}
			}
			if (ImageToo)
			{
				that.CellStyles.Default.ImageAlignment = Align;
				that.CellStyles.Empty.ImageAlignment = Align;
				that.CellStyles.MouseOver.ImageAlignment = Align;
				that.CellStyles.NotSelectable.ImageAlignment = Align;
				that.CellStyles.ReadOnly.ImageAlignment = Align;
				that.CellStyles.ReadOnlyMouseOver.ImageAlignment = Align;
				that.CellStyles.ReadOnlySelected.ImageAlignment = Align;
				that.CellStyles.ReadOnlySelectedMouseOver.ImageAlignment = Align;
				that.CellStyles.Selected.ImageAlignment = Align;
				that.CellStyles.SelectedMouseOver.ImageAlignment = Align;
				foreach (CellVisualStyle s in that.CellStyles.Styles)
				{
					if (s != null)
					{
						s.ImageAlignment = Align;
					}
				}
			}
		}
	}
}
