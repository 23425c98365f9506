// Stand-in for DotNetBar (DevComponents.DotNetBar.SuperGrid): a SuperGrid file that part 003 re-declared, held here so the type stands once.
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace DevComponents.DotNetBar.SuperGrid
{
    #region Event Argument classes
	//
	//  GridRowUpdatedEventArgs
	// ==========================
    //
    #region GridRowUpdatedEventArgs
	/// <summary>
	/// Provides data for events raised when a grid row was updated.
	/// </summary>
	public class GridRowUpdatedEventArgs : GridEventArgs
	{
		/// <summary>
		/// Set once in the constructor and never reassigned, so GridRow always returns the row
		/// passed in.
		/// </summary>
		private GridRow _row;		// the row that was updated

		/// <summary>Initializes a new instance of the GridRowUpdatedEventArgs class.</summary>
		public GridRowUpdatedEventArgs(GridRow gridRow) : base(gridRow.GridPanel)
		{
			// The constructor reads gridRow.GridPanel before this store, so a null row fails
			// before any field is set.
			_row = gridRow;
		}

		/// <summary>Gets the row that was updated.</summary>
		public GridRow GridRow { get { return _row; } }
	}
    #endregion

    #endregion
}
